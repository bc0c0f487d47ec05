Imports System.ComponentModel
Imports System.Reflection
Imports VelviLin

' The program keeps its state in module-wide globals, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The folder the program keeps its settings in must exist before FormFirst is made (its
''' constructor ends the process when it can't create it, which it can only do on a Windows
''' drive). The tests make it where the program looks for it, as an installer would, and start
''' each test from the state the program sets up at its start.
''' </summary>
Module ProgramFolders
    Public Function EnsureWorkingPath() As String
        Dim version = FileVersionInfo.GetVersionInfo(System.Windows.Forms.Application.ExecutablePath).ProductVersion
        Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "Fabrikam\LanreFen Universal Converter", version)
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' The globals as FormFirst's constructor and Load leave them, with the default settings and
    ''' no start parameters.
    ''' </summary>
    Public Sub ResetProgramState()
        WorkingPath = EnsureWorkingPath()
        SettingsFile = Path.Combine(WorkingPath, "Settings_VelviLin.json")
        File.Delete(SettingsFile)
        AppStartParameter = New ClsStartParameter
        AppSettings = JsonHandling.GetAppSettings(SettingsFile, True)
        AsciiReport = Nothing
        ExcelReport = Nothing
        AllDimensions = New BindingList(Of CharacteristicsList)
        UsedDimensions = AllDimensions.ToList
        ListIndex = -1
        FileTraces = New List(Of List(Of ClsTrace))
        UICultureName = "en-US"
    End Sub

    ''' <summary>
    ''' The application framework's main window, once gone, posts the message that ends the
    ''' application's message loop. No such loop runs in the tests, so the next modal window would
    ''' take it and close at once; a modal window shown and closed here takes it instead.
    ''' </summary>
    Public Sub TakeEndOfLoopMessage()
        Using taker As New System.Windows.Forms.Form With {.ShowInTaskbar = False}
            AddHandler taker.Shown, Sub() taker.Close()
            taker.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Closes the message boxes that are open, which would otherwise wait for a click, and adds
    ''' their texts to boxes.
    ''' </summary>
    Public Sub CloseMessageBoxes(boxes As List(Of String))
        For Each box In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
            boxes.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)?.GetValue(box)))
            box.Close()
        Next
    End Sub

    ''' <summary>
    ''' Runs action while the message boxes that open are closed, and returns their texts.
    ''' </summary>
    Public Function MessageBoxesDuring(action As Action) As List(Of String)
        Dim boxes As New List(Of String)
        Using closer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub() CloseMessageBoxes(boxes)
            closer.Start()
            action()
        End Using
        Return boxes
    End Function

    ''' <summary>
    ''' A new empty folder for a test's files.
    ''' </summary>
    Public Function NewTempFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "VelviLinTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
