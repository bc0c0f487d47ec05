' Drives the main window's startup and its unattended command-line mode. The constructor picks a
' per-version working folder under the shared documents folder and sets the UI language. The Load
' handler loads settings, checks privileges and the license, builds the tray icon, and then either
' shows the settings page or starts TimerStartArgs. That timer calls LoadStartArgs, which uses
' ExportType to configure the export, imports from the source named by the start parameters,
' exports and starts the close timer. When a PCD run finishes, TimerPcdEndExecution fills the
' data, and TimerExportExcel then performs the export chosen by the "Export" parameter and exits
' if AutoExit is set.
Imports System.IO
Imports System.Threading
Imports Engine_PCDLRN
Imports VelviLin.JsonHandling

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts as an unstarted thread, so the first IsAlive check in LoadStartArgs or
    ''' TimerPcdEndExecution_Tick sees False.
    ''' </summary>
    Dim ThreadPcdCmdEx As Thread = New Thread(AddressOf GetTmpListOnline)
    Dim row As Integer = -1

    Public Sub New()
        ' The method name taken from the current stack frame is used only as the caption of the
        ' access-error message box.
        Dim strErrHead As String = New StackTrace().GetFrame(0).GetMethod().Name
        Try
            ' Argumente der Befehlszeile überprüfen
            InitArgs()

            ' Settings are reloaded before ChangeLanguage reads UILanguage at the end of the Try
            ' block.
            My.Settings.Reload()

            ' Der Pfad zum öffentlichen Ordner Eigene Dateien
            Dim strPathCommonDocuments As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments).ToString

            ' Only the minor part of the executable's file version is used, so version 2.2 gives a
            ' working subfolder named "2" below strPathShort.
            Dim fv As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
            Dim strPathShort As String = Path.Combine(strPathCommonDocuments, $"Fabrikam\LanreFen Universal Converter")

            ' die Arbeitspfade
            WorkingPath = Path.Combine(strPathShort, fv.FileMinorPart.ToString)

            ' SettingsFile always points into the version folder, whether or not that folder
            ' exists yet.
            SettingsFile = Path.Combine(WorkingPath, "Settings_VelviLin.json")

            ' The setup steps run only when the version folder is missing; an existing folder is
            ' used as it is.
            If Not Directory.Exists(WorkingPath) Then
                ' End terminates the whole process at once, so the form is never built if the
                ' folder cannot be created.
                If Not CanCreatePath(WorkingPath) Then End
                If Not File.Exists(SettingsFile) Then
                    ' Receives the parent folder, and is reached only when the version folder had
                    ' to be created and still holds no settings file.
                    CopySettings(strPathShort)
                End If
            End If

            ' Aktuelle Sprache setzen
            ChangeLanguage(My.Settings.UILanguage)

        Catch ex As UnauthorizedAccessException
            ' Exit Sub does not skip the Finally block, so InitializeComponent still runs and the
            ' form has its controls even after an error.
            ShowOnTop(ex.Message, strErrHead, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            Exit Sub
        Finally
            ' Dieser Code ist für den Designer erforderlich.
            InitializeComponent()
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the constructor. Depending on ShowSettingsPage, it ends either on the settings
    ''' page or on the home page with TimerStartArgs started.
    ''' </summary>
    Private Sub FormFirst_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Const bSwitch As Boolean = True
        Dim strMessage As String

        Try
            ' FormTitle(False, False) is also used later as the caption of the privilege message,
            ' so both show the same title.
            Text = FormTitle(False, False)
            ' Einstellungen in die Controls der Applikation laden.
            AppSettings = GetAppSettings(SettingsFile, False)

            ' If the first read gives no General section, the settings are read again with the
            ' second argument set to True.
            If AppSettings?.General Is Nothing Then AppSettings = GetAppSettings(SettingsFile, True)

            ' Application.Exit does not stop the running method, so Return is needed to skip the
            ' rest of the setup.
            If AppSettings Is Nothing Or AppSettings?.General Is Nothing Then
                Application.Exit()
                Return
            End If

            ' Statusleiste zurücksetzen
            StatusFirst.Text = Nothing

            ' Trennzeichen zwischen der Kategorie- und laufenden Nummer
            CbIdSeparator.DataSource = New List(Of String) From {".", "-", "_"}

            ' Anzahl der Dezimalstellen
            CbDecimalPlaces.DataSource = New List(Of Integer) From {0, 1, 2, 3, 4, 5, 6, 7}

            ' Alle Delegate dem Projekt zuweisen
            SetHandlers()

            ' Die Fensteranordnung herstellen
            SetWindow()

            ' Tooltips den Steuerelementen zuordnen. 
            SetTooltips()

            ' Trennlinien
            DrawLines(My.Settings.SeparateCategories)

            Dim licComments As Engine_PCDLRN.License.MSGBoxComments_ApplicationInformations = Nothing
            ' licComments stays Nothing; AllLicenseInformations receives it as an argument.
            AppInformations = AllLicenseInformations(licComments)

            ' The privilege check runs only while neither a license nor a license request file
            ' exists.
            If Not File.Exists(AppInformations.LicenseOrLicenseRequestFile) Then
                ' Both conditions must hold to close the app: WindowPcd must return more than zero
                ' and the privilege comparison must fail.
                If WindowPcd() > 0 AndAlso Not EqualUserPrivileg(False) Then
                    strMessage = LangString("Msg_DiffUserPrivilegesCloseApp")
                    ShowOnTop(strMessage, FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Application.Exit()
                    Return
                End If
            End If

            ' Überprüfen, ob gültige Lizenz vorliegt.
            LicenseValid = CheckLicense()

            ' Settings are loaded only after LicenseValid has been set.
            LoadSettings()

            ' Alle Controls "einfärben"
            RecolorThemes(SplitContBase.Panel2)

            ' Design-Logo setzen 
            HexLogo(TogButTheme)

            ' Welche Optionen stehen zur Verfügung? 
            CheckOptions()

            ' Kennzeichen, ob der Tray-Icon ausgelöst wurde
            If UseStartArgs Then SplitContBase.Panel1.BackColor = Color.FromArgb(27, 60, 68) Else SplitContBase.Panel1.BackColor = Color.FromArgb(0, 151, 186)

            ' Starten und anzeigen des TrayIcons. 
            TrayIcon = New NotifyIcon With {
                .Text = "LanreFen Universal Converter",
                .Icon = Icon,
                .Tag = Me,
                .Visible = True}

            ' Eine Delegate erzeugen, um das Event des Tray-Icons auszuwerten und entsprechende Eigenschaften an das Hauptfenster weiter zu geben
            Dim tskNotify As Task = Task.Run(Sub() NotifyHandler(TrayIcon))

            ' Select Case on the constant True runs the branch whose value equals
            ' ShowSettingsPage. With the settings page shown, TimerStartArgs is never started, so
            ' no start arguments are processed.
            Select Case ShowSettingsPage
                Case bSwitch
                    ShowPage(SplitContSettings)
                    FormIsLoaded = True
                Case Else
                    ShowPage(SplitContHome)
                    FormIsLoaded = True
                    ' Start arguments are processed from the timer tick, which the message loop
                    ' handles only after this Load handler has returned.
                    TimerStartArgs.Start()
            End Select

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' StartArguments bearbeiten
    ''' </summary>
    Private Sub LoadStartArgs()
        ' Does nothing unless the license is valid and UseStartArgs is set. Steps run in a fixed
        ' order: export setup, parameter overrides, import, export, then the close timer.
        Try
            If Not LicenseValid Then Return

            If UseStartArgs Then
                ' ExportType runs first and may set AsciiOutputFolder from the ASCII design, so
                ' the OutputPath parameter further down overrides that folder.
                Dim strExportType As String = ExportType()

                If strExportType IsNot Nothing Then
                    ' An empty Filter leaves the design's FeatureFilter unchanged. A non-numeric
                    ' value makes CInt throw, and the outer Catch then ends all start-argument
                    ' handling.
                    Select Case StartParameter("Filter")
                        Case Is = ""
                        Case Else
                            ' Wie sollten die Messdaten gefiltert werden
                            Select Case strExportType.ToLower
                                Case "ascii"
                                    AsciiReport.FeatureFilter = CInt(StartParameter("Filter"))
                                Case "excel"
                                    ExcelReport.FeatureFilter = CInt(StartParameter("Filter"))
                            End Select
                    End Select
                End If

                ' PCD Commands 
                Select Case StartParameter("PcdCmdMode")
                    Case Is = ""
                    Case Else
                        ' Only the numeric values 0, 1 and 2 replace PcdCmdMode; anything else
                        ' keeps the stored mode.
                        If IsNumeric(StartParameter("PcdCmdMode")) Then
                            Select Case StartParameter("PcdCmdMode")
                                Case Is = "0", "1", "2"
                                    AppSettings.General.PcdCmdMode = CShort(StartParameter("PcdCmdMode"))
                                Case Else
                                    ' mach nichts
                            End Select
                        End If
                End Select

                ' Nur Form-Tolleranz erfassen
                If StartParameter("TPAxisOnly") <> "" Then AppSettings.General.OutputTPAxisOnly = StartParameter("TPAxisOnly").Equals("1")

                ' Ausgabepfad
                If StartParameter("OutputPath") <> "" Then If CanCreatePath(StartParameter("OutputPath").Replace("""", "")) Then AsciiOutputFolder = StartParameter("OutputPath").Replace("""", "")

                ' die Datenquelle zuerst
                Select Case StartParameter("Import").ToUpper
                    ' Returning early when PCD is unlicensed or not running also skips the export
                    ' and the close timer, so the application stays open.
                    Case "PCDMIS", "PC-DMIS", "PCD"
                        If Not Options.Pcd.Licensed Or Not Options.Pcd.IsRunning Then Exit Sub
                        ImportFromPcd()
                    Case "QDAS", "Q-DAS"
                        If StartParameter("QdasFile") <> "" Then
                            ' Select Case True picks the first case whose test is True. A file
                            ' path becomes a one-item list, and a folder contributes only its .DFQ
                            ' and .DFD files, matched case-insensitively.
                            Dim bSwitch As Boolean = True
                            Select Case bSwitch
                                ' The file test uses the raw parameter, while the folder test
                                ' strips double quotes first.
                                Case File.Exists(StartParameter("QdasFile"))
                                    ImportFiles = New List(Of String) From {StartParameter("QdasFile")}
                                Case Directory.Exists(StartParameter("QdasFile").Replace("""", ""))
                                    ImportFiles = New List(Of String)
                                    For Each strFile As String In Directory.GetFiles(StartParameter("QdasFile").Replace("""", ""))
                                        Select Case Path.GetExtension(strFile).ToUpper
                                            Case ".DFQ", ".DFD"
                                                ImportFiles.Add(strFile)
                                            Case Else
                                                ' mach nichts
                                        End Select
                                    Next
                                Case Else
                                    ImportFiles = Nothing
                            End Select

                            ' When ImportFiles is Nothing the comparison yields Nothing, which If
                            ' treats as False, so ImportData is skipped.
                            If ImportFiles?.Count > 0 Then
                                ShowPage(SplitContHome)
                                ImportData("STAT")
                            End If
                        End If
                    ' Same pattern as the "QDAS" case, but it requires the Qds license, keeps only
                    ' .TXT files and imports with "QUIN".
                    Case "QUINDOS"
                        If Not Options.Qds.Licensed Then Exit Sub
                        If StartParameter("QuindosFile") <> "" Then
                            Dim bSwitch As Boolean = True
                            Select Case bSwitch
                                Case File.Exists(StartParameter("QuindosFile"))
                                    ImportFiles = New List(Of String) From {StartParameter("QuindosFile")}
                                Case Directory.Exists(StartParameter("QuindosFile").Replace("""", ""))
                                    ImportFiles = New List(Of String)
                                    For Each strFile As String In Directory.GetFiles(StartParameter("QuindosFile").Replace("""", ""))
                                        Select Case Path.GetExtension(strFile).ToUpper
                                            Case ".TXT"
                                                ImportFiles.Add(strFile)
                                            Case Else
                                                ' mach nichts
                                        End Select
                                    Next
                                Case Else
                                    ImportFiles = Nothing
                            End Select

                            If ImportFiles?.Count > 0 Then
                                ShowPage(SplitContHome)
                                ImportData("QUIN")
                            End If
                        End If
                    ' Any other Import value, including an empty one, goes through the PCD checks.
                    ' In online mode the method returns here, so export and closing are left to
                    ' TimerPcdEndExecution_Tick and TimerExportExcel_Tick.
                    Case Else
                        If Not Options.Pcd.Licensed Or Not Options.Pcd.IsRunning Then Exit Sub
                        If PcdOnline Then
                            If AppSettings.General.PcdCmdMode = 2 Then
                                ' In command mode 2, at most one GetTmpListOnline thread runs at a
                                ' time.
                                If Not ThreadPcdCmdEx.IsAlive Then
                                    ' A finished Thread object cannot be started again, so a new
                                    ' instance is created for each run.
                                    ThreadPcdCmdEx = New Thread(AddressOf GetTmpListOnline) With {.Name = NameOf(ThreadPcdCmdEx)}
                                    ThreadPcdCmdEx.Start()
                                End If
                            End If
                            Return
                        End If
                End Select

                ' Soll ein ASCII-File erzeugt werden
                If strExportType IsNot Nothing Then
                    Select Case strExportType.ToLower
                        Case "ascii"
                            FireAsciiExport(True)
                        Case "excel"
                            ' Without Excel installed the method leaves before the close timer is
                            ' started, so the application stays open.
                            If Not Options.Xls.Installed Then Exit Sub
                            ExportExcel(StartParameter("ExcelFile"), True)
                    End Select
                End If

                ' geöffnete Anwendung beenden
                TimerCloseApp = New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler TimerCloseApp.Tick, AddressOf TimerCloseApp_Tick
                TimerCloseApp.Start()
                ' <- Anwendung beenden
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' welcher ExportTyp soll verwendet werden
    ''' </summary>
    Private Function ExportType() As String
        ' Returns "ASCII", "EXCEL" or Nothing, and sets HeaderType as a side effect. ASCII is
        ' returned even without a valid config file, while EXCEL needs an existing ExcelConfig
        ' file.
        Try
            Select Case StartParameter("Export").ToUpper
                Case Is = "ASCII", "ASCI"
                    ' HeaderType is 0 for ASCII exports and is set to 1 in the Excel branch below.
                    AppSettings.General.HeaderType = 0

                    ' Vorlage auslesen
                    If StartParameter("AsciiConfig") <> "" Then
                        If File.Exists(StartParameter("AsciiConfig")) Then
                            AsciiReport = ReadJsonFile(Of AsciiDesign)(StartParameter("AsciiConfig"))
                            ' The output folder comes from the loaded design and can be replaced
                            ' later by the OutputPath start parameter.
                            AsciiOutputFolder = AsciiReport.OutputFile.Path

                            AppSettings.ASCII.AsciiConfigFile = StartParameter("AsciiConfig")
                        End If
                    End If

                    Return "ASCII"

                Case Is = "EXCEL"
                    If StartParameter("ExcelConfig") <> "" AndAlso File.Exists(StartParameter("ExcelConfig")) Then
                        ' Vorlage auslesen
                        Select Case Path.GetExtension(StartParameter("ExcelConfig")).ToUpper
                            Case ".CFG"
                                ' For a .cfg file, a .json file of the same name takes precedence.
                                ' For example, rep.cfg becomes rep.json when rep.json already
                                ' exists, or when converting rep.cfg yields at least one report
                                ' entry.
                                If Not File.Exists(Path.ChangeExtension(StartParameter("ExcelConfig"), ".json")) Then
                                    ' altes Format und kein json-File ist vorhanden
                                    ExcelReport = CfgToJson.Convert(StartParameter("ExcelConfig"))
                                    If ExcelReport.Report?.Count > 0 Then StartParameter("ExcelConfig") = Path.ChangeExtension(StartParameter("ExcelConfig"), ".json")
                                Else
                                    StartParameter("ExcelConfig") = Path.ChangeExtension(StartParameter("ExcelConfig"), ".json")
                                    ExcelReport = New ExcelDesign
                                End If
                                ' The stored config file name is the .json path when one of the
                                ' redirects above applied, and otherwise the original .cfg path.
                                AppSettings.ExcelReportSetup.ExcelConfigFile = StartParameter("ExcelConfig")
                            Case ".JSON"
                                ExcelReport = New ExcelDesign
                        End Select

                        If ExcelReport Is Nothing Then ExcelReport = New ExcelDesign

                        AppSettings.General.HeaderType = 1
                        ' The design is always read from the file now named in ExcelConfig, and it
                        ' replaces whatever the branches above assigned to ExcelReport.
                        ExcelReport = ReadJsonFile(Of ExcelDesign)(StartParameter("ExcelConfig"))
                        ' The column layout is chosen only when ReportFormat is "COLUMN" in any
                        ' letter case.
                        AppSettings.ExcelReportSetup.ExcelColumnFormat = ExcelReport.ReportFormat.ToUpper = "COLUMN"

                        Return "EXCEL"
                    End If
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return Nothing
    End Function

    Private Sub TimerStartArgs_Tick(sender As Object, e As EventArgs) Handles TimerStartArgs.Tick
        Const bSwitch As Boolean = True
        Try
            ' The timer is stopped first, so the start arguments are processed once per Start
            ' call.
            TimerStartArgs.Stop()

            Select Case InvokeRequired
                Case bSwitch
                    Invoke(New Action(Sub()
                                          ' In PCD online mode the arguments are processed, and
                                          ' the window minimized, only if CanSetPcdOnline
                                          ' succeeds. Otherwise they are processed directly
                                          ' without changing the window state.
                                          Select Case PcdOnline
                                              Case bSwitch
                                                  If CanSetPcdOnline() Then
                                                      LoadStartArgs()
                                                      FormState(FormWindowState.Minimized)
                                                  End If
                                              Case Else
                                                  LoadStartArgs()
                                          End Select
                                      End Sub))
                ' Ticks of a Windows Forms timer arrive on the UI thread, so this branch is the
                ' usual path; the Invoke branch covers calls from another thread.
                Case Else
                    Select Case PcdOnline
                        Case bSwitch
                            If CanSetPcdOnline() Then
                                LoadStartArgs()
                                FormState(FormWindowState.Minimized)
                            End If
                        Case Else
                            LoadStartArgs()
                    End Select
            End Select

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' PC-DMIS-Import beendet
    ''' </summary>
    Private Sub TimerPcdEndExecution_Tick(sender As Object, e As EventArgs) Handles TimerPcdEndExecution.Tick
        Const bSwitch As Boolean = True
        Try
            ' Stops the timer and clears PcdEvents before doing anything else.
            TimerPcdEndExecution.Stop()
            PcdEvents = Nothing

            ' Stops a still-running GetTmpListOnline thread before the collected lists are
            ' evaluated below.
            If ThreadPcdCmdEx.IsAlive Then ThreadPcdCmdEx.Abort()

            ChangeCulture(UICulture)

            Dim returnText As String = ""
            ' Termination type 1 is a normal end and type 2 an abort. Any other value leaves
            ' returnText empty, so the status label is cleared.
            Select Case PcdTerminationType
                Case 1
                    ' The data is filled if at least one of the dimension, comment or trace
                    ' collections exists.
                    If myDimensions Is Nothing = False Or PcdComments Is Nothing = False Or PcdTraces Is Nothing = False Then
                        ImportFrom = "PCD"

                        ' Differenzliste wenn Level 2
                        If AppSettings.General.PcdCmdMode = 2 AndAlso Pcd.App IsNot Nothing Then CompareTwoLists()

                        Select Case InvokeRequired
                            Case bSwitch
                                Invoke(New Action(Sub() FillData()))
                            Case Else
                                FillData()
                        End Select
                    End If

                    returnText = LangString("Status_PcdEndExecution")
                Case 2
                    returnText = LangString("Status_PcdAbortExecution")
            End Select

            ' Resets the online indicator and the UsePcdOnline flag, then unlocks the controls
            ' whatever the termination type was.
            PbPcdOnline.Image = My.Resources.PcdOnline
            UsePcdOnline = Not bSwitch

            Select Case InvokeRequired
                Case bSwitch
                    Invoke(New Action(Sub() LockUnlock(SplitContBase, PbPcdOnline)))
                Case Else
                    LockUnlock(SplitContBase, PbPcdOnline)
            End Select

            StopProgressBar(StStripFirst)
            ' RoutineName replaces the {0} placeholder in the localized status text.
            UpdateStatusLabel(returnText.Replace("{0}", RoutineName), StatusFirst, False)

            ' Restores the window state saved before the form was minimized in
            ' TimerStartArgs_Tick.
            FormState(WinStateBeforeMinimize)

            ' In online mode the export runs from TimerExportExcel's tick instead of directly in
            ' this handler.
            If PcdOnline Then
                Select Case InvokeRequired
                    Case bSwitch
                        Invoke(New Action(Sub() TimerExportExcel.Start()))
                    Case Else
                        TimerExportExcel.Start()
                End Select
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Performs the ASCII or Excel export selected by the "Export" parameter; any other value
    ''' exports nothing.
    ''' </summary>
    Private Sub TimerExportExcel_Tick(sender As Object, e As EventArgs) Handles TimerExportExcel.Tick
        Const bSwitch As Boolean = True
        Try
            TimerExportExcel.Stop()

            Select Case InvokeRequired
                Case bSwitch
                    Invoke(New Action(Sub()
                                          ' As in ExportType, "ASCI" is accepted as a spelling
                                          ' of ASCII here.
                                          Select Case StartParameter("Export").ToUpper
                                              Case "ASCII", "ASCI"
                                                  FireAsciiExport(True)
                                              Case "EXCEL"
                                                  ExportExcel(StartParameter("ExcelFile"), True)
                                          End Select
                                      End Sub))
                Case Else
                    Select Case StartParameter("Export").ToUpper
                        Case "ASCII", "ASCI"
                            FireAsciiExport(True)
                        Case "EXCEL"
                            ExportExcel(StartParameter("ExcelFile"), True)
                    End Select
            End Select

            ' geöffnete Anwendung beenden
            If AutoExit Then Application.Exit()
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
End Class
