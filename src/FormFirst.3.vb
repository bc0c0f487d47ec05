Imports System.IO
Imports System.Windows.Forms
Imports System.Globalization

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    ''' <summary>
    ''' WithEvents lets this form handle the PC-DMIS application events through Handles clauses on
    ''' this field.
    ''' </summary>
    Private WithEvents PcdEvents As PCDLRN.ApplicationObjectEvents

    ''' <summary>
    ''' Starts at -1, outside any zero-based index, so no language counts as selected until a real
    ''' index is stored.
    ''' </summary>
    Private curLanguageIndex As Integer = -1
    ''' <summary>
    ''' Starts at -1, outside any zero-based row index, until a grid row is recorded.
    ''' </summary>
    Private rowGrd As Integer = -1
#End Region

    ''' <summary>
    ''' Paths, culture, settings and start parameters are all set before InitializeComponent, so the
    ''' controls are built after the interface language has been chosen.
    ''' </summary>
    Public Sub New()

        ' Frame 0 is this constructor itself, so the name becomes ".ctor", used as the caption of
        ' the access-denied message.
        Dim StrPrName As String = (New StackTrace).GetFrame(0).GetMethod.Name

        Try

            IsBeta = False
            ' Reload discards any unsaved in-memory setting values and rereads the persisted ones
            ' before UILanguage is read below.
            My.Settings.Reload()
            Dim MyDoc As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments).ToString
            Dim FileInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
            ' The shared parent folder sits under the all-users Documents folder rather than a
            ' per-user location.
            Dim SubDoc As String = Path.Combine(MyDoc, "Fabrikam\LanreFen Universal Converter")
            ' Each product version gets its own subfolder, for example a version of 2.1.0 yields
            ' ...\2.1.0\Settings_VelviLin.json.
            WorkingPath = Path.Combine(SubDoc, FileInfo.ProductVersion.ToString)
            SettingsFile = Path.Combine(WorkingPath, "Settings_VelviLin.json")

            ' Captured before ChangeLanguage runs, so the operating system culture is kept apart
            ' from the chosen interface language.
            OSCulture = CultureInfo.CurrentCulture
            LogFileName = GetLogFileName()

            If Not Directory.Exists(WorkingPath) Then
                ' If the folder cannot be created, End stops the whole application at once.
                If CanCreatePath(WorkingPath) = False Then End
                ' CopySettings receives the shared parent folder, not the new version folder, and
                ' runs only when no settings file exists there yet.
                If Not File.Exists(SettingsFile) Then CopySettings(SubDoc)
            End If

            Dim sp = New ClsStartParameter
            AppStartParameter = sp.GetAppStartParameters

            ChangeLanguage(My.Settings.UILanguage)

        Catch ex1 As UnauthorizedAccessException
            ' A new topmost window owns the box so the error is not hidden behind other windows
            ' while this form is still being built.
            ShowOnTop(ex1.Message, StrPrName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' As when the folder cannot be created, End stops the whole application at once.
            End
        Catch ex As Exception
            ' Every other failure is passed to WriteErrorMessage under the name ".ctor" with an
            ' error icon.
            WriteErrorMessage(ex, True, ".ctor", MessageBoxIcon.Error)
        Finally
            ' Also after a failure reported above, so that the form always has its controls.
            InitializeComponent()
        End Try

    End Sub

End Class
