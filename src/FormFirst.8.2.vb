' Links the form to a running PCDLRN application and exports the measured characteristics.
' ImportFromPcd reads the commands of the active part program once. CanSetPcdOnline instead
' switches an online mode, in which the PcdEvents_ handlers react to execution: the start handler
' may launch a reader thread, each executed object is read as it runs, and the end handler defers
' its follow-up to a UI timer. All these paths share Pcd.App, Pcd.Part and Pcd.Cmds, the
' UsePcdOnline and FirstPcdCmdReaded flags, and the data set at myDimensions(ListIndex). From that
' data set, ExportAscii writes a separated text file, and UseExcelFile and SecondXlFileNeeded
' prepare the Excel output.
Imports PCDLRN
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Text

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Toggles online mode and returns whether it switched. It returns False when the PCDLRN
    ''' licence is off, when no part program or command collection is found, when WindowPcd is not
    ''' positive while offline, or on any exception.
    ''' </summary>
    Private Function CanSetPcdOnline() As Boolean
        CanSetPcdOnline = True
        Try
            Dim SetPcdOnline As Boolean = False
            Dim myPic As PictureBox = PbPcdOnline
            Dim msgStatus As String = String.Empty
            ' When Options.Pcd is Nothing, the comparison yields Nothing, which If treats as not
            ' true, so the check passes.
            If Options.Pcd?.Licensed = False Then
                CanSetPcdOnline = False
                Exit Function
            ElseIf UsePcdOnline Then
                myPic.Image = My.Resources.PcdOnline
                UsePcdOnline = False
                If PcdEvents IsNot Nothing Then
                    ' A failing ReleaseComObject is ignored, so that going offline always finishes
                    ' and the field is still cleared.
                    Try
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(PcdEvents)
                    Catch ex As Exception
                    End Try
                    PcdEvents = Nothing
                End If
                StopProgressBar(StStripFirst)
                UpdateStatusLabel(String.Empty, StatusFirst, False)
                ' FillData runs only when the current data set exists and holds at least one
                ' characteristic.
                If myDimensions IsNot Nothing AndAlso myDimensions(ListIndex).ca.Count > 0 Then
                    FillData()
                Else
                    ClearHomeScreen()
                End If
                SetPcdOnline = True
            ElseIf WindowPcd() > 0 Then
                ' GetObject with an empty path attaches to an instance that is already running
                ' instead of starting one.
                Pcd.App = CType(GetObject(, "PCDLRN.Application"), PCDLRN.Application)
                Pcd.Part = Pcd.App.ActivePartProgram
                If Pcd.Part IsNot Nothing Then
                    Pcd.Cmds = Pcd.Part.Commands
                    If Pcd.Cmds Is Nothing Then
                        CanSetPcdOnline = False
                        Exit Function
                    End If

                    ' The mode flag is set only after the command collection has been checked, so
                    ' a missing part program leaves the mode unchanged.
                    UsePcdOnline = True
                    ' Kept in the same field that the offline branch releases.
                    PcdEvents = Pcd.App.ApplicationEvents
                    myPic.Image = My.Resources.PcdOnlineStart
                    StartProgressBar(StStripFirst)
                    ShowPage(SplitContHome)
                    ClearHomeScreen()
                    msgStatus = LangString("Status_PcdWailForExecution")
                    SetHeaderData()
                    ' Unlike ImportFromPcd, this method does not restore UICulture afterwards.
                    ChangeCulture("en-US")
                    If PcdDimPar Is Nothing Then
                        ' Called only for its side effect here; its Boolean result is discarded.
                        DllConnected()
                    End If
                    UpdateStatusLabel(msgStatus, StatusFirst, False)
                Else
                    msgStatus = LangString("Status_PcdMRNotLoaded")
                    UpdateStatusLabel(msgStatus, StatusFirst, True)
                    CanSetPcdOnline = False
                    Exit Function
                End If
                SetPcdOnline = True
            End If
            ' Runs after either toggle direction, and also when neither branch applied, in which
            ' case the result is False.
            LockUnlock(SplitContBase, PbPcdOnline)
            CanSetPcdOnline = SetPcdOnline
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            CanSetPcdOnline = False
        End Try
    End Function

    ''' <summary>
    ''' Reads the active part program once, while the PCDLRN application is hidden, and fills the
    ''' grid from the imported commands, comments and traces.
    ''' </summary>
    Private Sub ImportFromPcd()
        Try
            ' Options.Pcd is read without ?. here, so a missing options object ends in the Catch
            ' block.
            If Options.Pcd.Licensed = False Then Exit Sub

            UpdateStatusLabel(String.Empty, StatusFirst, False)

            ShowPage(SplitContHome)

            If PcdIsRunning() Then
                StartProgressBar(StStripFirst)
                Pcd.Part = Pcd.App.ActivePartProgram
                If Pcd.Part IsNot Nothing Then
                    ClearHomeScreen()
                    Pcd.Cmds = Pcd.Part.Commands
                    If Pcd.Cmds IsNot Nothing Then
                        Pcd.App.Visible = False
                        SetHeaderData()
                        ChangeCulture("en-US")
                        ' PcdImport runs under en-US culture, and the user's UICulture is restored
                        ' right after it.
                        PcdImport(StStripFirst)
                        ChangeCulture(UICulture)
                        ' Or evaluates all three operands; any collection that is not Nothing
                        ' counts as imported data, even an empty one.
                        If PcdDim_Cmds IsNot Nothing Or PcdComments IsNot Nothing Or PcdTraces IsNot Nothing Then
                            ImportFrom = "PCD"
                            FillData()
                            ' When a book-name trace field is configured, the first trace whose
                            ' name matches it, ignoring case, supplies the ExcelFile start
                            ' parameter. For example, a trace "Workbook" matches the field
                            ' "WORKBOOK".
                            If ExcelReport.TraceFields?.GeneralTraceFields?.BookName IsNot Nothing Then
                                If PcdTraces.Count > 0 Then

                                    For Each pcdT As ClsTrace In PcdTraces
                                        If pcdT.Name_.ToUpper = ExcelReport.TraceFields?.GeneralTraceFields?.BookName.ToUpper Then
                                            StartArgs.StartParameter("ExcelFile") = pcdT.Value_
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        Pcd.App.Visible = True
                    End If
                Else
                    Dim msgStatus As String = LangString("Status_PcdMRNotLoaded")
                    UpdateStatusLabel(msgStatus, StatusFirst, False)
                End If
                StopProgressBar(StStripFirst)
                ' Reset so that the next execution shows its start status again.
                FirstPcdCmdReaded = False
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the file name, description, revision and serial number of the active part program
    ''' into the header controls. Invoke runs this synchronously on the UI thread, so callers on
    ''' other threads can use it. It returns True even when no part program is loaded and False only
    ''' on an exception.
    ''' </summary>
    Private Function SetHeaderData() As Boolean
        Try
            Invoke(Sub()
                       Pcd.Part = Pcd.App?.ActivePartProgram
                       If Pcd.Part IsNot Nothing Then
                           CbFileName.Text = Pcd.Part.FullName
                           TbPartDescription.Text = Pcd.Part.PartName
                           TbPartAmendmentStatus.Text = Pcd.Part.RevisionNumber
                           TbPartNumber.Text = Pcd.Part.SerialNumber
                           ShowConfigFile()
                       End If
                   End Sub)
            Return True
        Catch ex As Exception
            WriteErrorMessage(ex, False, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reacts only when DllConnected returns True. In command mode 2 it starts GetTmpListOnline on
    ''' a new thread, unless the previous thread is still alive. ThreadPcdCmdEx must already hold a
    ''' Thread, because its IsAlive is read first.
    ''' </summary>
    Private Sub PcdEvents_OnStartExecution(PartProg As PartProgram)
        Try
            If DllConnected() Then
                StartProgressBar(StStripFirst)
                ' With progress display on, the bar itself signals the run; otherwise a text
                ' status is shown.
                If Not AppSettings.General.ShowProgress Then
                    Dim msgStatus As String = LangString("Status_PcdExecuted")
                    UpdateStatusLabel(msgStatus, StatusFirst, False)
                End If

                If AppSettings.General.PcdCmdMode = 2 AndAlso Not ThreadPcdCmdEx.IsAlive Then
                    ThreadPcdCmdEx = New Thread(AddressOf GetTmpListOnline) With {.Name = "ThreadPcdCmdEx"}
                    ThreadPcdCmdEx.Start()
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Handles each executed command. While FirstPcdCmdReaded is False, every call repeats the
    ''' start indication. Both OnEndExecution and ImportFromPcd reset that flag.
    ''' </summary>
    Private Sub PcdEvents_OnObjectExecuted(PartProg As PartProgram, PcdCmd As Command)
        Try
            If Not FirstPcdCmdReaded Then
                If AppSettings.General.ShowProgress Then
                    StartProgressBar(StStripFirst)
                Else
                    Dim msgStatus As String = LangString("Status_PcdExecuted")
                    UpdateStatusLabel(msgStatus, StatusFirst, False)
                End If
            End If

            ' Mode 2 uses ReadPcdCommandEx with the arguments 0 and False; every other mode value
            ' uses ReadPcdCommand.
            Select Case AppSettings.General.PcdCmdMode
                Case 2
                    ReadPcdCommandEx(PcdCmd, 0, False)
                Case Else
                    ReadPcdCommand(PcdCmd)
            End Select
            If AppSettings.General.ShowProgress Then
                ' The progress bar is scaled by the total command count of the part program.
                UpdateProgressBar(StStripFirst, Pcd.Cmds.Count)
            End If
            If CloseInLoop Then
                ' The WinForms timer is created and started on the UI thread through Invoke, so
                ' that its Tick runs there after 100 ms. A new timer and handler are made for
                ' every executed object while CloseInLoop is set.
                Invoke(Sub()
                           TimerCloseInLoop = New System.Windows.Forms.Timer() With {.Interval = 100}
                           AddHandler TimerCloseInLoop.Tick, AddressOf TimerCloseInLoop_Tick
                           TimerCloseInLoop.Start()
                       End Sub)
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the routine name and termination type for later, resets the first-command flag, and
    ''' hands the remaining work to TimerPcdEndExecution on the UI thread.
    ''' </summary>
    Private Sub PcdEvents_OnEndExecution(PartProg As PartProgram, TerminationType As Integer)
        Try
            RoutineName = Pcd.App?.ActivePartProgram?.Name
            PcdTerminationType = TerminationType
            FirstPcdCmdReaded = False

            ' The event may arrive off the UI thread; the InvokeRequired check avoids a needless
            ' Invoke when already on it.
            If InvokeRequired Then
                Invoke(Sub()
                           TimerPcdEndExecution.Start()
                       End Sub)
            Else
                TimerPcdEndExecution.Start()
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when MinimizeToTray is on. Minimizing first records the current state in
    ''' WinStateBeforeMinimize. Any other target passes briefly through Maximized with a 10 ms
    ''' pause. For example, restoring to Normal goes Maximized, then Normal.
    ''' </summary>
    Private Sub FormState(ws As FormWindowState)
        Try
            If AppSettings.General.MinimizeToTray Then
                If ws = FormWindowState.Minimized Then
                    WinStateBeforeMinimize = WindowState
                Else
                    WindowState = FormWindowState.Maximized
                    Thread.Sleep(10)
                End If
                WindowState = ws
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Requires grid rows and a positive DgvCheckedValues result for column 2, otherwise it reports
    ''' that nothing is selected. With multiExport, each CbFileName entry is selected in turn and
    ''' ExportAscii runs once per entry.
    ''' </summary>
    Private Sub FireAsciiExport(multiExport As Boolean)
        Try
            If DgvCharacteristics.RowCount > 0 Then
                ShowPage(SplitContHome)
                UpdateStatusLabel(String.Empty, StatusFirst, False)
                If DgvCheckedValues(DgvCharacteristics, 2) > 0 Then
                    Select Case multiExport
                        Case True
                            For i As Integer = 0 To CbFileName.Items.Count - 1
                                CbFileName.SelectedIndex = i
                                ExportAscii()
                            Next
                        Case Else
                            ExportAscii()
                    End Select
                Else
                    Dim msg As String = LangString("Status_NotSelected")
                    UpdateStatusLabel(msg, StatusFirst, True)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the text lines in this order: trace lines as "label;value", then a header row of the
    ''' configured IDs, then one row per filtered characteristic. The lines are written as
    ''' ISO-8859-1.
    ''' </summary>
    Private Sub ExportAscii()
        Dim asciiFile As String = Nothing
        Dim msgStatus As String
        Try
            asciiFile = AsciiFileName(TlpAsciiOutputFile)
            If DgvCharacteristics.RowCount > 0 Then
                StartProgressBar(StStripFirst)
                Dim msg As String
                If asciiFile IsNot Nothing Then

                    If CanWriteFile(asciiFile) Then

                        ' A file that is in use raises IOException, which the IOException handler
                        ' reports with the file path.
                        If FileInUse(asciiFile, True) Then Throw New IOException()
                        AppSettings.General.HeaderType = 0

                        Dim asciiList As New List(Of String)
                        Dim mySeparator As String = AsciiReport.Separator
                        ' An empty configured separator falls back to a semicolon.
                        If mySeparator = String.Empty Then mySeparator = ";"
                        Dim Traces As List(Of ClsTrace) = myDimensions(ListIndex).AsciiTraces
                        ' GetAsciiTraces runs when AsciiTraces is Nothing or an empty list.
                        If Traces Is Nothing OrElse Traces.Count <= 0 Then GetAsciiTraces()
                        If myDimensions(ListIndex).AsciiTraces?.Count > 0 Then
                            For Each myTrace As ClsTrace In myDimensions(ListIndex).AsciiTraces
                                ' The label is Descr_ when it is not blank, otherwise Name_. For
                                ' example, Name_ "OP", an empty Descr_ and Value_ "12" give
                                ' "OP;12".
                                If String.IsNullOrWhiteSpace(myTrace.Descr_) Then
                                    asciiList.Add(myTrace.Name_ & mySeparator & myTrace.Value_)
                                Else
                                    asciiList.Add(myTrace.Descr_ & mySeparator & myTrace.Value_)
                                End If
                            Next
                        End If

                        Dim asciiHeader As New List(Of String)
                        If AsciiReport?.OutputValues?.AscValue IsNot Nothing Then
                            For Each asc As Asc_Values In AsciiReport.OutputValues.AscValue
                                asciiHeader.Add(asc.ID)
                            Next
                        End If

                        If asciiHeader.Count > 0 Then
                            asciiList.Add(String.Join(mySeparator, asciiHeader))
                        End If

                        ' Maps each header ID to a column code from 0 to 23 by comparing it with
                        ' the localized strings DgvAsciiCb0 to DgvAsciiCb23. An ID that matches no
                        ' code stays in the header but adds no column. An ID listed twice adds the
                        ' same key again, so Dictionary.Add throws and the general Catch handles
                        ' it.
                        Dim asciiSel As New Dictionary(Of Integer, String)
                        Dim cmbTxt As String = "DgvAsciiCb"
                        For Each asciiItem As String In asciiHeader
                            For index As Integer = 0 To 23
                                Dim txt As String = LangString(cmbTxt & index.ToString)
                                If asciiItem = txt Then
                                    asciiSel.Add(index, asciiItem)
                                End If
                            Next
                        Next

                        Dim DecimalPlaces As Integer = AppSettings.General.DecimalPlaces
                        Dim v As BindingList(Of ClsCharacteristics) = myDimensions(ListIndex).ca
                        Dim outList As List(Of ClsCharacteristics) = OutputList(v, AsciiReport.FeatureFilter)
                        ' An empty filtered list shows the exported status and returns before
                        ' File.WriteAllLines, so no file is written.
                        If outList Is Nothing OrElse outList.Count = 0 Then
                            msg = LangString("Status_AsciiFileExported")
                            UpdateStatusLabel(msg.Replace("{0}", asciiFile), StatusFirst, False)
                            PbOpenFile.Visible = True
                            PbOpenFolder.Visible = True
                            StopProgressBar(StStripFirst)
                            Exit Sub
                        End If

                        ' Data rows are produced only when at least one header ID matched a code.
                        If asciiSel.Count > 0 Then

                            For Each Characteristic As ClsCharacteristics In outList
                                Dim asciiDataList As New List(Of String)
                                For Each asciiItem As KeyValuePair(Of Integer, String) In asciiSel
                                    ' Code 0 has no Case, so it contributes nothing. For example,
                                    ' headers matching codes 1 and 3 give rows of "DisplayID;NOM",
                                    ' with NOM rounded to DecimalPlaces.
                                    Select Case asciiItem.Key
                                        Case 1
                                            asciiDataList.Add(Characteristic.DisplayID)
                                        Case 2
                                            Dim AxLetterEx As String = Characteristic.AxLetter
                                            If AppSettings.General.AxLetterExtended Then
                                                ' With extended axis letters on, AxLetterEx is used,
                                                ' falling back to AxLetter when it is Nothing.
                                                AxLetterEx = If(Characteristic.AxLetterEx IsNot Nothing, Characteristic.AxLetterEx, Characteristic.AxLetter)
                                            End If
                                            asciiDataList.Add(AxLetterEx)
                                        Case 3
                                            ' Nominal and tolerances bypass AscOutputValue, so
                                            ' they print as numbers even for skipped
                                            ' characteristics.
                                            asciiDataList.Add(FormatNumber(Characteristic.NOM, DecimalPlaces).ToString)
                                        Case 4
                                            asciiDataList.Add(FormatNumber(Characteristic.UTOL, DecimalPlaces).ToString)
                                        Case 5
                                            asciiDataList.Add(FormatNumber(Characteristic.LTOL, DecimalPlaces).ToString)
                                        Case 6
                                            asciiDataList.Add(AscOutputValue(Characteristic, Characteristic.MEAS).ToString)
                                        Case 7
                                            asciiDataList.Add(AscOutputValue(Characteristic, Characteristic.DEV).ToString)
                                        Case 8
                                            asciiDataList.Add(AscOutputValue(Characteristic, Characteristic.OOT).ToString)
                                        Case 9
                                            asciiDataList.Add(AscOutputValue(Characteristic, Characteristic.MIN).ToString)
                                        Case 10
                                            asciiDataList.Add(AscOutputValue(Characteristic, Characteristic.MAX).ToString)
                                        Case 11
                                            asciiDataList.Add(AscOutputValue(Characteristic, Characteristic.BONUS).ToString)
                                        Case 12
                                            asciiDataList.Add(Characteristic.MMC)
                                        Case 13
                                            asciiDataList.Add(Characteristic.Feat1)
                                        Case 14
                                            asciiDataList.Add(Characteristic.Feat2)
                                        Case 15
                                            asciiDataList.Add(Characteristic.Feat3)
                                        Case 16
                                            asciiDataList.Add(Characteristic.Datum1)
                                        Case 17
                                            asciiDataList.Add(Characteristic.Datum2)
                                        Case 18
                                            asciiDataList.Add(Characteristic.Datum3)
                                        Case 19
                                            asciiDataList.Add(Characteristic.DimType)
                                        Case 20
                                            asciiDataList.Add(Characteristic.Marked.ToString)
                                        Case 21
                                            asciiDataList.Add(Characteristic.Unit)
                                        Case 22
                                            asciiDataList.Add(Characteristic.OutType)
                                        Case 23
                                            asciiDataList.Add(Characteristic.Comm)
                                    End Select
                                Next
                                ' A row is kept only when some code produced a value.
                                If asciiDataList.Count > 0 Then asciiList.Add(String.Join(mySeparator, asciiDataList))
                            Next
                        End If

                        If asciiList.Count > 0 Then
                            ' asciiList is empty only when there are no traces, no header IDs and
                            ' no rows; that case shows a warning instead.
                            File.WriteAllLines(asciiFile, asciiList, Encoding.GetEncoding("iso-8859-1"))
                            msg = LangString("Status_AsciiFileExported")
                            UpdateStatusLabel(msg.Replace("{0}", asciiFile), StatusFirst, False)
                            PbOpenFile.Visible = True
                            PbOpenFolder.Visible = True
                        Else
                            msg = LangString("Msg_CantExportAscii")
                            ShowOnTop(msg, FormTitle(False, False),
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    End If
                    StopProgressBar(StStripFirst)
                End If
            End If
        Catch ex1 As FileNotFoundException
            StopProgressBar(StStripFirst)
            msgStatus = $"{ex1.Message}".Replace(vbNewLine, "; ")
            UpdateStatusLabel(msgStatus, StatusFirst, True)
            ShowErrorMessage(ex1, msgStatus, False)
        Catch ex2 As IOException
            StopProgressBar(StStripFirst)
            msgStatus = $"{ex2.Message} <{asciiFile}>".Replace(vbNewLine, "; ")
            UpdateStatusLabel(msgStatus, StatusFirst, True)
        Catch ex As Exception
            StopProgressBar(StStripFirst)
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the configured SkippedChar text for a skipped characteristic, otherwise p rounded to
    ''' DecimalPlaces. For example, 1.23456 with 3 places gives 1.235, with the current culture's
    ''' decimal separator. It returns Nothing on an exception.
    ''' </summary>
    Private Function AscOutputValue(myChar As ClsCharacteristics, p As Double) As String
        Try
            If myChar.Skipped Then
                Return AsciiReport.SkippedChar
            End If
            Return FormatNumber(p, AppSettings.General.DecimalPlaces).ToString
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Stores the column-format choice and, when a report format exists, asks for a workbook and
    ''' exports into it. CheckFileExists is off, so a new name may be typed. Ticking read-only keeps
    ''' the chosen file untouched: it is copied, overwriting the target, to a name such as
    ''' "Report_Copy.xlsx", and the export goes into the copy. Only the direct path updates
    ''' LastPathExcel. The result is the file used, or Nothing on cancel or when no format is set.
    ''' </summary>
    Private Function UseExcelFile(ctrKeyPressed As Boolean) As String
        Try
            Dim excelFile As String = Nothing

            AppSettings.ExcelReportSetup.ExcelColumnFormat = RbDimInColumns.Checked

            If ExcelReport.ReportFormat IsNot Nothing Then
                Using openFileDialog As New OpenFileDialog
                    openFileDialog.ShowReadOnly = True
                    openFileDialog.DefaultExt = ".xlsx"
                    openFileDialog.Filter = "Excel Files (*.xlsx;*.xls)|*.xlsx;*.xls|Excel Macro Files (*.xlsm)|*.xlsm"
                    openFileDialog.RestoreDirectory = True
                    openFileDialog.CheckFileExists = False
                    openFileDialog.InitialDirectory = My.Settings.LastPathExcel
                    If openFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                        If openFileDialog.ReadOnlyChecked Then
                            Using saveFileDialog As New SaveFileDialog()
                                saveFileDialog.InitialDirectory = My.Settings.LastPathExcel
                                saveFileDialog.Filter = "Excel Files (*.xlsx;*.xls)|*.xlsx;*.xls|Excel Macro Files (*.xlsm)|*.xlsm"
                                saveFileDialog.FileName = Path.GetFileNameWithoutExtension(openFileDialog.FileName) & "_Copy" & Path.GetExtension(openFileDialog.FileName)
                                If saveFileDialog.ShowDialog = DialogResult.OK Then
                                    File.Copy(openFileDialog.FileName, saveFileDialog.FileName, True)
                                    If File.Exists(saveFileDialog.FileName) Then
                                        ExportExcel(saveFileDialog.FileName, ctrKeyPressed)
                                        excelFile = saveFileDialog.FileName
                                    End If
                                End If
                            End Using
                        Else
                            ExportExcel(openFileDialog.FileName, ctrKeyPressed)
                            My.Settings.LastPathExcel = Path.GetDirectoryName(openFileDialog.FileName)
                            excelFile = openFileDialog.FileName
                        End If
                    End If
                End Using
            End If
            Return excelFile

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' With a SecondResultType start parameter, sets Selected on each characteristic whose Quantity
    ''' text is in the selected result list, overwriting earlier flags. It returns True when any
    ''' characteristic ends up selected. For example, the list {"1","3"} selects Quantity 3 but not
    ''' 2. An empty parameter returns False and leaves the flags as they are.
    ''' </summary>
    Private Function SecondXlFileNeeded() As Boolean
        'Second Result file ------------------------
        Try
            If StartArgs.StartParameter("SecondResultType") <> "" Then
                Dim SelectedResult As Integer = GetSelectedResult(StartArgs.StartParameter("SecondResultType"))
                Dim SetSelectedQty As List(Of String) = SelectedResultList(SelectedResult)

                For Each dim0 As ClsCharacteristics In myDimensions(ListIndex).ca.ToList
                    dim0.Selected = SetSelectedQty.Contains(CStr(dim0.Quantity))
                Next

                Dim myList = (From dim0 In myDimensions(ListIndex).ca.ToList
                              Where dim0.Selected = True).ToArray

                Return myList.Length > 0
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
        'End of second Result file -----------------
    End Function

End Class
