Imports System.IO
Imports VelviLin.CustControl
Imports VelviLin.JsonHandling

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

    Private Sub FormFirst_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Saved first, before any later step in Load can recolour the control.
            searchBoxOriginalBorderColor = Me.TbSearch.BorderColor

            ' Uses the .lic name when that file exists in the startup folder; otherwise it falls
            ' back to the .dat name.
            LicFileName = If(File.Exists(Path.Combine(Application.StartupPath,
                "VelviLin_License.lic")),
                "VelviLin_License.lic", "VelviLin_License.dat")

            ' With no licence file and a user privilege mismatch, the user is warned and the
            ' process ends; nothing further in Load runs.
            If Not File.Exists(LicFileName) AndAlso
               Not EqualUserPrivileg() Then

                MessageBox.Show(LangString("Msg_DiffUserPrivilegesCloseApp"),
                                FormTitle(True),
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation,
                                MessageBoxDefaultButton.Button1,
                                MessageBoxOptions.DefaultDesktopOnly)
                ' Exit only asks the message loop to close, so End follows to stop the process at
                ' once, before Load can go on.
                Application.Exit()
                End
            End If

            Me.Text = FormTitle()

            Me.StatusFirst.Text = Nothing

            ' Settings must exist before CalculateStartArgs, because that method writes the start
            ' parameters into AppSettings.
            AppSettings = GetAppSettings(SettingsFile)

            AppInformations = AllLicenseInformations(New Engine_PCDLRN.License.MSGBoxComments_ApplicationInformations)

            ' LicenseValid gates both CalculateStartArgs and LoadStartArgs; with an invalid
            ' licence no parameter is applied and nothing runs automatically.
            LicenseValid = CheckLicense()

            ' Runs before the handlers, options and settings are set up, so the steps after it see
            ' the values that came from the parameters.
            CalculateStartArgs()

            SetHandlers()
            CheckOptions()
            SetWindow()
            SetTooltips()
            DrawLines(My.Settings.SeparateCategories)
            LoadSettings()
            RecolorThemes(Me.SplitContBase.Panel2)
            ' The darker panel colour marks a run driven by start parameters; the lighter colour
            ' marks a normal interactive start.
            If AppStartParameter.Use Then
                Me.SplitContBase.Panel1.BackColor = Color.FromArgb(32, 81, 92)
            Else
                Me.SplitContBase.Panel1.BackColor = Color.FromArgb(0, 151, 186)
            End If

            ' The beta icon is used only when its file exists; otherwise the default form icon
            ' stays.
            If IsBeta Then
                Dim icoFile As String = Path.Combine(Application.StartupPath,
                                                     "VelviLin_Beta.ico")
                If File.Exists(icoFile) Then
                    Me.Icon = New Icon(icoFile)
                End If
            End If

            ' The window is hidden only when all three hold: parameters are in use, AutoExit is
            ' requested and the SkriPri setting is on.
            If AppStartParameter.Use AndAlso
                AppStartParameter.AutoExit AndAlso
                AppSettings.Advanced.SkriPri Then
                HideApp = True
            End If

            ' Only visible runs get a tray icon; NotifyHandler runs on a thread-pool task so that
            ' Load is not blocked.
            If Not HideApp Then
                trayIcon = New NotifyIcon With {
                    .Text = "LanreFen Universal Converter",
                    .Icon = Me.Icon,
                    .Tag = Me,
                    .Visible = True
                }
                Task.Run(Sub() NotifyHandler(trayIcon))
            End If

            ' The Settings parameter opens the settings page and never starts TimerStartArgs, so
            ' no automatic import or export happens; any other start shows the home page and
            ' defers LoadStartArgs to the timer.
            Select Case AppStartParameter.Settings
                Case True
                    ShowPage(Me.SplitContSettings)

                    formIsLoaded = True
                Case Else
                    ShowPage(Me.SplitContHome)
                    formIsLoaded = True

                    Me.TimerStartArgs.Start()
            End Select
        Catch ex As Exception
            ' Errors are logged and the form stays open in whatever state was reached.
            WriteErrorMessage(ex)
        End Try
    End Sub

    Private Sub FormFirst_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' A window cannot be hidden during Load, so hiding for HideApp is done here, once the form
        ' has first been shown.
        Me.Visible = Not HideApp
    End Sub

    ''' <summary>
    ''' Turns the start parameters into settings and report designs only; the import and export
    ''' themselves happen later in LoadStartArgs.
    ''' </summary>
    Private Sub CalculateStartArgs()
        Try
            If Not LicenseValid Then Exit Sub
            Dim startParameter As ClsStartParameter = AppStartParameter
            ' DebugMode follows the Logging parameter even when Use is False; only the steps below
            ' depend on Use.
            If startParameter IsNot Nothing Then DebugMode = startParameter.Logging
            If Not If(startParameter?.Use, False) Then Exit Sub

            If startParameter.Export = ExportType.ASCII Then
                AppSettings.Export = ExportType.ASCII
                ' The header type follows the export: 0 for ASCII, 1 for Excel.
                AppSettings.General.HeaderType = 0
                ' The ASCII design is loaded only when the config path exists; otherwise
                ' AsciiReport keeps its earlier value. A filter parameter other than Null
                ' overrides the design's filter.
                If startParameter.AsciiConfig IsNot Nothing AndAlso
                    File.Exists(startParameter.AsciiConfig) Then
                    AsciiReport = GetAsciiReport(startParameter.AsciiConfig)
                    If startParameter.Filter <> FilterType.Null Then
                        AsciiReport.FeatureFilter = startParameter.Filter
                    End If
                    AppSettings.ASCII.AsciiConfigFile = startParameter.AsciiConfig
                End If
            ElseIf startParameter.Export = ExportType.EXCEL Then
                AppSettings.Export = ExportType.EXCEL
                AppSettings.General.HeaderType = 1

                If startParameter.ExcelConfig IsNot Nothing AndAlso
                    File.Exists(startParameter.ExcelConfig) Then

                    ' The extension is compared in upper case, so .cfg and .CFG are treated the
                    ' same. For C:\r\a.cfg the sibling C:\r\a.json is used when it exists;
                    ' otherwise the .cfg file is converted.
                    Select Case Path.GetExtension(startParameter.ExcelConfig).ToUpper
                        Case ".CFG"
                            Dim excelJsonFileName As String = Path.ChangeExtension(startParameter.ExcelConfig, ".json")
                            If Not File.Exists(excelJsonFileName) Then
                                ExcelReport = CfgToJson.Convert(startParameter.ExcelConfig)

                                ' An empty report list clears the JSON name, so ExcelConfigFile is
                                ' left unset. If Report is Nothing, the nullable comparison gives
                                ' Nothing, the If does not run, and the name is kept.
                                If Not ExcelReport.Report?.Count > 0 Then
                                    excelJsonFileName = Nothing
                                End If
                            Else
                                ExcelReport = New ExcelDesign
                            End If
                            startParameter.ExcelConfig = excelJsonFileName

                            ' The JSON path is recorded only when that file really exists on disk.
                            If excelJsonFileName IsNot Nothing AndAlso
                                File.Exists(excelJsonFileName) Then
                                AppSettings.EXCEL.ExcelConfigFile = excelJsonFileName
                            End If

                        Case ".JSON"
                            ExcelReport = New ExcelDesign
                            AppSettings.EXCEL.ExcelConfigFile = startParameter.ExcelConfig
                    End Select

                    If ExcelReport Is Nothing Then ExcelReport = New ExcelDesign

                    ' Whatever the branches above produced, the design is reloaded from
                    ' ExcelConfig. For a .cfg this is now its .json, found or converted, or Nothing
                    ' when the conversion gave nothing.
                    ExcelReport = GetExcelReport(startParameter.ExcelConfig)

                    If startParameter.Filter <> FilterType.Null Then ExcelReport.FeatureFilter = startParameter.Filter

                    ' Column layout in the settings mirrors the design: True only when
                    ' ReportFormat is Column.
                    AppSettings.EXCEL.ExcelColumnFormat = (ExcelReport.ReportFormat = XlDirection.Column)
                    If startParameter.OpenExcelFile Then ExcelReport.AutoOpenTargetFile = True
                End If
            End If

            ' -1 means the parameter was not given; any other value overrides the stored command
            ' mode.
            If startParameter.PcdCmdMode > -1 Then
                AppSettings.PCDMIS.PcdCmdMode = startParameter.PcdCmdMode
            End If

            ' Also -1 when not given; 1 turns TP-axis-only output on, and any other non-negative
            ' value turns it off.
            If startParameter.TPAxisOnly > -1 Then
                AppSettings.PCDMIS.OutputTPAxisOnly = (startParameter.TPAxisOnly = 1)
            End If

            'Output Path
            If startParameter.OutputPath IsNot Nothing Then
                ' Quotes are stripped from the path, and it is applied only when CanCreatePath
                ' accepts it, to a design that is loaded already and has an OutputFile.
                startParameter.OutputPath = startParameter.OutputPath.Replace("""", "")
                If CanCreatePath(startParameter.OutputPath) Then
                    Select Case startParameter.Export
                        Case ExportType.ASCII
                            If AsciiReport?.OutputFile IsNot Nothing Then AsciiReport.OutputFile.Path = startParameter.OutputPath
                        Case ExportType.EXCEL
                            If ExcelReport?.OutputFile IsNot Nothing Then
                                ExcelReport.OutputFile.Path = startParameter.OutputPath
                            End If
                    End Select
                End If
            End If

            ' QDAS and QUINDOS change the import type only when a file parameter is given;
            ' otherwise the stored import type stays.
            Select Case startParameter.Import
                Case ImportType.PCD
                    AppSettings.Import = ImportType.PCD
                Case ImportType.QDAS
                    If startParameter.QdasFile IsNot Nothing Then
                        AppSettings.Import = ImportType.QDAS
                    End If
                Case ImportType.QUINDOS
                    If startParameter.QuindosFile IsNot Nothing Then
                        AppSettings.Import = ImportType.QUINDOS
                    End If
            End Select

            ' These three values are copied on every parameter-driven start, whatever the import
            ' and export types are.
            AppSettings.General.QuantityIndex = SelectedQuantity(startParameter.ResultType)
            AppSettings.PCDMIS.PcdOnline = startParameter.PcdOnline
            AppSettings.AutoExit = startParameter.AutoExit

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the import and export that the start parameters request, on the UI thread, from
    ''' TimerStartArgs after Load has finished.
    ''' </summary>
    Private Sub LoadStartArgs()
        ' The method name, taken from the current stack frame, labels the log lines written below.
        Dim routineName As String = New StackTrace().GetFrame(0).GetMethod.Name

        Try
            If Not LicenseValid Then Exit Sub

            ' Culture and date-format diagnostics are written only in debug mode, to help trace
            ' locale-dependent parsing.
            If DebugMode Then
                WriteLogFile(New List(Of String) From {$"PRC: {routineName}",
                             $"Operator system Culture = {OSCulture}",
                             $"CurrentCulture = {Globalization.CultureInfo.CurrentCulture}",
                             $"CurrentUICulture = {Globalization.CultureInfo.CurrentUICulture}",
                             $"InstalledUICulture = {Globalization.CultureInfo.InstalledUICulture}",
                             $"System DateTime format short = {Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern}",
                             $"System DateTime format long = {Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern}",
                             $"System Time format long = {Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern}"},
                             NameOf(LoadStartArgs))
            End If

            Dim startParameter As ClsStartParameter = AppStartParameter

            ' Without Use nothing happens here, and no close timer is started.
            If startParameter.Use Then

                Select Case startParameter.Import
                    Case ImportType.PCD
                        ' The PCD import needs the licence and a running PCD; Or checks both
                        ' sides. Exit Sub here also skips the export and the close timer.
                        If Not Options.Pcd.Licensed Or Not Options.Pcd.IsRunning Then Exit Sub
                        AppSettings.Import = ImportType.PCD
                        ImportFromPcd()
                    Case ImportType.QDAS
                        If startParameter.QdasFile IsNot Nothing Then
                            Dim qdasFiles(-1) As String
                            startParameter.QdasFile = startParameter.QdasFile.Replace("""", "")

                            ' A folder gives every .DFQ and .DFD file in it, whatever the case of
                            ' the extension. For example, a.dfq, b.DFD and c.txt give two files. A
                            ' single existing file gives itself. An empty result skips the import,
                            ' but the export below still runs.
                            If startParameter.QdasFile.IsDirectory AndAlso
                                Directory.Exists(startParameter.QdasFile) Then
                                qdasFiles = Directory.GetFiles(startParameter.QdasFile).
                                    Where(Function(x) Path.GetExtension(x).ToUpper.Equals(".DFQ") Or
                                                      Path.GetExtension(x).ToUpper.Equals(".DFD")).
                                    ToArray

                            ElseIf File.Exists(startParameter.QdasFile) Then
                                qdasFiles = {startParameter.QdasFile}

                            End If

                            If qdasFiles?.Length > 0 Then
                                AppSettings.Import = ImportType.QDAS
                                ShowPage(Me.SplitContHome)
                                ImportData(qdasFiles)
                            End If
                        End If
                    Case ImportType.QUINDOS
                        ' Only the licence is checked for QUINDOS; unlike PCD, no running
                        ' application is needed.
                        If Not Options.Qds.Licensed Then Exit Sub

                        If startParameter.QuindosFile IsNot Nothing Then
                            Dim quindosFiles(-1) As String
                            startParameter.QuindosFile = startParameter.QuindosFile.Replace("""", "")

                            If startParameter.QuindosFile.IsDirectory AndAlso
                                Directory.Exists(startParameter.QuindosFile) Then
                                ' Only files whose extension is .TXT after upper-casing are taken
                                ' from a folder; a single existing file path is used as it is.
                                quindosFiles = Directory.GetFiles(startParameter.QuindosFile).
                                    Where(Function(x) Path.GetExtension(x.ToUpper).Equals(".TXT")).
                                    ToArray

                            ElseIf File.Exists(startParameter.QuindosFile) Then
                                quindosFiles = {startParameter.QuindosFile}

                            End If

                            If quindosFiles?.Length > 0 Then
                                AppSettings.Import = ImportType.QUINDOS
                                ShowPage(Me.SplitContHome)
                                ImportData(quindosFiles)
                            End If
                        End If
                    ' The default case is online mode. In command mode 2 it starts collecting the
                    ' temporary list in the background, then returns without exporting. The export
                    ' comes later through TimerExport.
                    Case Else
                        If Not Options.Pcd.Licensed Or Not Options.Pcd.IsRunning Then Exit Sub

                        If startParameter.PcdOnline Then
                            If AppSettings.PCDMIS.PcdCmdMode = 2 Then
                                Task.Run(Sub()
                                             GetTmpListOnline()
                                         End Sub)
                            End If
                            Exit Sub
                        End If
                End Select

                ' The export runs after any import branch that did not exit early, even if no
                ' files were imported.
                If startParameter.Export = ExportType.ASCII Then
                    AppSettings.Export = ExportType.ASCII
                    ExportAscii(True)
                ElseIf startParameter.Export = ExportType.EXCEL Then
                    ' When Excel interop is requested but Excel is not installed, the design
                    ' switches to the non-interop path before exporting.
                    If ExcelReport?.UseExcelInterop AndAlso Not Options.Xls?.Installed Then
                        ExcelReport.UseExcelInterop = False
                        If DebugMode Then WriteLogFile(New List(Of String) From {$"PRC: {routineName}",
                            "Excel is not installed, use Progress option"}, NameOf(LoadStartArgs))
                    End If

                    AppSettings.Export = ExportType.EXCEL
                    ExportExcel(startParameter.ExcelFile, True)
                End If

                ' A 100 ms delay lets queued messages run before the close check in
                ' TimerCloseApp_Tick.
                timerCloseApp = New Timer With {
                    .Interval = 100
                }
                AddHandler timerCloseApp.Tick, AddressOf TimerCloseApp_Tick
                timerCloseApp.Start()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when a PCD routine ends or is forced to end. It stops itself first, so it works once
    ''' per start.
    ''' </summary>
    Private Sub TimerPcdEndExecution_Tick(sender As Object, e As EventArgs) Handles TimerPcdEndExecution.Tick
        Dim timer As Timer = DirectCast(sender, Timer)

        Try
            timer.Stop()

            ' Dado que o evento PCDLRN.CommandExecuted(Command As Object, ByDef CancelDefault As Boolean) não é disparado ao cancelar,
            '  por "pressing the ESCAPE key" ou "CTRL+BREAK SECUENCE", o evento deve ser forçado a endExecution.
            PcdEvents = Nothing

            ' The UI culture is restored before any LangString lookup, so that the messages appear
            ' in the interface language.
            ChangeCulture(UICultureName)

            Dim msg As String = Nothing

            ' Case 1 prepares the collected data. In command mode 2 it replaces the first
            ' dimension's characteristics: with close-in-loop commands when CloseInLoop is set,
            ' otherwise with compared commands.
            Select Case PcdTerminationType
                Case 1
                    msg = LangString("Status_PcdEndExecution").Replace("{0}", routineName)
                    UpdateStatusLabel(msg, Me.StatusFirst)

                    ' Or checks all three, and the data is prepared when any of the collections
                    ' exists.
                    If AllDimensions IsNot Nothing Or
                        PcdComments IsNot Nothing Or
                        PcdTraces IsNot Nothing Then
                        AppSettings.Import = ImportType.PCD

                        If Pcd.App IsNot Nothing Then
                            If AppSettings.PCDMIS.PcdCmdMode = 2 Then
                                If AppSettings.CloseInLoop Then
                                    AllDimensions(0).Characteristics = CloseInLoopCommands(Me.StatusFirst)
                                ElseIf AppSettings.PCDMIS.PcdCmdMode = 2 Then
                                    AllDimensions(0).Characteristics = ComparedPcdCommands(Me.StatusFirst)
                                End If
                            End If
                        End If

                        UpdateStatusLabel(LangString("Status_FillData"), Me.StatusFirst)
                        PrepareData()
                    End If
                Case 2
                    msg = LangString("Status_PcdAbortExecution")
            End Select

            ' The online icon is reset on the picture box's own thread, because this can follow a
            ' call from another thread.
            If Me.PbPcdOnline.InvokeRequired Then
                Me.PbPcdOnline.Invoke(New MethodInvoker(Sub()
                                                            Me.PbPcdOnline.Image = My.Resources.PcdOnline
                                                        End Sub))
            Else
                Me.PbPcdOnline.Image = My.Resources.PcdOnline
            End If

            ' Online mode is cleared before the controls are unlocked.
            UsePcdOnline = False

            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(Sub()
                                                LockUnlock(SplitContBase, PbPcdOnline)
                                            End Sub))
            Else
                LockUnlock(SplitContBase, PbPcdOnline)
            End If

            ' The final message replaces the earlier status text; it is empty for termination
            ' types other than 1 and 2.
            StopProgressBar(Me.StStripFirst)
            UpdateStatusLabel(msg, Me.StatusFirst)
            FormState(winStateBeforeMinimize)

            ' In online mode the export is deferred to TimerExport, so the command list can finish
            ' before it is read.
            If AppSettings.PCDMIS.PcdOnline Then
                If Me.InvokeRequired Then
                    Me.Invoke(New MethodInvoker(Sub()
                                                    TimerExport.Start()
                                                End Sub))
                Else
                    TimerExport.Start()
                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One-shot. In online mode LoadStartArgs runs and the window is minimized only when
    ''' CanSetPcdOnline agrees; otherwise LoadStartArgs runs directly. Both branches do the same
    ''' work and differ only in which thread they run on.
    ''' </summary>
    Private Sub TimerStartArgs_Tick(sender As Object, e As EventArgs) Handles TimerStartArgs.Tick
        Dim timer As Timer = DirectCast(sender, Timer)

        Try
            timer.Stop()

            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(Sub()
                                                Select Case AppSettings.PCDMIS.PcdOnline
                                                    Case True
                                                        If CanSetPcdOnline() Then
                                                            LoadStartArgs()
                                                            FormState(FormWindowState.Minimized)
                                                        End If
                                                    Case Else
                                                        LoadStartArgs()
                                                End Select
                                            End Sub))
            Else
                Select Case AppSettings.PCDMIS.PcdOnline
                    Case True
                        If CanSetPcdOnline() Then
                            LoadStartArgs()
                            FormState(FormWindowState.Minimized)
                        End If
                    Case Else
                        LoadStartArgs()
                End Select
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    '''<summary>
    '''The export uses a timer. Sometimes PCD takes some time to end the program, which means
    '''that the commands list is not complete.
    '''</summary>
    Private Sub TimerExport_Tick(sender As Object, e As EventArgs) Handles TimerExport.Tick
        ' One-shot; the export type comes from the start parameters, not from the current
        ' settings.
        Dim timer As Timer = DirectCast(sender, Timer)

        Try
            timer.Stop()

            Dim startParameter As ClsStartParameter = AppStartParameter

            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(Sub()
                                                Select Case startParameter.Export
                                                    Case ExportType.ASCII
                                                        ExportAscii(True)
                                                    Case ExportType.EXCEL
                                                        ExportExcel(startParameter.ExcelFile, True)
                                                End Select
                                            End Sub))
            Else
                Select Case startParameter.Export
                    Case ExportType.ASCII
                        ExportAscii(True)
                    Case ExportType.EXCEL
                        ExportExcel(startParameter.ExcelFile, True)
                End Select
            End If

            ' With AutoExit the application closes right after the export call returns.
            If AppSettings.AutoExit Then
                Task.Delay(100)
                Application.Exit()
            End If

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Attached without Handles. It forces online mode and AutoExit, marks a normal end and starts
    ''' the end-execution timer, so the chain ends with an export and then closing.
    ''' </summary>
    Private Sub TimerCloseInLoop_Tick(sender As Object, e As EventArgs)
        Dim timer As Timer = DirectCast(sender, Timer)

        Try
            timer?.Stop()

            AppSettings.PCDMIS.PcdOnline = True
            AppSettings.AutoExit = True

            PcdTerminationType = 1

            If Me.InvokeRequired Then
                Me.Invoke(New MethodInvoker(Sub()
                                                TimerPcdEndExecution.Start()
                                            End Sub))
            Else
                TimerPcdEndExecution.Start()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One-shot; when AutoExit is off, the application stays open after the parameter-driven
    ''' export.
    ''' </summary>
    Private Sub TimerCloseApp_Tick(sender As Object, e As EventArgs)
        Dim timer As Timer = DirectCast(sender, Timer)
        timer.Stop()

        If AppSettings.AutoExit Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' The hover colour is derived from the current left panel colour, so it changes with the
    ''' parameter-mode colour.
    ''' </summary>
    Private Sub PictureBox_MouseMove(sender As Object, e As MouseEventArgs)
        Dim pb As PictureBox = TryCast(sender, PictureBox)
        pb.BackColor = ChangeColor(SplitContBase.Panel1.BackColor, 0.7)
    End Sub

    ''' <summary>
    ''' Restores the transparent background that PictureBox_MouseMove replaced.
    ''' </summary>
    Private Sub PictureBox_MouseLeave(sender As Object, e As EventArgs)
        Dim pb As PictureBox = TryCast(sender, PictureBox)
        pb.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' A tooltip is set only for text longer than 20 characters; a 21-character path gets one, a
    ''' 20-character path does not.
    ''' </summary>
    Private Sub TextBox_MouseHover(sender As Object, e As EventArgs)
        Dim ctrl As Control = DirectCast(sender, Control)
        If ctrl.Text.Length > 20 Then
            Me.ToolTip1.SetToolTip(ctrl, ctrl.Text)
        End If
    End Sub

    ''' <summary>
    ''' The tooltip shows the selected item; with no selection none is set.
    ''' </summary>
    Private Sub ComboBox_MouseHover(sender As Object, e As EventArgs)
        Try
            Dim cb As ComboBox = DirectCast(sender, ComboBox)
            If cb.SelectedIndex >= 0 Then Me.ToolTip1.SetToolTip(cb, cb.Items(cb.SelectedIndex).ToString)
        Catch ex As Exception
            Stop
        End Try
    End Sub

    ''' <summary>
    ''' Adding rows resizes the containing layout cell to the grid's new height.
    ''' </summary>
    Private Sub Dgv_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs)
        SetTlpCellHeight(DirectCast(sender, DataGridView))
    End Sub

    ''' <summary>
    ''' Removing rows runs the same resize as adding them.
    ''' </summary>
    Private Sub Dgv_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs)
        SetTlpCellHeight(DirectCast(sender, DataGridView))
    End Sub

    ''' <summary>
    ''' The drop-down width is recomputed on every hover, so that it fits the items currently in the
    ''' list.
    ''' </summary>
    Private Sub Cbx_MouseHover(sender As Object, e As EventArgs)
        Try
            Dim cb As ComboBox = DirectCast(sender, ComboBox)
            If cb.Items.Count > 0 Then
                cb.DropDownWidth = CbDropDownWidth(cb)
            End If
        Catch ex As Exception
            Stop
        End Try
    End Sub

End Class
