Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Telerik.Windows.Documents.Spreadsheet.Model

Namespace Progress
''' <summary>
''' Exports one measurement run of the current characteristic list into a workbook sheet and saves
''' the book; the whole export runs from the second constructor, and the result, including Success
''' and Error, is exposed through XlsData.
''' </summary>
Public Class ExcelDesign1

    ''' <summary>
    ''' Holds the open book, the active sheet, the shared row and column bounds (XL.Rows,
    ''' XL.Columns) and the current cell selection; every method below reads and moves these, so
    ''' they must be set in the order CreateExcelDataXD1 sets them.
    ''' </summary>
    Public XL As ExcelPro
    ''' <summary>
    ''' Creates nothing: XL and outputChars stay Nothing and no export runs, so the report methods
    ''' cannot be used after this constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Captured once from UsedCharList; its order fixes the row (or column) of each characteristic
    ''' and its Count fixes the length of every written block.
    ''' </summary>
    Private ReadOnly outputChars As List(Of Characteristic)
    ''' <summary>
    ''' Read once at construction, so a later change to the setting does not affect a running
    ''' export.
    ''' </summary>
    Private ReadOnly ShowProgress As Boolean
    Private ReadOnly StatStrip As StatusStrip
    ''' <summary>
    ''' Runs the whole export at once: XL gets the sheet names, then outputChars is captured, and
    ''' only then CreateExcelDataXD1 runs, because the report methods read outputChars.
    ''' </summary>
    Public Sub New(ByVal export As XlGlobal.XlExport, ByVal s_St As StatusStrip)
        Me.XL = New ExcelPro(True) With {.MasterSheet = export.MasterSheet, .UsedSheet = export.UsedSheet}
        StatStrip = s_St
        ShowProgress = AppSettings.Advanced.ShowProgress
        '-----------------------------------------------------------------------
        outputChars = UsedCharList
        XlsData = CreateExcelDataXD1(export)
    End Sub

    '3-------------------------------------------------------------------------*
    Public Property XlsData As XlGlobal.XlExport

    ''' <summary>
    ''' Opens or prepares the target book, reads the report ranges, writes with the row or column
    ''' layout and saves; any exception is logged and the export object is still returned with
    ''' Success as last assigned.
    ''' </summary>
    Private Function CreateExcelDataXD1(ByVal export As XlGlobal.XlExport) As XlGlobal.XlExport
        Const wahr As Boolean = True
        Try
            ' A missing sheet name falls back to a fixed default so the sheet lookup below always
            ' has a name.
            If String.IsNullOrEmpty(export.UsedSheet) Then export.UsedSheet = "UC-Sheet1"
            Select Case export.IsSecond
                Case wahr : ' Save data to the second Excel file
                    ' When the second-file save fails, the export is returned without any cell
                    ' being written.
                    If Not XL.SaveSecondXlFile(export, export.MasterSheet, True) Then
                        Return export
                    End If
                Case Else
                    '-- Open the Excel sheet ------------------------------------------------------
                    XL.Book = XL.OpenExcelBook(export.File, export.UsedSheet, False)
                    ' If the book could not be opened nothing is written and the export comes back
                    ' with Success untouched.
                    If XL.Book IsNot Nothing Then
                        ' A missing sheet is added rather than treated as an error; only a failed
                        ' add stops the export.
                        If Not XL.ExcelSheetExists(XL.Book, export.UsedSheet) Then
                            If Not XL.AddExcelSheet(XL.Book, export.UsedSheet, False, -1) Then Return export
                        End If
                        '-------------------------------------------------------------------------*}
                        XL.Sheet = XL.Book.Worksheets.Item(export.UsedSheet)
                        ' XL.UsedSheet is later copied back into export.UsedSheet, so the caller
                        ' sees the sheet that was actually used.
                        XL.UsedSheet = export.UsedSheet
                        '-------------------------------------------------------------------------*}
                    End If
            End Select
            '-------------------------------------------------------------------------*
            If XL.Book IsNot Nothing Then
                ' Both branches reach this point, but writing continues only when XL.Book is set;
                ' MeasNumber is cleared so the report method builds fresh block offsets.
                MeasNumber = Nothing     ' Init Offset data
                If ShowProgress Then UpdateProgressBar(StatStrip, 50)
                '-- Get the range for the report -------------------------------------
                Dim xr As BindingList(Of XlGlobal.ReportRange) = export.XlReportRange(ExcelReport)
                ' The report ranges are validated before any cell is touched; a non-Nothing error
                ' string returns the export unwritten.
                export.Error = export.EvaluateErrorString(xr)
                If export.Error IsNot Nothing Then Return export
                '---------------------------------------------------------------------*
                '3.. Write data from gauge measurement buffer into the Excel file ----*
                Select Case AppSettings.EXCEL.ExcelColumnFormat
                    ' True lays characteristics across columns with one block of rows per
                    ' measurement; False lays them down rows with one block of columns per
                    ' measurement.
                    Case wahr : export.Success = ReportByColumn(export.Number, xr)
                    Case Else : export.Success = ReportByRow(export.Number, xr)
                End Select
                '---------------------------------------------------------------------*
                export.UsedSheet = XL.UsedSheet
                ' The book is saved only after a successful write, under its own name taken into
                ' export.Copy, and Success then reflects the save result.
                If export.Success Then
                    export.Copy = XL.Book.Name
                    export.Success = XL.SaveExcelBook(export.Copy, False, Nothing)
                End If
            End If
            '-------------------------------------------------------------------------*}
        Catch ex As Exception
            ' The progress bar is stopped here because an exception skips the normal progress
            ' updates.
            StopProgressBar(StatStrip)
            ex.WriteErrorMessage(True, NameOf(CreateExcelDataXD1), MessageBoxIcon.Hand)
        End Try
        Return export
    End Function

    ''' <summary>
    ''' Reads the cells of a row span at column index, or of a column span at row index, and checks
    ''' them against the expected IDs; each expected ID has to stand at the same position in what was
    ''' read, and the read list must be at least as long as the expected one. Example: expected A,B
    ''' and sheet B,A gives False; sheet A,C gives False because B is missing.
    ''' </summary>
    Private Function SequenceEqual(ByVal charProp As List(Of String), ByVal rows As ExcelRows, ByVal columns As ExcelColumns, ByVal index As Integer) As Boolean
        Try
            Dim stringList As New List(Of String) ' Gets the current cell properties from Excel file
            Select Case True
                Case rows IsNot Nothing : For r As Integer = rows.StartRow To rows.EndRow  ' Read Rows
                        XL.CellSelection = XL.Sheet.Cells(r, index)
                        stringList.Add(XL.CellSelection.GetValue().Value.RawValue)
                    Next
                Case columns IsNot Nothing
                    For c As Integer = columns.StartColumn To columns.EndColumn  ' Read Columns
                        XL.CellSelection = XL.Sheet.Cells(index, c)
                        stringList.Add(XL.CellSelection.GetValue().Value.RawValue)
                    Next
                ' Without a row or column span there is nothing to compare and False comes back
                ' without a message.
                case else: return False
            End Select
            '--------------------------------------------------------------------------------------------------*
            Dim checklist As List(Of String) = (From i As Integer In Enumerable.Range(0, charProp.Count)
                                                Where i >= stringList.Count OrElse Not charProp(i).Equals(stringList(i))
                                                Select charProp(i)).ToList()
            ' A missing ID or a too short read list shows a warning and makes the caller stop
            ' before writing this measurement.
            If checklist.Count > 0 Or charProp.Count > stringList.Count Then
                Dim s As String = LangString("Msg_WrongSequence", False)
                ' The message box is owned by a new topmost form so it appears above other
                ' windows.
                ShowOnTop(s, Mdl_Language.FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            Return True
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(SequenceEqual), MessageBoxIcon.Hand)
        End Try
        ' Reached only after an exception has been logged, so a failed read also blocks writing.
        Return False
    End Function
    '--------------------------------------------------------------------------------------------------*
    Private Function CanWriteRange(ByVal rows As ExcelRows, ByVal columns As ExcelColumns, ByVal index As Integer) As Boolean
        Dim ret As Boolean = True
        Try
            ' check for the number of the measurement and save it if necessary
            ' make the check before every measurement!
            Select Case True
                Case rows IsNot Nothing
                    For r As Integer = rows.StartRow To rows.EndRow         ' Read Rows
                        XL.CellSelection = XL.Sheet.Cells(r, index)
                        ' The first occupied cell ends the scan; one filled cell is enough to
                        ' treat the range as used.
                        If Not XL.IsEmpty(XL.CellSelection) Then
                            ret = False : Exit For
                        End If
                    Next
                Case columns IsNot Nothing
                    For c As Integer = columns.StartColumn To columns.EndColumn  ' Read Columns
                        XL.CellSelection = XL.Sheet.Cells(index, c)
                        If Not XL.IsEmpty(XL.CellSelection) Then
                            ret = False : Exit For
                        End If
                    Next
                ' With no span given the range counts as used, so the dialog is still shown.
                Case Else : ret = False
            End Select
            '--------------------------------------------------------------------------------------------------*
            If Not ret Then            ' Restore from the WorkingFile or use a new number
                With New FormSetNumber(XL)
                    ' Any result other than OK keeps ret False, and the caller then writes
                    ' nothing.
                    Select Case .ShowDialog() = DialogResult.OK
                        Case True : ret = True : Case Else
                    End Select
                    ' A form shown with ShowDialog is not disposed on close, so it is disposed
                    ' here.
                    .Dispose()
                End With
            End If
            Return ret
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(CanWriteRange), MessageBoxIcon.Hand)
        End Try
        '--------------------------------------------------------------------------------------------------*
        Return False
    End Function

    ''' <summary>
    ''' Row layout: one row per characteristic starting at the row of report(7), and each
    ''' measurement number n gets its own block of availableProperties columns; the IDs are written
    ''' or checked, the block is located and checked for free cells, then header, date, part data
    ''' and per-characteristic values are written.
    ''' </summary>
    Private Function ReportByRow(ByVal n As Integer, ByVal report As BindingList(Of XlGlobal.ReportRange)) As Boolean
        Try
            const wahr As boolean = true
            '---------------------------------------------------------------------
            Dim selection As CellSelection
            dim allCharProp as BindingList(Of XlGlobal.ReportRange) = 
                    ImportantOutputProperties(report)
            ' Counts the output properties that have at least one cell; this is the width of one
            ' measurement block.
            Dim availableProperties As Integer = (
                    From p In allCharProp Where p.Cells IsNot Nothing AndAlso p.Cells.Count > 0
            ).Count()                                                   ' Get number of properties
            '---------------------------------------------------------------------
            Dim x As XlGlobal.ReportRange = Report(7)
            ' The block covers one row per characteristic, e.g. StartRow 10 with 25
            ' characteristics gives rows 10 to 34.
            XL.Rows.StartRow = x.Cells(0).Row
            XL.Rows.EndRow = XL.Rows.StartRow + outputChars.Count - 1
            ' Uses the smallest positive column of all property cells as the left edge of the
            ' first block; with no such cell, Min throws and the method returns False through the
            ' handler.
            XL.Columns.StartColumn =
                (
                    From p In allCharProp
                    Where p.Cells IsNot Nothing
                    From item In p.Cells
                    Where item.Column > 0
                    Select item.Column
                ).Min
            '---------------------------------------------------------------------
            Dim c As Integer = XL.Columns.StartColumn
            ' The ID column is filled only when its first cell is empty; otherwise the IDs already
            ' in the sheet must contain the current ones.
            x = Report(1)
            If x.Cells IsNot Nothing Then   ' Stop if other characteristic is found
                Dim col As Integer = x.Cells(0).Column
                selection = XL.Sheet.Cells(XL.Rows.StartRow, col)
                Select Case XL.IsEmpty(selection)
                    Case wahr
                        For i As Integer = 0 To outputChars.Count - 1
                            selection = XL.Sheet.Cells(XL.Rows.StartRow + i, col)
                            selection.SetValue(outputChars(i).DisplayID)
                        Next
                    Case Else
                        ' the sequence of characteristic within the file should be the same
                        Dim listOfCharId As List(Of String) = outputChars.Select(Function(ch) ch.DisplayID).ToList()
                        ' A mismatch stops this measurement before any value is written.
                        If Not SequenceEqual(listOfCharId, XL.Rows, Nothing, col) Then
                            Return False
                        End If
                End Select
            End If
            ' Write to the currently measured column
            Dim index As Integer
            ' n = 0 scans right along StartRow for the first empty cell (index stays 0 if none is
            ' found); otherwise the block starts at (n - 1) * width + StartColumn, e.g. n = 3,
            ' width 4, StartColumn 5 gives column 13.
            Select Case n                            ' Find last column
                Case 0
                    For i As Integer = XL.Columns.StartColumn To XL.Sheet.Columns.Count - 1
                        selection = XL.Sheet.Cells(XL.Rows.StartRow, i)
                        If XL.IsEmpty(selection) Then index = i : Exit For
                    Next
                Case Else : index = n * availableProperties + XL.Columns.StartColumn - availableProperties
            End Select
            ' MeasNumber carries the block position shared with XL and the number dialog; ColType
            ' False marks the row layout and Offset holds the block width.
            MeasNumber = New ClsMeasNum With {
                                 .SRow = XL.Rows.StartRow, .SCol = XL.Columns.StartColumn,
                                 .Item = XL.Columns.StartColumn, .CurNum = n, .NewNum = n,
                                 .Offs0 = index, .Offset = availableProperties, .ColType = False}
            ' The target column must be free before anything of this measurement is written.
            If Not CanWriteRange(XL.Rows, Nothing, index) Then Return False
            '-------------------------------------------------------------------*
            index = MeasNumber.Offs0
            ' col0 keeps the first column of the block for the date and time cells.
            Dim col0 As Integer = index
            '-------------------------------------------------------------------*
            XL.HeaderReport(False, index)   ' Set header and Characteristic Nominals, PartName...
            '-------------------------------------------------------------------*
            If New XlGlobal.CombineDateAndTime(report, False).Combine Then
                ' Date and time go as one text cell in the row of report(5), placed in the block's
                ' column rather than the template column.
                Dim range As XlGlobal.ReportCell = report(5).Cells(0)             ' Combine date and time
                selection = XL.Sheet.Cells(range.Row, col0)
                ' The first characteristic supplies date and time; an empty characteristic list
                ' throws here and the method returns False.
                selection?.SetValueAsText($"{outputChars(0).StrDate} {outputChars(0).StrTime}")
            Else
                x = report(5)                      ' Write Date
                selection = If(x.Cells Is Nothing, Nothing, XL.Sheet.Cells(x.Cells(0).Row, col0))
                ' Date and time go into the rows of report(5) and report(6), both in the block's
                ' first column; a design without them leaves them out.
                If selection IsNot Nothing Then XL.WriteDateTime(selection, outputChars(0).StrDate, Nothing)
                x = report(6)                      ' Write Time
                selection = If(x.Cells Is Nothing, Nothing, XL.Sheet.Cells(x.Cells(0).Row, col0))
                If selection IsNot Nothing Then XL.WriteDateTime(selection, outputChars(0).StrTime, Nothing)
            End If
            ' Part name, amendment and number come from AllDimensions(ListIndex) and are placed at
            ' the template column of each range, not inside the measurement block.
            x = report(18)                      ' Write PartName
            If x.Cells IsNot Nothing Then
                selection = XL.NewCellSelection(x.Cells(0), -1, x.Cells(0).Column, False)
                selection?.SetValue(AllDimensions(ListIndex).DPartDescript)
            End If
            x = report(19)                      ' Write PartAmendment
            If x.Cells IsNot Nothing Then
                selection = XL.NewCellSelection(x.Cells(0), -1, x.Cells(0).Column, False)
                selection?.SetValue(AllDimensions(ListIndex).DPartAmendment)
            End If
            x = report(20)                      ' Write PartNumber
            If x.Cells IsNot Nothing Then
                selection = XL.NewCellSelection(x.Cells(0), -1, x.Cells(0).Column, False)
                selection?.SetValue(AllDimensions(ListIndex).DPartNumber)
            End If
            '-------------------------------------------------------------------*
            ' Write Characteristic buffer data into Excel -------------------------
            For i As Integer = 0 To outputChars.Count - 1
                ' Characteristic i is written to row StartRow + i, matching the ID row written or
                ' checked above.
                Dim ci As Characteristic = outputChars(i)  ' pointer to Chars
                x = report(0)               ' Write CharID
                If x.Cells IsNot Nothing Then
                    selection = XL.NewCellSelection(x.Cells(0), XL.Rows.StartRow + i, x.Cells(0).Column, False)
                    ' The running position i + 1 is written as a number, not the DisplayID.
                    selection?.SetValue(CDbl(i + 1))
                End If

                x = report(2)
                If x.Cells IsNot Nothing Then   ' Write DEF
                    selection = XL.NewCellSelection(x.Cells(0), XL.Rows.StartRow + i, x.Cells(0).Column, False)
                    selection?.SetValue(ci.AxLetter)
                End If

                x = report(3)
                ' Symbols are written only when PcdFontInstalled is set, and the font is set
                ' before the value.
                If x.Cells IsNot Nothing AndAlso PcdFontInstalled Then   ' Write Symbols
                    selection = XL.NewCellSelection(x.Cells(0), XL.Rows.StartRow + i, x.Cells(0).Column, False)
                    selection?.SetFontFamily(New ThemableFontFamily("Pcdmis"))
                    selection?.SetValue(ci.Symbol)
                End If

                x = report(4)
                If x.Cells IsNot Nothing Then   ' Write Units
                    selection = XL.Sheet.Cells(XL.Rows.StartRow + i, x.Cells(0).Column)
                    ' Units, NOM, UTOL and LTOL are written only into empty cells, so values left
                    ' by an earlier measurement are kept.
                    If XL.IsEmpty(selection) Then selection.SetValue(ci.Unit)
                End If

                x = report(8)
                If x.Cells IsNot Nothing Then   ' Write NOM
                    selection = XL.Sheet.Cells(XL.Rows.StartRow + i, x.Cells(0).Column)
                    If XL.IsEmpty(selection) Then selection.SetValue(ci.NOM)
                End If

                x = report(9)
                If x.Cells IsNot Nothing Then   ' Write UTOL
                    selection = XL.Sheet.Cells(XL.Rows.StartRow + i, x.Cells(0).Column)
                    If XL.IsEmpty(selection) Then selection.SetValue(ci.UTOL)
                End If

                x = report(10)
                If x.Cells IsNot Nothing Then   ' Write LTOL
                    selection = XL.Sheet.Cells(XL.Rows.StartRow + i, x.Cells(0).Column)
                    If XL.IsEmpty(selection) Then selection.SetValue(ci.LTOL)
                End If
                Dim col As Integer

                x = report(11)
                If x.Cells IsNot Nothing Then   ' Write MEAS
                    col = x.Cells(0).Column
                    If col > -1 Then
                        ' The value keeps its place inside the block: Offs0 plus the template
                        ' column minus StartColumn, e.g. Offs0 13, template column 7, StartColumn
                        ' 5 gives column 15.
                        index = MeasNumber.Offs0 + col - c
                        selection = XL.Sheet.Cells(XL.Rows.StartRow + i, index)
                        ' check if it is a valid part and if it is marked
                        Select Case True
                            ' Skipped or unmarked characteristics get ExcelReport.SkippedChar
                            ' instead of a value, and only real values get the CellFontPro
                            ' formatting.
                            Case ci.Skipped, Not ci.Marked : selection.SetValue(ExcelReport.SkippedChar)
                            Case Else : XL.CellFontPro(selection, ci) : selection.SetValue(ci.MEAS)
                        End Select
                    End If
                End If

                x = report(12)
                If x.Cells IsNot Nothing Then   ' Write DEV
                    col = x.Cells(0).Column
                    If col > -1 Then
                        ' DEV uses the same block offset rule as MEAS.
                        index = MeasNumber.Offs0 + col - c
                        selection = XL.Sheet.Cells(XL.Rows.StartRow + i, index)
                        ' check if it is a valid part and if it is marked
                        Select Case True
                            Case ci.Skipped, Not ci.Marked : selection.SetValue(ExcelReport.SkippedChar)
                            Case Else : selection.SetValue(ci.DEV)
                        End Select
                    End If
                End If

                x = report(13)
                If x.Cells IsNot Nothing Then   ' Write OOT
                    col = x.Cells(0).Column
                    If col > -1 Then
                        ' OOT uses the same block offset rule as MEAS and also writes the skipped
                        ' marker for skipped or unmarked characteristics.
                        index = MeasNumber.Offs0 + col - c
                        selection = XL.Sheet.Cells(XL.Rows.StartRow + i, index)
                        ' check if it is a valid part and if it is marked
                        Select Case True
                            Case ci.Skipped, Not ci.Marked : selection.SetValue(ExcelReport.SkippedChar)
                            Case Else : selection.SetValue(ci.OOT)
                        End Select
                    End If
                End If

                x = report(14)
                If x.Cells IsNot Nothing Then   ' Write BONUS
                    ' BONUS and COMMENT stay in their template columns, outside the measurement
                    ' block, and are overwritten on every export.
                    selection = XL.Sheet.Cells(XL.Rows.StartRow + i, x.Cells(0).Column)
                    selection.SetValue(ci.BONUS)
                End If

                x = report(15)
                If x.Cells IsNot Nothing Then           ' Write COMMENT
                    selection = XL.Sheet.Cells(XL.Rows.StartRow + i, x.Cells(0).Column)
                    selection.SetValue(ci.Comm)
                End If

                If ShowProgress Then UpdateProgressBar(StatStrip, outputChars.Count)
            Next
            '-------------------------------------------------------------------*
            Return True
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(ReportByRow), MessageBoxIcon.Hand)
        End Try
        Return False
    End Function
    '-------------------------------------------------------------------------*

    '-------------------------------------------------------------------------*
    Private Function ReportByColumn(ByVal n As Integer, ByVal report As BindingList(Of XlGlobal.ReportRange)) As Boolean
        Try
            Const wahr As Boolean = True
            Dim selection As CellSelection
            Dim allCharProp As BindingList(Of XlGlobal.ReportRange) = _
                ImportantOutputProperties(report)
            Dim x As XlGlobal.ReportRange = report(7)
            ' Without a positive column for report(7) there is no place for the characteristics
            ' and nothing is written.
            If x.Cells(0).Column <= 0 Then Return False
            Dim availableProperties As Integer = (
                From p In allCharProp Where p.Cells IsNot Nothing AndAlso p.Cells.Count > 0
            ).Count()                                                   ' Get number of properties
            x = report(7)
            XL.Columns.StartColumn = x.Cells(0).Column
            ' The span covers one column per characteristic, e.g. StartColumn 3 with 10
            ' characteristics gives columns 3 to 12.
            XL.Columns.EndColumn = XL.Columns.StartColumn + outputChars.Count - 1
            ' The smallest positive row of all property cells is the top of the first block; with
            ' no such row, Min throws and the method returns False.
            XL.Rows.StartRow = (
                    From p In allCharProp
                    Where p.Cells IsNot Nothing
                    From item In p.Cells
                    Where item.Row > 0
                    Select item.Row
                ).Min
            '--------------------------------------------------------------------------------------------------*
            Dim r As Integer
            x = report(1)
            If x.Cells IsNot Nothing Then   ' Stop if other characteristic is found
                ' The IDs run across the row of report(1); an empty first cell means they are
                ' written, otherwise the existing IDs are checked.
                r = x.Cells(0).Row
                selection = XL.Sheet.Cells(r, XL.Columns.StartColumn)
                Select Case XL.IsEmpty(selection)
                    Case wahr
                        For i As Integer = 0 To outputChars.Count - 1
                            selection = XL.Sheet.Cells(r, XL.Columns.StartColumn + i)
                            selection.SetValue(outputChars(i).DisplayID)
                        Next
                    Case Else
                        ' the sequence of characteristic within the file should be the same
                        Dim listOfCharId As List(Of String) = outputChars.Select(Function(ch) ch.DisplayID).ToList()
                        ' A mismatch stops this measurement before any value is written.
                        If Not SequenceEqual(listOfCharId, Nothing, XL.Columns, r) Then
                            Return False
                        End If
                End Select
            End If
            '--------------------------------------------------------------------------------------------------*
            ' Write to the currently measured column
            Dim index As Integer
            ' n = 0 scans down StartColumn for the first empty row (index stays 0 if none is
            ' found); otherwise the block starts at (n - 1) * height + StartRow, e.g. n = 2,
            ' height 3, StartRow 4 gives row 7.
            Select Case n                            ' Find last column
                Case 0
                    For i As Integer = XL.Rows.StartRow To XL.Sheet.Rows.Count - 1
                        selection = XL.Sheet.Cells(i, XL.Columns.StartColumn)
                        If XL.IsEmpty(selection) Then index = i : Exit For
                    Next
                Case Else : index = n * availableProperties + XL.Rows.StartRow - availableProperties
            End Select
            ' ColType True marks the column layout; Offs0 holds the first row of the block.
            MeasNumber = New ClsMeasNum With {
                                 .SRow = XL.Rows.StartRow, .SCol = XL.Columns.StartColumn,
                                 .Item = XL.Rows.StartRow, .CurNum = n, .NewNum = n,
                                 .Offs0 = index, .Offset = availableProperties, .ColType = True}
            ' The target row span must be free before anything of this measurement is written.
            If Not CanWriteRange(Nothing, XL.Columns, index) Then Return False
            '-------------------------------------------------------------------*
            index = MeasNumber.Offs0
            Dim r0 As Integer = index
            XL.HeaderReport(True, index)             ' Set header and Characteristic Nominals, PartName...
            '-------------------------------------------------------------------*
            If New XlGlobal.CombineDateAndTime(report, False).Combine Then
                Dim range As XlGlobal.ReportCell = report(5).Cells(0)             ' Combine date and time
                ' The combined date and time text goes to the block's first row, in the column of
                ' report(5).
                selection = XL.Sheet.Cells(r0, range.Column)
                selection.SetValueAsText($"{outputChars(0).StrDate} {outputChars(0).StrTime}")
            Else
                x = report(5)                      ' Write Date
                If x.Cells IsNot Nothing Then
                    selection = XL.Sheet.Cells(r0, x.Cells(0).Column)
                    ' Date and time go to the block's first row, in the template columns of
                    ' report(5) and report(6).
                    XL.WriteDateTime(selection, outputChars(0).StrDate, Nothing)
                End If
                x = report(6)                      ' Write Time
                If x.Cells IsNot Nothing Then
                    selection = XL.Sheet.Cells(r0, x.Cells(0).Column)
                    XL.WriteDateTime(selection, outputChars(0).StrTime, Nothing)
                End If
            End If
            ' Part data comes from AllDimensions(ListIndex) and goes to each range's own template
            ' column, independent of the measurement block.
            x = report(18)                      ' Write PartName
            If x.Cells IsNot Nothing Then
                selection = XL.NewCellSelection(x.Cells(0), -1, x.Cells(0).Column, False)
                selection?.SetValue(AllDimensions(ListIndex).DPartDescript)
            End If
            x = report(19)                      ' Write PartAmendment
            If x.Cells IsNot Nothing Then
                selection = XL.NewCellSelection(x.Cells(0), -1, x.Cells(0).Column, False)
                selection?.SetValue(AllDimensions(ListIndex).DPartAmendment)
            End If
            x = report(20)                      ' Write PartNumber
            If x.Cells IsNot Nothing Then
                selection = XL.NewCellSelection(x.Cells(0), -1, x.Cells(0).Column, False)
                selection?.SetValue(AllDimensions(ListIndex).DPartNumber)
            End If
            '--------------------------------------------------------------------------------------------------*
            For i As Integer = 0 To outputChars.Count - 1
                Dim ci As Characteristic = outputChars(i)   ' pointer to Chars
                ' Characteristic i is written to column StartColumn + i, matching the ID column
                ' written or checked above.
                Dim col As Integer = XL.Columns.StartColumn + i
                x = report(0)                       ' Write CharID
                If x.Cells IsNot Nothing Then
                    selection = XL.NewCellSelection(x.Cells(0), -1, col, False)
                    ' The running position i + 1 is written as a number, not the DisplayID.
                    selection?.SetValue(CDbl(i + 1))
                End If

                x = report(2)
                If x.Cells IsNot Nothing Then       ' Write DEF
                    selection = XL.NewCellSelection(x.Cells(0), -1, col, False)
                    selection?.SetValue(ci.AxLetter)
                End If

                x = report(3)
                If x.Cells IsNot Nothing Then       ' Write Symbols
                    selection = XL.NewCellSelection(x.Cells(0), -1, col, False)
                    ' Symbols are written only when the cell exists and PcdFontInstalled is set,
                    ' with the font set first.
                    If selection IsNot Nothing AndAlso PcdFontInstalled Then
                        selection.SetFontFamily(New ThemableFontFamily("Pcdmis"))
                        selection.SetValue(ci.Symbol)
                    End If
                End If

                x = report(4)
                If x.Cells IsNot Nothing Then       ' Write Units
                    selection = XL.NewCellSelection(x.Cells(0), -1, col, False)
                    ' Unlike the row layout, Units, NOM, UTOL and LTOL are written without
                    ' checking whether the cell already holds a value.
                    selection?.SetValue(ci.Unit)
                End If

                x = report(8)
                If x.Cells IsNot Nothing Then       ' Write NOM
                    selection = XL.NewCellSelection(x.Cells(0), -1, col, False)
                    selection?.SetValue(ci.NOM)
                End If

                x = report(9)
                If x.Cells IsNot Nothing Then       ' Write UTOL
                    selection = XL.NewCellSelection(x.Cells(0), -1, col, False)
                    selection?.SetValue(ci.UTOL)
                End If

                x = report(10)
                If x.Cells IsNot Nothing Then       ' Write LTOL
                    selection = XL.NewCellSelection(x.Cells(0), -1, col, False)
                    selection?.SetValue(ci.LTOL)
                End If

                x = report(11)
                If x.Cells IsNot Nothing Then       ' Write MEAS
                    r = x.Cells(0).Row
                    If r > -1 Then
                        ' The value keeps its place inside the block: Offs0 plus the template row
                        ' minus StartRow, e.g. Offs0 12, template row 6, StartRow 4 gives row 14.
                        index = MeasNumber.Offs0 + r - XL.Rows.StartRow
                        selection = XL.Sheet.Cells(index, col)
                        ' check if it is a valid part and if it is marked
                        Select Case True
                            ' Skipped or unmarked characteristics get ExcelReport.SkippedChar
                            ' instead of a value, and only real values get the CellFontPro
                            ' formatting.
                            Case ci.Skipped, Not ci.Marked : selection.SetValue(ExcelReport.SkippedChar)
                            Case Else : XL.CellFontPro(selection, ci) : selection.SetValue(ci.MEAS)
                        End Select
                    End If
                End If

                x = report(12)
                If x.Cells IsNot Nothing Then       ' Write DEV
                    r = x.Cells(0).Row
                    ' DEV is written only for a positive template row, using the same offset rule
                    ' as MEAS.
                    If r > 0 Then
                        index = MeasNumber.Offs0 + r - XL.Rows.StartRow
                        selection = XL.Sheet.Cells(index, col)
                        ' check if it is a valid part and if it is marked
                        Select Case True
                            Case ci.Skipped, Not ci.Marked : selection.SetValue(ExcelReport.SkippedChar)
                            Case Else : selection.SetValue(ci.DEV)
                        End Select
                    End If
                End If

                x = report(13)
                If x.Cells IsNot Nothing Then       ' Write OOT
                    r = x.Cells(0).Row
                    ' OOT is written only for a positive template row, using the same offset rule
                    ' as MEAS.
                    If r > 0 Then
                        index = MeasNumber.Offs0 + r - XL.Rows.StartRow
                        selection = XL.Sheet.Cells(index, col)
                        ' check if it is a valid part and if it is marked
                        Select Case True
                            Case ci.Skipped, Not ci.Marked : selection.SetValue(ExcelReport.SkippedChar)
                            Case Else : selection.SetValue(ci.OOT)
                        End Select
                    End If
                End If

                x = report(14)
                If x.Cells IsNot Nothing Then       ' Write BONUS
                    ' BONUS and COMMENT are placed at their template cell in the characteristic's
                    ' column, outside the measurement block.
                    selection = XL.NewCellSelection(x.Cells(0), -1, col, wahr)
                    selection?.SetValue(ci.BONUS)
                End If

                x = report(15)
                If x.Cells IsNot Nothing Then       ' Write COMMENT
                    selection = XL.NewCellSelection(x.Cells(0), -1, col, wahr)
                    selection?.SetValue(ci.Comm)
                End If

                If ShowProgress Then UpdateProgressBar(StatStrip, outputChars.Count)
            Next
            ' Reached only when every characteristic has been written; the caller then saves the
            ' book.
            Return True
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(ReportByColumn), MessageBoxIcon.Hand)
        End Try
        Return False
    End Function
    '-------------------------------------------------------------------------*

End Class
End Namespace
