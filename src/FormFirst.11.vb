Imports System.ComponentModel
Imports System.IO

Partial Public Class FormFirst
    Inherits Form

#Region "Option Page"
    ''' <summary>
    ''' Collapses the PC-DMIS option group. The affected rows run from the row holding LineEndQdas,
    ''' which is included, up to the row just above LineEndPcd. For example, if LineEndQdas is in
    ''' row 10 and LineEndPcd in row 15, rows 10 to 14 get zero height and their controls are
    ''' hidden. The LineEndPcd row itself is left as it is.
    ''' </summary>
    Private Sub HidePcdOption()
        Try
            With TlpSettings
                Dim startRowIndex As Integer = .GetRow(LineEndQdas)
                Dim endRowIndex As Integer = .GetRow(LineEndPcd) - 1
                .SuspendLayout()
                ' Both status icons are hidden before the rows collapse. The online icon's
                ' visibility is what SplitContSettings_VisibleChanged checks before it reapplies
                ' the PC-DMIS group state.
                PbPcdOnline.Visible = False 'reset the little online icon
                PbImportPcd.Visible = False 'reset the little online icon
                ' A row with zero height still holds its controls, so each cell's control is also
                ' hidden. Hidden controls cannot take focus or be clicked. Empty cells return
                ' Nothing and are skipped.
                For rowIndex As Integer = startRowIndex To endRowIndex
                    .RowStyles(rowIndex).Height = 0
                    For colIndex = 0 To .ColumnCount - 1
                        Dim ctr = .GetControlFromPosition(colIndex, rowIndex)
                        If ctr IsNot Nothing Then ctr.Visible = False
                    Next colIndex
                Next rowIndex
                .ResumeLayout()
            End With
        Catch ex As Exception
            ex.WriteErrorMessage(True, "HidePcdOption", MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Collapses only the single settings row that holds LblExcelConnection. Zero height and hidden
    ''' controls are applied the same way as in HidePcdOption.
    ''' </summary>
    Private Sub HideExcelInteropOption()
        Try
            With TlpSettings
                Dim startRowIndex As Integer = .GetRow(LblExcelConnection)
                .SuspendLayout()
                .RowStyles(startRowIndex).Height = 0
                For colIndex = 0 To .ColumnCount - 1
                    Dim ctr = .GetControlFromPosition(colIndex, startRowIndex)
                    If ctr IsNot Nothing Then ctr.Visible = False
                Next colIndex
                .ResumeLayout()
            End With
        Catch ex As Exception
            ex.WriteErrorMessage(True, "HideExcelInteropOption", MessageBoxIcon.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' A left click on the settings title flips every group in turn. The two arrays are paired by
    ''' index, so btns(i) must belong to ends(i); reordering only one of them would pair a button
    ''' with the wrong end marker. Each call inverts that group's own arrow, so collapsed groups
    ''' expand and expanded ones collapse. Nothing is forced to one common state.
    ''' </summary>
    Private Sub LblSettings_MouseClick(sender As Object, e As MouseEventArgs) Handles LblSettings.MouseClick
        If e.Button = MouseButtons.Left Then
            Dim btns() As Button = {BtGeneral, BtQdas, BtPcd, BtAdvanced, BtAscii, BtExcel}
            Dim ends() As PictureBox = {LineEndGeneral, LineEndQdas, LineEndPcd, LineEndAdvanced, LineEndAsci, LineEndExcel}
            ' The table stays hidden while the six groups change and is shown again afterwards.
            ' Its rows are therefore not displayed half-updated between calls.
            TlpSettings.Visible = False
            For i = 0 To btns.Length - 1
                CollapsExpandMenu(btns(i), ends(i), True)
            Next
            TlpSettings.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all six group buttons. It finds the end-marker PictureBox that closes the
    ''' clicked button's group and toggles that group, flipping the arrow.
    ''' </summary>
    Private Sub BtExpand_Click(sender As Object, e As EventArgs) Handles BtAdvanced.Click, BtAscii.Click, BtPcd.Click, BtQdas.Click, BtExcel.Click, BtGeneral.Click
        Dim btn As Control = CType(sender, Control)
        Dim lbl As PictureBox = Nothing
        ' Select Case True with Is compares object references, and the first matching case wins.
        Select Case True
            Case btn Is BtPcd
                lbl = LineEndPcd
            Case btn Is BtQdas
                lbl = LineEndQdas
            Case btn Is BtAscii
                lbl = LineEndAsci
            Case btn Is BtExcel
                lbl = LineEndExcel
            Case btn Is BtGeneral
                lbl = LineEndGeneral
            Case btn Is BtAdvanced
                lbl = LineEndAdvanced
        End Select
        CollapsExpandMenu(btn, lbl, True)
    End Sub

    ''' <summary>
    ''' Clicking a group's caption label behaves like clicking its button. Only the left mouse
    ''' button counts. The label is mapped to both the header button and the end marker of the same
    ''' group.
    ''' </summary>
    Private Sub LblExpand_MouseClick(sender As Object, e As MouseEventArgs) Handles LblExcel.MouseClick, LblGeneral.MouseClick, LblAscii.MouseClick, LblAdvanced.MouseClick, LblQdas.MouseClick, LblPcd.MouseClick
        If e.Button = MouseButtons.Left Then
            Dim lbl As Label = CType(sender, Label)
            Dim el As PictureBox = Nothing
            Dim btn As Control = Nothing
            Select Case True
                Case lbl Is LblPcd
                    btn = BtPcd
                    el = LineEndPcd
                Case lbl Is LblQdas
                    btn = BtQdas
                    el = LineEndQdas
                Case lbl Is LblAscii
                    btn = BtAscii
                    el = LineEndAsci
                Case lbl Is LblExcel
                    btn = BtExcel
                    el = LineEndExcel
                Case lbl Is LblGeneral
                    btn = BtGeneral
                    el = LineEndGeneral
                Case lbl Is LblAdvanced
                    btn = BtAdvanced
                    el = LineEndAdvanced
            End Select
            CollapsExpandMenu(btn, el, True)
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the rows strictly between a group's header button and its end marker. The
    ''' button text is the state: "⌃" means expanded and "⌄" means collapsed. When changeSymbol is
    ''' True the arrow is flipped first; when it is False the current arrow is only re-applied.
    ''' Expanded rows get their heights back from SettingsRowsSize, so that cache must hold each
    ''' row's last nonzero height. The collapsed state is finally stored in My.Settings.
    ''' </summary>
    Private Sub CollapsExpandMenu(ctr As Control, endPos As Control, Optional changeSymbol As Boolean = False)
        Const show As Boolean = True
        With TlpSettings
            Try
                .SuspendLayout()
                Dim designType As XlDesignType = ExcelReport.DesignType
                ' The +1 and -1 leave out the header row and the marker row. For example, a header
                ' in row 3 and a marker in row 8 give rows 4 to 7.
                Dim startRowIndex As Integer = .GetRow(ctr) + 1
                Dim endRowIndex As Integer = .GetRow(endPos) - 1
                Dim startDgvRowIdx As Integer = .GetRow(DgvXlGeneralTraces)
                Dim startLblRowIdx As Integer = .GetRow(LblXlTraces)
                Dim endLblRowIdx As Integer = .GetRow(LineEndXlTraces)
                Dim startLbRowIdx As Integer = .GetRow(LbXlOutputPath)
                Dim endLbRowIdx As Integer = .GetRow(LineExcelHeader)
                ' The ternary yields a Char, which becomes a String when assigned to Text. After
                ' this line, symbUp reads the new state.
                If changeSymbol Then ctr.Text = If(ctr.Text.Equals("⌄"), "⌃"c, "⌄"c)
                Dim symbUp As Boolean = ctr.Text.Equals("⌃")
                Dim visibility As Boolean
                For i = startRowIndex To endRowIndex 'need = otherwise the last row won't be set visible
                    visibility = symbUp
                    ' hide cell rows in settings
                    If designType = XlDesignType.Default Then
                        If i >= startLbRowIdx AndAlso i < endLbRowIdx OrElse
                       i >= startLblRowIdx AndAlso i < (endLblRowIdx + 1) Then
                            visibility = False
                        End If
                    ElseIf designType = XlDesignType.XlDesign1 Then
                        If i >= startLbRowIdx AndAlso i < endLbRowIdx Then visibility = False
                    ElseIf designType = XlDesignType.XlDesign2 Then
                        If i >= startLblRowIdx AndAlso i < (endLblRowIdx + 1) Then visibility = False
                    End If
                    ' Visible rows take back their cached height, and hidden rows get zero height.
                    If visibility = show Then
                        .RowStyles(i).Height = SettingsRowsSize(i)
                    Else
                        .RowStyles(i).Height = 0
                    End If
                    For colIndex = 0 To .ColumnCount - 1
                        Dim ctrl = .GetControlFromPosition(colIndex, i)
                        If ctrl IsNot Nothing Then
                            ctrl.Visible = visibility
                            ' Grids in the toggled rows lose any cell selection, whether they are
                            ' being shown or hidden.
                            If TypeOf ctrl Is DataGridView Then CType(ctrl, DataGridView).ClearSelection()
                        End If
                    Next colIndex
                Next i
                Dim strExpand As String = LangString("ToolTip1_ExpandMenu", False)
                Dim strCollaps As String = LangString("ToolTip1_CollapsMenu", False)
                ' The tooltip names the action of the next click. An expanded group shows the
                ' collapse text, and a collapsed group shows the expand text.
                ToolTip1.SetToolTip(ctr, If(symbUp, strCollaps, strExpand))
                ' The saved flag is True when the group ends up collapsed ("⌄"). Buttons other
                ' than these six leave the settings unchanged.
                Select Case True
                    Case ctr Is BtPcd
                        My.Settings.CollapsPcdMenu = ctr.Text.Equals("⌄")
                    Case ctr Is BtQdas
                        My.Settings.CollapsQdasMenu = ctr.Text.Equals("⌄")
                    Case ctr Is BtAscii
                        My.Settings.CollapsAsciiMenu = ctr.Text.Equals("⌄")
                    Case ctr Is BtExcel
                        My.Settings.CollapsExcelMenu = ctr.Text.Equals("⌄")
                    Case ctr Is BtGeneral
                        My.Settings.CollapsGeneralMenu = ctr.Text.Equals("⌄")
                    Case ctr Is BtAdvanced
                        My.Settings.CollapsAdvancedMenu = ctr.Text.Equals("⌄")
                End Select
            Catch ex As Exception
                ex.WriteErrorMessage(True, "CollapsExpandMenu", MessageBoxIcon.Error)
            Finally
                ' ResumeLayout runs in Finally, so the table's layout resumes even when an error
                ' is reported.
                .ResumeLayout()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Does nothing until formIsLoaded is set. When the settings page is hidden, every row's
    ''' current nonzero height is saved. When it is shown again, each group whose arrow reads "⌄" is
    ''' re-applied with changeSymbol False. Because symbUp is then False, all rows of those groups
    ''' are set to zero height and hidden again. The PC-DMIS group is only re-applied while the
    ''' online icon is visible.
    ''' </summary>
    Private Sub SplitContSettings_VisibleChanged(sender As Object, e As EventArgs) Handles SplitContSettings.VisibleChanged
        Const show As Boolean = True
        Try
            Dim splitCont = CType(sender, SplitContainer)
            If formIsLoaded Then
                Select Case splitCont.Visible
                    Case show
                        If PbPcdOnline.Visible AndAlso BtPcd.Text = "⌄" Then ' called from MapDrive
                            CollapsExpandMenu(BtPcd, LineEndPcd, False)
                        End If
                        If BtQdas.Text = "⌄" Then
                            CollapsExpandMenu(BtQdas, LineEndQdas, False)
                        End If
                        If BtAscii.Text = "⌄" Then
                            CollapsExpandMenu(BtAscii, LineEndAsci, False)
                        End If
                        If BtExcel.Text = "⌄" Then
                            CollapsExpandMenu(BtExcel, LineEndExcel, False)
                        End If
                        If BtGeneral.Text = "⌄" Then
                            CollapsExpandMenu(BtGeneral, LineEndGeneral, False)
                        End If
                        If BtAdvanced.Text = "⌄" Then
                            CollapsExpandMenu(BtAdvanced, LineEndAdvanced, False)
                        End If
                    Case Else
                        With TlpSettings
                            For rowIndex = 0 To .RowCount - 1
                                Dim actHeight As Single = .RowStyles(rowIndex).Height
                                ' Rows that are collapsed (height 0) are skipped, so they keep
                                ' their earlier cached height. For example, a row cached at 28
                                ' that is now collapsed stays 28, and expanding it later restores
                                ' 28 instead of 0.
                                If actHeight > 0 Then
                                    ' RowStyle heights are Single. CInt rounds to the nearest
                                    ' integer, with halves going to the even number, so 24.5
                                    ' becomes 24.
                                    SettingsRowsSize(rowIndex) = CInt(actHeight)
                                End If
                            Next
                        End With
                End Select
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "SplitContSettings_VisibleChanged", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the Excel design type directly, without reading the Excel group's arrow. Output-path
    ''' rows are shown only for XlDesign2, and trace rows only for XlDesign1. Under Default both
    ''' ranges are hidden. This matches the ranges that CollapsExpandMenu hides.
    ''' </summary>
    Private Sub ShowHideXlPartRows()
        Try
            Dim designType As XlDesignType = ExcelReport.DesignType
            Dim dgvRowIdx = TlpSettings.GetRow(DgvXlGeneralTraces)
            Dim lblRowIdx = TlpSettings.GetRow(LblXlTraces)
            Dim endLblRowIdx = TlpSettings.GetRow(LineEndXlTraces)
            Dim lbRowIdx = TlpSettings.GetRow(LbXlOutputPath)
            Dim lineRowIdx = TlpSettings.GetRow(LineExcelHeader)
            Dim visibility As Boolean = designType = XlDesignType.XlDesign2

            ' hide cell rows in settings
            With TlpSettings
                .SuspendLayout()
                ' Covers the rows from LbXlOutputPath up to the row before LineExcelHeader. Shown
                ' rows take their height from SettingsRowsSize.
                For r = lbRowIdx To lineRowIdx - 1
                    .RowStyles(r).Height = If(visibility, SettingsRowsSize(r), 0)
                    For colIndex = 0 To .ColumnCount - 1
                        Dim ctr = .GetControlFromPosition(colIndex, r)
                        If ctr IsNot Nothing Then ctr.Visible = visibility
                    Next
                Next
                visibility = designType = XlDesignType.XlDesign1
                ' Unlike the loop above, the upper bound includes the LineEndXlTraces marker row
                ' itself.
                For r = lblRowIdx To endLblRowIdx
                    .RowStyles(r).Height = If(visibility, SettingsRowsSize(r), 0)
                    For colIndex = 0 To .ColumnCount - 1
                        Dim ctr = .GetControlFromPosition(colIndex, r)
                        If ctr IsNot Nothing Then ctr.Visible = visibility
                    Next
                    ' A visible row writes its height back into the cache, which keeps
                    ' SettingsRowsSize in step. A hidden row has height 0 and leaves its cached
                    ' value unchanged.
                    If .RowStyles(r).Height > 0 Then SettingsRowsSize(r) = CInt(.RowStyles(r).Height)
                Next
                .ResumeLayout()
            End With
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ShowHideXlPartRows", MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "PC-DMIS/PcDmigo"
    ''' <summary>
    ''' Toggles online mode with PC-DMIS and returns True when the mode was changed. If Options.Pcd
    ''' is Nothing, the nullable comparison yields Nothing, which If treats as False, so the method
    ''' goes on. Only an explicit Licensed = False stops it. The early Returns inside skip the
    ''' LockUnlock call at the end.
    ''' </summary>
    Private Function CanSetPcdOnline() As Boolean
        Const activates As Boolean = True
        Try
            Dim pcdOnlineSetted As Boolean = False
            With PbPcdOnline
                If Options.Pcd?.Licensed = False Then Return False
                ' While online, the first branch switches off. It resets the icon, releases the
                ' COM event source and restores the Home view. While offline, the second branch
                ' connects, but only when WindowPcd returns a positive value. A result of 0 leaves
                ' everything unchanged and returns False.
                Select Case UsePcdOnline
                    Case activates
                        .Image = My.Resources.PcdOnline
                        UsePcdOnline = False
                        If PcdEvents IsNot Nothing Then
                            Try
                                ' Releasing the runtime callable wrapper frees the event source
                                ' object. A failure there is only logged, and the field is cleared
                                ' in any case.
                                Runtime.InteropServices.Marshal.ReleaseComObject(PcdEvents)
                            Catch ex As Exception
                                ex.WriteErrorMessage(False, "CanSetPcdOnline", MessageBoxIcon.Error)
                            End Try
                            PcdEvents = Nothing
                        End If
                        StopProgressBar(StStripFirst)
                        UpdateStatusLabel("", StatusFirst, False)
                        ' AndAlso short-circuits, so AllDimensions is only indexed when ListIndex
                        ' is not -1 and the list exists. The previous import is shown again when
                        ' the selected entry has characteristics; otherwise Home is cleared.
                        If ListIndex > -1 AndAlso AllDimensions IsNot Nothing AndAlso AllDimensions(ListIndex).Characteristics.Count > 0 Then
                            SetPartHeaderSource(AllDimensions.ToList)
                            DisplayImportData(UsedCharList)
                        Else
                            ClearHome()
                        End If
                        pcdOnlineSetted = True
                    Case Else
                        Dim nbrPcd As Integer = WindowPcd()
                        If nbrPcd > 0 Then
                            ' Attaches to the PC-DMIS application through COM automation. Online
                            ' mode needs both an active part program and its Commands collection.
                            Pcd.App = CType(GetObject("", "PCDLRN.Application"), PCDLRN.Application)
                            Pcd.Part = Pcd.App.ActivePartProgram
                            If Pcd.Part IsNot Nothing Then
                                Pcd.Cmds = Pcd.Part.Commands
                                If Pcd.Cmds Is Nothing Then
                                    Return False
                                Else
                                    ' Online mode is marked and PcdEvents is set only after
                                    ' Commands has been obtained. A part program without commands
                                    ' returns False and leaves the mode off.
                                    UsePcdOnline = True
                                    PcdEvents = Pcd.App.ApplicationEvents
                                    .Image = My.Resources.PcdOnlineStart
                                    StartProgressBar(StStripFirst)
                                    ShowPage(SplitContHome)
                                    Dim waitMsg As String = LangString("Status_PcdWaitForExecution", False)
                                    ' The header is filled from the part program before the
                                    ' culture switches to en-US. The list reset runs only when
                                    ' DllConnected reports True.
                                    SetPartHeaderData()
                                    ChangeCulture("en-US")
                                    If DllConnected() Then ResetListsUsingPcDmis()
                                    UpdateStatusLabel(waitMsg, StatusFirst, False)
                                End If
                            Else
                                UpdateStatusLabel(LangString("Status_PcdMRNotLoaded", False), StatusFirst, True)
                                Return False
                            End If
                            pcdOnlineSetted = True
                        End If
                End Select
                ' Runs after either branch has finished normally and updates the lock state of the
                ' base panel with the online icon.
                LockUnlock(SplitContBase, PbPcdOnline)
                Return pcdOnlineSetted
            End With
        Catch ex As Exception
            ex.WriteErrorMessage(True, "CanSetPcdOnline", MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Performs a one-time import of the active part program. The PC-DMIS window is hidden while it
    ''' runs, and its earlier visibility is restored afterwards. PcdImport runs under the en-US
    ''' culture, and the UI culture is switched back right after it.
    ''' </summary>
    Private Sub ImportFromPcd()
        ' The start time is only used in Finally. There, the elapsed time is shown in a message
        ' box, but only when a debugger is attached.
        Dim startTimeMeasured As Date = Now
        Try
            If Options?.Pcd?.Licensed = False Then Exit Sub
            UpdateStatusLabel("", StatusFirst, False)
            ShowPage(SplitContHome)
            If PcdIsRunning() Then
                StartProgressBar(StStripFirst)
                Pcd.Part = Pcd.App.ActivePartProgram
                If Pcd.Part IsNot Nothing Then
                    ClearHome()
                    Pcd.Cmds = Pcd.Part.Commands
                    If Pcd.Cmds IsNot Nothing Then
                        AppSettings.Import = ImportType.PCD
                        Dim visible As Boolean = Pcd.App.Visible
                        Pcd.App.Visible = False
                        Try
                            ChangeCulture("en-US")
                            PcdImport(StStripFirst)
                        Finally
                            ChangeCulture(UICultureName)
                            If Pcd.App IsNot Nothing Then Pcd.App.Visible = visible
                        End Try
                        ' Or evaluates both operands. The header is filled when either the
                        ' comments list or the traces list exists.
                        If PcdComments IsNot Nothing Or PcdTraces IsNot Nothing Then
                            If AppSettings.Advanced.ShowProgress = False Then UpdateStatusLabel(LangString("Status_FillData", False), StatusFirst, False)
                            SetPartHeaderSource(AllDimensions.ToList)
                            Dim generalFields As GenTraceFields = ExcelReport.TraceFields?.GeneralTraceFields
                            ' Takes as the Excel file the value of the first trace whose name
                            ' matches the configured BookName, ignoring case. For example, a
                            ' BookName of "book" matches a trace named "BOOK". Later matches are
                            ' ignored.
                            If generalFields?.BookName IsNot Nothing AndAlso PcdTraces IsNot Nothing AndAlso PcdTraces.Count > 0 Then
                                For Each tr As ClsTrace In PcdTraces
                                    If tr.Name.Equals(generalFields.BookName, StringComparison.InvariantCultureIgnoreCase) Then
                                        AppStartParameter.ExcelFile = tr.Value
                                        Exit For
                                    End If
                                Next tr
                            End If
                            UpdateStatusLabel(LangString("Status_PcdMRWasRead", False).Replace("{0}", Pcd.App.ActivePartProgram.Name), StatusFirst, False)
                        End If
                        If Pcd.App IsNot Nothing Then Pcd.App.Visible = visible
                    End If
                Else
                    UpdateStatusLabel(LangString("Status_PcdMRNotLoaded", False), StatusFirst, False)
                End If
                StopProgressBar(StStripFirst)
                ' Resets the flag so that the first-command branch in PcdEvents_OnObjectExecuted
                ' runs again on the next execution.
                FirstPcdCmdReaded = False
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ImportFromPcd", MessageBoxIcon.Error)
        Finally
            If Debugger.IsAttached Then
                Dim deltaMeasured As TimeSpan = Now.Subtract(startTimeMeasured)
                Dim title As String = "PC-DMIS inport elapsed time"
                MessageBox.Show($"Elapsed = {Math.Round(deltaMeasured.TotalMilliseconds, 0)} milliseconds ({Math.Round(deltaMeasured.TotalSeconds, 1)} seconds)", title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-entry header list from the active part program. The file name comes from
    ''' FullName, the description from PartName, the amendment from RevisionNumber and the number
    ''' from SerialNumber. The characteristics list is left empty. The list goes to
    ''' SetPartHeaderSource, and then the result controls are hidden. Errors are logged without the
    ''' True flag that the other handlers pass.
    ''' </summary>
    Public Sub SetPartHeaderData()
        Try
            Pcd.Part = Pcd.App?.ActivePartProgram
            If Pcd.Part IsNot Nothing Then
                Dim partList As New BindingList(Of CharacteristicsList) From {
                    New CharacteristicsList With {
                        .DFileName = Pcd.Part.FullName,
                        .DPartDescript = Pcd.Part.PartName,
                        .DPartAmendment = Pcd.Part.RevisionNumber,
                        .DPartNumber = Pcd.Part.SerialNumber,
                        .Characteristics = New BindingList(Of Characteristic)
                    }
                }
                SetPartHeaderSource(partList.ToList)
                ' Event callbacks can arrive on another thread, so the control changes go through
                ' Invoke whenever InvokeRequired is True. Both branches hide the same four
                ' controls.
                If InvokeRequired Then
                    Invoke(Sub()
                               LblTotal.Visible = False
                               PanAmpel.Visible = False
                               DgvCharacteristics.Visible = False
                               DgvCharacteristicProperties.Visible = False
                           End Sub)
                Else
                    LblTotal.Visible = False
                    PanAmpel.Visible = False
                    DgvCharacteristics.Visible = False
                    DgvCharacteristicProperties.Visible = False
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(False, "SetPartHeaderData", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when DllConnected reports True. It resets the lists and starts the progress
    ''' display. In command mode 2, GetTmpListOnline is started on the thread pool and is not
    ''' awaited.
    ''' </summary>
    Private Sub PcdEvents_OnStartExecution(ByVal PartProg As PCDLRN.PartProgram) Handles PcdEvents.OnStartExecution
        Try
            If DllConnected() Then
                ResetListsUsingPcDmis()
                StartProgressBar(StStripFirst)
                If AppSettings.Advanced.ShowProgress = False Then UpdateStatusLabel(LangString("Status_PcdExecuted", False), StatusFirst, False)
                If AppSettings.PCDMIS.PcdCmdMode = 2 Then
                    Task.Run(Sub() GetTmpListOnline())
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "PcdEvents_OnStartExecution", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each executed PC-DMIS command. The command is stored in Pcd.Cmd before the Try
    ''' block, so it is set even if later steps fail. The progress bar or status text is started
    ''' only while the first-command flag is False. Progress is updated against the total number of
    ''' commands in Pcd.Cmds.
    ''' </summary>
    Private Sub PcdEvents_OnObjectExecuted(ByVal PartProg As PCDLRN.PartProgram, ByVal PcdCmd As PCDLRN.Command) Handles PcdEvents.OnObjectExecuted
        Const start As Boolean = True
        Pcd.Cmd = PcdCmd
        Try
            If FirstPcdCmdReaded = False Then
                Select Case AppSettings.Advanced.ShowProgress
                    Case start
                        StartProgressBar(StStripFirst)
                    Case Else
                        UpdateStatusLabel(LangString("Status_PcdExecuted", False), StatusFirst, False)
                End Select
            End If
            ' The second argument is True only in command mode 2, the same mode in which the start
            ' handler runs GetTmpListOnline.
            ReadPcdCommand(PcdCmd, AppSettings.PCDMIS.PcdCmdMode = 2, 0, False)
            If AppSettings.Advanced.ShowProgress Then UpdateProgressBar(StStripFirst, Pcd.Cmds.Count)
            If AppSettings.CloseInLoop Then
                ' A Windows Forms timer ticks on the thread that created it. It is therefore
                ' created and started through Invoke on the UI thread, with a 100 ms interval.
                ' While CloseInLoop is set, a new timer is created for every executed command.
                Invoke(Sub()
                           timerCloseInLoop = New Timer With {.Interval = 100}
                           AddHandler timerCloseInLoop.Tick, AddressOf TimerCloseInLoop_Tick
                           timerCloseInLoop.Start()
                       End Sub)
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "PcdEvents_OnObjectExecuted", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the routine name and the termination type, and resets the first-command flag. It then
    ''' only starts TimerPcdEndExecution, going through Invoke when called from a non-UI thread.
    ''' </summary>
    Private Sub PcdEvents_OnEndExecution(ByVal PartProg As PCDLRN.PartProgram, ByVal TerminationType As Integer) Handles PcdEvents.OnEndExecution
        Const byInvoke As Boolean = True
        Try
            routineName = Pcd.App?.ActivePartProgram?.Name
            PcdTerminationType = TerminationType
            FirstPcdCmdReaded = False
            Select Case InvokeRequired
                Case byInvoke
                    Invoke(Sub()
                               TimerPcdEndExecution.Start()
                           End Sub)
                Case Else
                    TimerPcdEndExecution.Start()
            End Select
        Catch ex As Exception
            ex.WriteErrorMessage(True, "PcdEvents_OnEndExecution", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when MinimizeToTray is set. When minimizing, the current state is saved in
    ''' winStateBeforeMinimize first. For any other target state the form is maximized, then waits
    ''' 10 ms, and then is set to the target. For example, Normal goes Maximized first and then
    ''' Normal.
    ''' </summary>
    Private Sub FormState(ws As FormWindowState)
        Try
            If AppSettings.PCDMIS.MinimizeToTray Then
                If ws = FormWindowState.Minimized Then
                    winStateBeforeMinimize = WindowState
                Else
                    WindowState = FormWindowState.Maximized
                    Threading.Thread.Sleep(10)
                End If
                WindowState = ws
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "FormState", MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Export"
    ''' <summary>
    ''' Clears the status and returns early when the license is not valid. Otherwise it runs an
    ''' AsciiExport. The open-file icon appears only if the file of the last export result exists.
    ''' The open-folder icon appears if any result succeeded.
    ''' </summary>
    Private Sub ExportAscii(multiExport As Boolean)
        Try
            ShowPage(SplitContHome)
            UpdateStatusLabel("", StatusFirst, False)
            If LicenseValid = False Then Exit Sub
            Dim exp As New AsciiExport(CbFileName, StStripFirst, StatusFirst, TlpAsciiOutputFile, multiExport)
            exp.FireAsciiExport()

            ' Last takes the final entry of ExportResults. If the list is empty, Last throws, and
            ' the Catch below reports the error.
            PbOpenFile.Visible = File.Exists(exp.ExportResults.Last.File)
            PbOpenFolder.Visible = exp.ExportResults.Any(Function(x) x.Success)
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ExportAscii", MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
