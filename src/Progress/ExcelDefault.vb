Imports System.ComponentModel
Imports PcDmis
Imports System.Windows.Forms
Imports Telerik.Windows.Documents.Spreadsheet.Model
Imports Telerik.Windows.Documents.Spreadsheet.PropertySystem
Imports Telerik.Windows.Documents.Model
Imports VelviLin.XlGlobal

Namespace Progress
''' <summary>
''' Fills a report workbook from the characteristics in outputChars. The constructor opens or copies
''' the workbook, ensures an ID sheet and a report sheet, writes every characteristic by row or by
''' column, then saves. All shared state lives in XL (Book, Sheet, UsedSheet, ReportNum, PageNum,
''' Pages), and every write lands on whatever XL.Sheet is at that moment. The order in which sheets
''' are selected therefore decides where cells go.
''' </summary>
Public Class ExcelDefault
    ''' <summary>
    ''' CreateReportSheet, WriteIDSheet and WriteReportPages all reassign XL.Sheet and the counters.
    ''' Any code added between their calls must reselect the sheet it means to write.
    ''' </summary>
    Public XL As ExcelPro

    ''' <summary>
    ''' Read once in the constructor, so changing the setting during a run does not affect this
    ''' instance.
    ''' </summary>
    Private ReadOnly showProgress As Boolean
    Private ReadOnly statStrip As StatusStrip
    ''' <summary>
    ''' Taken from UsedCharList in the constructor. Its count drives both writer loops, and its
    ''' first item supplies the combined date and time text.
    ''' </summary>
    Private ReadOnly outputChars As List(Of Characteristic)
    ''' <summary>
    ''' Carries Success, Error, Copy and UsedSheet back to the caller once construction finishes.
    ''' </summary>
    Public Property XlsData As XlExport

#Region "Create XL Report"
    ''' <summary>
    ''' Leaves XL, XlsData and the read-only fields unset and does no report work.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' All the work happens here: creating an instance opens, fills and saves the workbook, so
    ''' callers read the outcome from XlsData afterwards.
    ''' </summary>
    Public Sub New(ByVal export As XlExport, ByVal s_St As StatusStrip)
        ' Report and page numbers start at 1, so a first report sheet made from scratch gets the
        ' suffix _1.1.
        XL = New ExcelPro With {
            .PageNum = 1,
            .ReportNum = 1,
            .MasterSheet = export.MasterSheet,
            .UsedSheet = export.UsedSheet,
            .Pages = New List(Of String)
        }
        statStrip = s_St
        showProgress = AppSettings.Advanced.ShowProgress
        ' Must be assigned before CreateExcelData runs, because both report writers loop over it.
        outputChars = UsedCharList
        XlsData = CreateExcelData(export)
    End Sub

    ''' <summary>
    ''' Mutates and returns the same export object. Early returns leave Success as it was on entry,
    ''' and only a completed write reaches the save step.
    ''' </summary>
    Private Function CreateExcelData(ByVal export As XlExport) As XlExport
        Try
            ' When IsSecond is True, SaveSecondXlFile produces the book, and the ID sheet and
            ' last-report-sheet lookup are skipped. XL.Book must be set after that call, or the
            ' check below returns.
            Select Case export.IsSecond
                Case True
                    If Not XL.SaveSecondXlFile(export, XL.MasterSheet, False) Then Return export
                    If showProgress Then UpdateProgressBar(statStrip, 50)


                Case Else
                    ' Opens the workbook named by export.Copy. A Nothing result falls through to
                    ' the Book check after the Select, which returns export unchanged.
                    XL.Book = XL.OpenExcelBook(export.Copy, XL.MasterSheet, False)

                    If XL.Book Is Nothing Then Exit Select
                    ' The master sheet is the template every report sheet is copied from, so it is
                    ' added at position 1 when missing.
                    If Not XL.ExcelSheetExists(XL.Book, XL.MasterSheet) Then
                        If Not XL.AddExcelSheet(XL.Book, XL.MasterSheet, True, 1) Then Return export
                    End If

                    If showProgress Then UpdateProgressBar(statStrip, 50)
                    ' WriteIDSheet may replace XL.Book with a copied workbook under a new name, so
                    ' every later step works on that book.
                    If Not WriteIDSheet(XL.Book, export) Then Return export
                    ' LastReportSheet returns XL.UsedSheet, moved to page 1 of the highest
                    ' existing report when one is found. A Nothing result means no sheet name is
                    ' known, so a new report sheet is copied from the master.
                    If LastReportSheet(XL.Book) Is Nothing Then CreateReportSheet(XL.Book, XL.ReportNum, XL.PageNum)
            End Select

            If XL.Book Is Nothing Then Return export
            ' The writers index this list by position from 0 up to 22, so it must hold at least 23
            ' ranges. Otherwise the exception handler below catches the out-of-range access.
            Dim tempRange As BindingList(Of ReportRange) = export.XlReportRange(ExcelReport)
            ' Any non-Nothing error string stops the method before a single cell is written.
            export.Error = export.EvaluateErrorString(tempRange)
            If Not export.Error Is Nothing Then Return export
            ' True lays out one characteristic per column; anything else lays out one
            ' characteristic per row.
            Select Case AppSettings.EXCEL.ExcelColumnFormat
                Case True
                    export.Success = ReportByColumn(tempRange)
                Case Else
                    export.Success = ReportByRow(tempRange)
            End Select

            ' Copied back even when writing failed, so the caller sees the last sheet that was
            ' made current.
            export.UsedSheet = XL.UsedSheet
            If export.Success Then
                ' Copy takes the book's current name, so the save goes to the workbook actually
                ' filled, even if WriteIDSheet switched to a renamed copy.
                export.Copy = XL.Book.Name
                export.Success = XL.SaveExcelBook(export.Copy, False, Nothing)
            End If

        Catch ex As Exception
            ' The progress bar is stopped before the error message is shown, so the status strip
            ' is not left running.
            StopProgressBar(statStrip)
            ex.WriteErrorMessage(True, NameOf(CreateExcelData), MessageBoxIcon.Error)
        End Try

        Return export
    End Function

    ''' <summary>
    ''' Ensures an "ID" sheet whose row 0 holds the headers ID, NOM, UTOL and LTOL, with one
    ''' characteristic per row below. When the sheet exists and differs from the current
    ''' characteristics, the book is copied under a new name and the method reruns on the copy; that
    ''' check is skipped when both CloseInLoop and PcdOnline are on. Returns True when the sheet is
    ''' ready and False when copying or any other step fails.
    ''' </summary>
    Private Function WriteIDSheet(ByVal wb As Workbook, ByVal export As XlExport) As Boolean
        Try
            Dim SheetName As String = "ID"
            Dim columns As New List(Of String) From {
                "ID",
                "NOM",
                "UTOL",
                "LTOL"
            }

            If XL.ExcelSheetExists(wb, SheetName) Then
                ' XL.Sheet is set here so that IsChanged, called further down, reads this sheet.
                XL.Sheet = XL.Book.Worksheets(SheetName)
                ' Check if the column names match
                Dim existing As New List(Of String)
                For col As Integer = 0 To columns.Count - 1
                    Dim xcell = XL.Sheet.Cells(0, col)
                    ' The header check compares raw cell text with the expected names, in order
                    ' and case-sensitively.
                    existing.Add(xcell.GetValue.Value.RawValue)
                Next

                ' Only the header row is rewritten. The data rows stay as they are so IsChanged
                ' can compare them with the current characteristics.
                If Not existing.SequenceEqual(columns) Then
                    For i As Integer = 0 To columns.Count - 1
                        XL.Sheet.Cells(0, i).SetValue(columns(i))
                    Next
                    XL.Sheet.Rows(0).SetIsBold(True)
                End If


                ' Create new workbook or rename existing sheet
                If AppSettings.CloseInLoop = True And AppSettings.PCDMIS.PcdOnline = True Then
                    'do nothing;
                ElseIf IsChanged() Then
                    ' Example: if one UTOL in the measurement data differs from the sheet,
                    ' IsChanged returns True and the book is copied to a new name. The recursive
                    ' call then repeats every check on that copy, so recursion ends only when the
                    ' copy's ID sheet passes IsChanged. The copy has no report sheet, so the sheet
                    ' name handed on from an earlier export is dropped and one is created.
                    Dim newName As String = NewExcelBookName(export.File, False)
                    If XL.CopyExcelBook(XL.Book, newName, XL.MasterSheet) Then
                        XL.UsedSheet = Nothing
                        Return WriteIDSheet(XL.Book, export)
                    Else
                        Return False
                    End If
                End If

            Else
                ' A book with a UniqueIDs sheet but no ID sheet is never written into. It is
                ' copied under a new name and the method runs again on the copy.
                If XL.ExcelSheetExists(wb, "UniqueIDs") Then
                    Dim newName As String = NewExcelBookName(export.File, False)
                    If XL.CopyExcelBook(XL.Book, newName, XL.MasterSheet) Then
                        Return WriteIDSheet(XL.Book, export)
                    Else
                        Return False
                    End If
                Else
                    ' Inserting ID at index 0 and moving the master to 1 keeps ID first and the
                    ' master second. The header loop below writes to XL.Sheet, so it depends on
                    ' AddExcelSheet making the new sheet current.
                    XL.AddExcelSheet(XL.Book, SheetName, True, 0)
                    XL.MoveExcelSheet(XL.Book.Worksheets(XL.MasterSheet), 1)
                    ' Add column headers to the new sheet
                    For col As Integer = 0 To columns.Count - 1
                        XL.Sheet.Cells(0, col).SetValue(columns(col))
                    Next
                    XL.Sheet.Rows(0).SetIsBold(True)
                    ' Write the report data to the new sheet
                    Dim chars As BindingList(Of Characteristic) = AllDimensions(ListIndex).Characteristics
                    ' Data starts at row 1 under the header, so sheet row r holds characteristic
                    ' r-1. IsChanged relies on this offset.
                    For row As Integer = 0 To chars.Count - 1
                        XL.Sheet.Cells(row + 1, 0).SetValue(chars(row).FullID)
                        ' Values are rounded to 8 decimals. IsChanged compares against the same
                        ' rounding turned to text, so both places must change together. Example: a
                        ' NOM of 12.000000004 is stored as 12 and later compared as "12".
                        XL.Sheet.Cells(row + 1, 1).SetValue(Math.Round(chars(row).NOM, 8))
                        XL.Sheet.Cells(row + 1, 2).SetValue(Math.Round(chars(row).UTOL, 8))
                        XL.Sheet.Cells(row + 1, 3).SetValue(Math.Round(chars(row).LTOL, 8))
                    Next
                    'fix formating after populating sheet.
                    XL.Sheet.Columns(0).SetFormat(New CellValueFormat("@"))
                    ' Column A is set to text format after filling, and widths are fitted to the
                    ' used range once all values are in place.
                    XL.Sheet.Columns(XL.Sheet.UsedCellRange).AutoFitWidth()
                End If
            End If
            Return True
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(WriteIDSheet), MessageBoxIcon.Error)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns True when the ID sheet in XL.Sheet no longer matches the current characteristics. It
    ''' also returns True after any exception, which sends WriteIDSheet to make a new workbook.
    ''' XL.Sheet must already be the ID sheet when this is called.
    ''' </summary>
    Private Function IsChanged() As Boolean
        Try
            ' The used range's last row index equals the number of data rows because row 0 is the
            ' header. For example, 5 characteristics fill rows 1 to 5, giving RowIndex 5. Any
            ' other row count counts as changed without comparing cells.
            Dim chars As BindingList(Of Characteristic) = AllDimensions(ListIndex).Characteristics

            ' Retrieve the cell range
            Dim sheetRange = XL.Sheet.GetUsedCellRange(New IPropertyDefinition() {CellPropertyDefinitions.ValueProperty}).ToIndex

            ' Check if the number of characteristics matches the number of rows
            If chars.Count <> sheetRange.RowIndex Then Return True

            ' Checks column by column (ID, NOM, UTOL, LTOL), top to bottom. The first mismatch
            ' returns True.
            For col As Integer = 0 To 3
                For row As Integer = 0 To chars.Count - 1
                    ' The comparison is textual: numbers are matched as the raw cell text against
                    ' the rounded value's ToString output, not as numbers.
                    Dim value As String = XL.Sheet.Cells(row + 1, col).GetValue.Value.RawValue
                    Select Case col
                        Case 0
                            ' String.Equals is ordinal, so IDs that differ only in letter case
                            ' count as changed.
                            If Not value.Equals(chars(row).FullID) Then Return True
                        Case 1
                            If Not value.Equals(Math.Round(chars(row).NOM, 8).ToString) Then Return True
                        Case 2
                            If Not value.Equals(Math.Round(chars(row).UTOL, 8).ToString) Then Return True
                        Case Else
                            If Not value.Equals(Math.Round(chars(row).LTOL, 8).ToString) Then Return True
                    End Select
                Next
            Next

            Return False
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(IsChanged), MessageBoxIcon.Error)
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Makes "&lt;report name&gt;_&lt;repNum&gt;.&lt;num&gt;" the current sheet, copying it from
    ''' the master when it does not exist. For example, repNum 2 and num 3 select the sheet ending
    ''' in _2.3. Returns False only when an exception is caught.
    ''' </summary>
    Private Function CreateReportSheet(ByVal wb As Workbook, ByVal repNum As Integer, ByVal num As Integer) As Boolean
        Try
            Dim rep As String = LangString("Excel_ReportName", False)
            XL.UsedSheet = $"{rep}_{repNum}.{num}"
            ' The counters are updated even when the sheet already exists. Callers that pass
            ' ReportNum + 1 or PageNum + 1 advance the counters through this call.
            XL.ReportNum = repNum
            XL.PageNum = num
            If Not XL.ExcelSheetExists(wb, XL.UsedSheet) Then
                Dim newSheet As Worksheet = wb.Worksheets.Add()
                ' The new sheet takes the master's layout, so the master must exist.
                ' CreateExcelData ensures that on its non-second path.
                newSheet.CopyFrom(wb.Worksheets(XL.MasterSheet))
                newSheet.Name = XL.UsedSheet
            End If

            XL.Sheet = wb.Worksheets(XL.UsedSheet)
            ' Pages only grows and holds no duplicates. WriteReportPages later stamps every sheet
            ' listed here.
            If Not XL.Pages.Contains(XL.UsedSheet) Then XL.Pages.Add(XL.UsedSheet)
            Return True
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(CreateReportSheet), MessageBoxIcon.Error)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Finds the highest report number among sheets named "&lt;report name&gt;_&lt;n&gt;.&lt;m&gt;"
    ''' and points XL.ReportNum and XL.UsedSheet at page 1 of that report. It returns XL.UsedSheet,
    ''' which is unchanged when no report sheet exists, and returns Nothing when an exception is
    ''' swallowed.
    ''' </summary>
    Private Function LastReportSheet(ByVal wb As Workbook) As String
        Try
            Dim rep As String = LangString("Excel_ReportName", False)
            Dim reportNames As New List(Of List(Of String))
            Dim reportTokens As New List(Of String)
            Dim sheet As Integer = 0

            For Each sht As Worksheet In wb.Worksheets
                ' Splits on underscores and dots, so "name_3.2" gives three tokens; the report name
                ' is taken off whole first, as it may hold underscores itself ("Excel_Report_3.2").
                ' A name with extra underscores or dots gives more tokens and is skipped by the
                ' Count check.
                reportTokens = If(sht.Name.StartsWith($"{rep}_"), (New String() {rep}).Concat(sht.Name.Substring(rep.Length + 1).Split("."c)).ToList, sht.Name.Split("_"c, "."c).ToList)
                ' Like treats the localized report name as the pattern, so any wildcard characters
                ' in it match by pattern rules.
                If reportTokens(0) Like rep AndAlso reportTokens.Count = 3 Then
                    reportNames.Add(reportTokens)
                    ' A non-numeric middle token makes CInt throw. The empty Catch then turns the
                    ' result into Nothing, and CreateExcelData creates a new report sheet.
                    If CInt(reportTokens(1)) > sheet Then sheet = CInt(reportTokens(1))
                End If
            Next
            If sheet > 0 Then
                XL.ReportNum = sheet
                ' Always selects page 1 of the highest report, even if later pages exist. Example:
                ' sheets _1.1, _2.1 and _2.2 give ReportNum 2 and the _2.1 sheet.
                XL.UsedSheet = $"{rep}_{sheet}.1"
            End If

            Return XL.UsedSheet
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks the given row indices in order within one column and returns the first row whose cell
    ''' has no value. If all are filled it returns the last listed index plus 1; an empty array
    ''' returns 0. Example: rows {10,11,12} with 10 and 11 filled gives 12, and with all three
    ''' filled gives 13.
    ''' </summary>
    Private Function NextFreeRowIndex(ByVal column As Integer, ByVal rows As Integer()) As Integer
        Try
            If rows.Count > 0 Then
                Dim index As Integer = rows.First
                For Each i As Integer In rows
                    index = i
                    ' Only the value type is tested, so a cell that has formatting but no value
                    ' still counts as free.
                    If XL.Sheet.Cells(i, column).GetValue.Value.ResultValueType = CellValueType.Empty Then
                        Return index
                    End If
                Next
                ' One past the last listed index tells callers that no slot is free; they compare
                ' it with the largest listed index.
                Return index + 1
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(NextFreeRowIndex), MessageBoxIcon.Error)
        End Try

        ' Nothing converts to 0 for an Integer result, so an empty list and an exception both
        ' yield 0.
        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors NextFreeRowIndex, walking listed columns within one row. It returns the first empty
    ''' column, or the last listed column plus 1 when all are filled.
    ''' </summary>
    Private Function NextFreeColumnIndex(ByVal row As Integer, ByVal columns As Integer()) As Integer
        Try
            If columns.Count > 0 Then
                Dim index As Integer = columns.First
                For Each i As Integer In columns
                    index = i
                    If XL.Sheet.Cells(row, i).GetValue.Value.ResultValueType = CellValueType.Empty Then
                        Return index
                    End If
                Next
                Return index + 1
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(NextFreeColumnIndex), MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the current XL.PageNum into the given cell on every sheet in Pages, leaving cells
    ''' that already hold a value untouched. It is called after the last characteristic, so the
    ''' value is the page counter reached by then. It leaves XL.Sheet on the last listed page.
    ''' </summary>
    Private Sub WriteReportPages(ByVal row As Integer, ByVal column As Integer)
        Try
            ' Negative coordinates mean no target cell, so nothing is written.
            If row < 0 OrElse column < 0 Then Exit Sub
            Dim tCell As CellSelection

            If XL.Pages.Count > 0 Then
                For p As Integer = 0 To XL.Pages.Count - 1
                    XL.Sheet = XL.Book.Worksheets(XL.Pages(p))
                    tCell = XL.Sheet.Cells(row, column)
                    If XL.IsEmpty(tCell) Then tCell.SetValue(XL.PageNum)
                Next
            Else
                ' With no pages recorded, only the current sheet is stamped, with the value 1.
                tCell = XL.Sheet.Cells(row, column)
                If XL.IsEmpty(tCell) Then tCell.SetValue(1)
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(WriteReportPages), MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

#Region "Write By Direction"
    ''' <summary>
    ''' Row layout. The rows of report(7).Cells are the characteristic slots on one page, and the
    ''' columns of the important ranges are the slots for successive runs. Characteristics fill rows
    ''' downward, and running out of rows opens a new page. Each run takes the first free run
    ''' column, and running out of columns opens a new report sheet. Returns True when at least one
    ''' characteristic was written.
    ''' </summary>
    Private Function ReportByRow(ByVal report As BindingList(Of ReportRange)) As Boolean
        Try
            Dim index As Integer = 0, rowIndex As Integer = 0, columnIndex As Integer = 0

            XL.Sheet = XL.Book.Worksheets(XL.UsedSheet)
            Dim impReport As BindingList(Of ReportRange) = ImportantOutputProperties(report)

            If Not XL.Pages.Contains(XL.UsedSheet) Then
                XL.Pages.Add(XL.UsedSheet)
            End If
            ' Sorted ascending, so First is the leftmost run column and Max the rightmost. Only
            ' cells with a column of 0 or more are included.
            Dim nextRow() As Integer = (From x As ReportRange In impReport
                                        Where x.Cells IsNot Nothing
                                        From i As ReportCell In x.Cells
                                        Where i.Column > -1
                                        Order By i.Column
                                        Select i.Column).ToArray
            Dim xCell As CellSelection
            Dim nameCol As Integer, valueCol As Integer, oolCol As Integer

            ' index counts slots used on the current page and resets on every new page or report
            ' sheet.
            For s As Integer = 0 To outputChars.Count - 1
                Dim c As Characteristic = outputChars(s)

                ' Example: with 20 row cells in report(7), the 21st characteristic (index 20)
                ' opens page PageNum + 1 at the first row. It keeps the run column and the Meas,
                ' Dev and OOL columns chosen earlier.
                Select Case index > report(7).Cells.Count - 1
                    Case True
                        index = 0
                        rowIndex = report(7).Cells(0).Row
                        CreateReportSheet(XL.Book, XL.ReportNum, XL.PageNum + 1)
                    Case Else
                        rowIndex = report(7).Cells(index).Row
                        If rowIndex = report(7).Cells(0).Row Then
                            ' Example: with nextRow {5,6,7} and the first-row cells at 5 and 6
                            ' filled, the result is 7. With all three filled it returns 8, above
                            ' Max, so a new report sheet is opened and the run restarts at column
                            ' 5.
                            columnIndex = NextFreeColumnIndex(rowIndex, nextRow)
                            If columnIndex > nextRow.Max OrElse columnIndex > XL.Sheet.Columns.Count - 1 Then
                                ' The new report sheet keeps the current page number and takes the
                                ' next report number.
                                CreateReportSheet(XL.Book, XL.ReportNum + 1, XL.PageNum)
                                columnIndex = nextRow.First
                            End If

                            If report(11).Cells IsNot Nothing Then
                                Dim nColumn() As Integer = (From x As ReportCell In report(11).Cells Select x.Column).ToArray
                                ' The Meas, Dev and OOL target columns are chosen by testing only
                                ' the page's first row. Every later row on that page reuses them.
                                nameCol = NextFreeColumnIndex(rowIndex, nColumn)
                            End If
                            If report(12).Cells IsNot Nothing Then
                                Dim vColumn() As Integer = (From x As ReportCell In report(12).Cells Select x.Column).ToArray
                                valueCol = NextFreeColumnIndex(rowIndex, vColumn)
                            End If
                            If report(13).Cells IsNot Nothing Then
                                Dim oColumn() As Integer = (From x As ReportCell In report(13).Cells Select x.Column).ToArray
                                oolCol = NextFreeColumnIndex(rowIndex, oColumn)
                            End If
                        End If
                End Select

                ' The header, date, time and part fields are written only when the current slot is
                ' the first row, which happens once per page.
                If rowIndex = report(7).Cells(0).Row Then
                    XL.HeaderReport(False, columnIndex)
                    ' When combined, date and time go as one text value from the first
                    ' characteristic into the date row at the run column. Otherwise each is
                    ' written separately from the current characteristic.
                    Select Case New CombineDateAndTime(report, False).Combine
                        Case True
                            xCell = XL.Sheet.Cells(report(5).Cells(0).Row, columnIndex)
                            xCell?.SetValueAsText($"{outputChars(0).StrDate} {outputChars(0).StrTime}")
                        Case Else
                            If report(5).Cells IsNot Nothing Then
                                xCell = XL.Sheet.Cells(report(5).Cells(0).Row, columnIndex)
                                If xCell IsNot Nothing Then XL.WriteDateTime(xCell, c.StrDate, Nothing)
                            End If

                            If report(6).Cells IsNot Nothing Then
                                xCell = XL.Sheet.Cells(report(6).Cells(0).Row, columnIndex)
                                If xCell IsNot Nothing Then XL.WriteDateTime(xCell, c.StrTime, Nothing)
                            End If
                    End Select

                    If report(18).Cells IsNot Nothing Then
                        ' Part fields go to their fixed template cell, not the run column, so each
                        ' run overwrites the previous values.
                        xCell = XL.Sheet.Cells(report(18).Cells(0).Row, report(18).Cells(0).Column)
                        xCell?.SetValue(AllDimensions(ListIndex).DPartDescript)
                    End If

                    If report(19).Cells IsNot Nothing Then
                        xCell = XL.Sheet.Cells(report(19).Cells(0).Row, report(19).Cells(0).Column)
                        xCell?.SetValue(AllDimensions(ListIndex).DPartAmendment)
                    End If

                    If report(20).Cells IsNot Nothing Then
                        xCell = XL.Sheet.Cells(report(20).Cells(0).Row, report(20).Cells(0).Column)
                        xCell?.SetValue(AllDimensions(ListIndex).DPartNumber)
                    End If

                    If report(21).Cells IsNot Nothing Then
                        xCell = XL.Sheet.Cells(report(21).Cells(0).Row, report(21).Cells(0).Column)
                        ' Writes the number of the page being filled, unlike WriteReportPages,
                        ' which writes the final counter.
                        xCell?.SetValue(XL.PageNum)
                    End If
                End If

                'Fill cells
                If report(0).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(rowIndex, report(0).Cells(0).Column)
                    ' The running number s + 1 continues across pages: with 20 rows per page, the
                    ' first row of page 2 shows 21.
                    xCell?.SetValue(s + 1)
                End If

                'writes Dimension ID in selected cell
                If report(1).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(rowIndex, report(1).Cells(0).Column)
                    xCell?.SetValue(c.DisplayID)
                End If

                If report(2).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(rowIndex, report(2).Cells(0).Column)
                    xCell?.SetValue(c.AxLetter)
                End If

                If report(3).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(rowIndex, report(3).Cells(0).Column)
                    ' The symbol is written only when PcdFontInstalled is True, after switching
                    ' the cell's font. Otherwise the cell is left untouched.
                    If xCell IsNot Nothing AndAlso PcdFontInstalled Then
                        xCell.SetFontFamily(New ThemableFontFamily("Pcdmis"))
                        xCell.SetValue(c.Symbol)
                    End If
                End If

                If report(4).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(rowIndex, report(4).Cells(0).Column)
                    xCell?.SetValue(c.Unit)
                End If

                ' Nominal and tolerances use the first cell's column of each range, so every run
                ' writes them to the same place.
                If report(8).Cells IsNot Nothing Then xCell = XL.Sheet.Cells(rowIndex, report(8).Cells(0).Column) : xCell?.SetValue(c.NOM)
                If report(9).Cells IsNot Nothing Then xCell = XL.Sheet.Cells(rowIndex, report(9).Cells(0).Column) : xCell?.SetValue(c.UTOL)
                If report(10).Cells IsNot Nothing Then xCell = XL.Sheet.Cells(rowIndex, report(10).Cells(0).Column) : xCell?.SetValue(c.LTOL)

                ' A characteristic that is skipped or not marked gets ExcelReport.SkippedChar
                ' instead of a value. Otherwise CellFontPro formats the cell from the
                ' characteristic before MEAS is written.
                If report(11).Cells IsNot Nothing AndAlso nameCol > -1 Then 'Meas
                    xCell = XL.Sheet.Cells(rowIndex, nameCol)
                    Select Case True
                        Case c.Skipped, Not c.Marked
                            xCell.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            XL.CellFontPro(xCell, c)
                            xCell.SetValue(c.MEAS)
                    End Select
                End If

                If report(12).Cells IsNot Nothing AndAlso valueCol > -1 Then 'Dev
                    xCell = XL.Sheet.Cells(rowIndex, valueCol)
                    Select Case True
                        Case c.Skipped, Not c.Marked
                            xCell?.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            xCell?.SetValue(c.DEV)
                    End Select
                End If

                If report(13).Cells IsNot Nothing AndAlso oolCol > -1 Then 'OOL
                    xCell = XL.Sheet.Cells(rowIndex, oolCol)
                    Select Case True
                        Case c.Skipped, Not c.Marked
                            xCell?.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            xCell?.SetValue(c.OOT)
                    End Select
                End If

                If report(14).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(rowIndex, report(14).Cells(0).Column)
                    xCell?.SetValue(c.BONUS)
                End If

                If report(15).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(rowIndex, report(15).Cells(0).Column)
                    xCell?.SetValue(c.Comm)
                End If

                ' Cells?.Count is Nothing when the range has no cells, and If treats Nothing as
                ' False, so the block is skipped. Cells after the third are never filled.
                If report(16).Cells?.Count > 0 Then
                    xCell = XL.Sheet.Cells(rowIndex, report(16).Cells(0).Column)
                    xCell?.SetValue(c.Feat1)
                    If report(16).Cells.Count > 1 Then
                        xCell = XL.Sheet.Cells(rowIndex, report(16).Cells(1).Column)
                        xCell?.SetValue(c.Feat2)
                        If report(16).Cells.Count > 2 Then
                            xCell = XL.Sheet.Cells(rowIndex, report(16).Cells(2).Column)
                            xCell?.SetValue(c.Feat3)
                        End If
                    End If
                End If

                If report(17).Cells?.Count > 0 Then
                    xCell = XL.Sheet.Cells(rowIndex, report(17).Cells(0).Column)
                    xCell?.SetValue(c.Datum1)
                    If report(17).Cells.Count > 1 Then
                        xCell = XL.Sheet.Cells(rowIndex, report(17).Cells(1).Column)
                        xCell?.SetValue(c.Datum2)
                        If report(17).Cells.Count > 2 Then
                            xCell = XL.Sheet.Cells(rowIndex, report(17).Cells(2).Column)
                            xCell?.SetValue(c.Datum3)
                        End If
                    End If
                End If

                ' Runs only for the last characteristic, so pages are stamped once, after the
                ' final page number is known.
                If report(22).Cells IsNot Nothing AndAlso s = outputChars.Count - 1 Then
                    xCell = XL.Sheet.Cells(report(22).Cells(0).Row, report(22).Cells(0).Column)
                    If xCell IsNot Nothing Then WriteReportPages(report(22).Cells(0).Row, report(22).Cells(0).Column)
                End If

                index += 1
                ' Passes the total count on every iteration, not the current position.
                If showProgress Then UpdateProgressBar(statStrip, outputChars.Count)
            Next

            ' An empty outputChars leaves index at 0 and returns False, so CreateExcelData skips
            ' saving.
            Return index > 0

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(ReportByRow), MessageBoxIcon.Error)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Column layout, the transpose of ReportByRow. The columns of report(7).Cells are the
    ''' characteristic slots on one page, and the rows of the important ranges are the slots for
    ''' successive runs. Running out of columns opens a new page, and a run row past the last Meas
    ''' row or the sheet's row count opens a new report sheet.
    ''' </summary>
    Private Function ReportByColumn(ByVal report As BindingList(Of ReportRange)) As Boolean
        Try
            Dim index As Integer = 0, rowIndex As Integer = 0, columnIndex As Integer = 0
            ' -1 means no target row. They are set only for the first characteristic and then kept
            ' for the whole run.
            Dim nameRow As Integer = -1, valueRow As Integer = -1, oolRow As Integer = -1
            XL.Sheet = XL.Book.Worksheets(XL.UsedSheet)
            Dim impReport As BindingList(Of ReportRange) = ImportantOutputProperties(report)
            Dim xCell As CellSelection

            ' Sorted ascending, so First is the topmost run row. Only cells with a row of 0 or
            ' more are included.
            Dim nextColumn() As Integer = (From x As ReportRange In impReport
                                           Where x.Cells IsNot Nothing
                                           From i As ReportCell In x.Cells
                                           Where i.Row > -1
                                           Order By i.Row
                                           Select i.Row).ToArray

            If Not XL.Pages.Contains(XL.UsedSheet) Then
                XL.Pages.Add(XL.UsedSheet)
            End If

            For s As Integer = 0 To outputChars.Count - 1
                Dim c As Characteristic = outputChars(s)
                Select Case s
                    Case 0
                        'check if Name - or value row changed.
                        'get new first free column
                        index = 0
                        columnIndex = report(7).Cells.First.Column
                        ' The free run row is tested in the first slot column only. Example: with
                        ' run rows {12,13,14} and row 12 filled in that column, the run uses row
                        ' 13.
                        rowIndex = NextFreeRowIndex(columnIndex, nextColumn)

                        'get next free space and check if need to create new sheet/add report headers
                        If rowIndex > report(11).Cells.Last.Row OrElse rowIndex > XL.Sheet.Rows.Count - 1 Then
                            ' This check runs once per run, before the Meas, Dev and OOL rows are
                            ' searched, so they are searched on the new sheet. It requires report(11)
                            ' to have cells, or the exception handler ends the write.
                            CreateReportSheet(XL.Book, XL.ReportNum + 1, XL.PageNum)
                            index = 0
                            rowIndex = nextColumn.First
                        End If

                        If report(11).Cells IsNot Nothing Then
                            Dim nRow() As Integer = (From x As ReportCell In report(11).Cells Select x.Row).ToArray
                            nameRow = NextFreeRowIndex(columnIndex, nRow)
                        End If
                        If report(12).Cells IsNot Nothing Then
                            Dim vRow() As Integer = (From x As ReportCell In report(12).Cells Select x.Row).ToArray
                            valueRow = NextFreeRowIndex(columnIndex, vRow)
                        End If
                        If report(13).Cells IsNot Nothing Then
                            Dim oRow() As Integer = (From x As ReportCell In report(13).Cells Select x.Row).ToArray
                            oolRow = NextFreeRowIndex(columnIndex, oRow)
                        End If
                End Select

                ' Example: with 15 slot columns, the 16th characteristic opens page PageNum + 1
                ' and restarts at the first slot column on the same run row.
                If index > report(7).Cells.Count - 1 Then
                    CreateReportSheet(XL.Book, XL.ReportNum, XL.PageNum + 1)
                    index = 0
                End If

                columnIndex = report(7).Cells(index).Column
                If index = 0 Then

                    ' True selects the column-layout header, placed on the run row.
                    XL.HeaderReport(True, rowIndex)
                    Select Case New CombineDateAndTime(report, False).Combine
                        Case True
                            xCell = XL.Sheet.Cells(rowIndex, report(5).Cells(0).Column)
                            xCell.SetValueAsText($"{outputChars(0).StrDate} {outputChars(0).StrTime}")
                        Case Else
                            If report(5).Cells IsNot Nothing Then
                                xCell = XL.Sheet.Cells(rowIndex, report(5).Cells(0).Column)
                                If xCell IsNot Nothing Then XL.WriteDateTime(xCell, c.StrDate, Nothing)
                            End If
                            If report(6).Cells IsNot Nothing Then
                                xCell = XL.Sheet.Cells(rowIndex, report(6).Cells(0).Column)
                                If xCell IsNot Nothing Then XL.WriteDateTime(xCell, c.StrTime, Nothing)
                            End If
                    End Select

                    ' Fixed template cells are written on every new page, so later runs overwrite
                    ' them.
                    If report(18).Cells IsNot Nothing Then
                        xCell = XL.Sheet.Cells(report(18).Cells(0).Row, report(18).Cells(0).Column)
                        xCell?.SetValue(AllDimensions(ListIndex).DPartDescript)
                    End If

                    If report(19).Cells IsNot Nothing Then
                        xCell = XL.Sheet.Cells(report(19).Cells(0).Row, report(19).Cells(0).Column)
                        xCell?.SetValue(AllDimensions(ListIndex).DPartAmendment)
                    End If

                    If report(20).Cells IsNot Nothing Then
                        xCell = XL.Sheet.Cells(report(20).Cells(0).Row, report(20).Cells(0).Column)
                        xCell?.SetValue(AllDimensions(ListIndex).DPartNumber)
                    End If

                    If report(21).Cells IsNot Nothing Then
                        xCell = XL.Sheet.Cells(report(21).Cells(0).Row, report(21).Cells(0).Column)
                        xCell?.SetValue(XL.PageNum)
                    End If
                End If

                'Fill cells
                If report(0).Cells IsNot Nothing Then
                    ' Each range's row is fixed, and only the column moves from characteristic to
                    ' characteristic.
                    xCell = XL.Sheet.Cells(report(0).Cells(0).Row, columnIndex)
                    xCell?.SetValue(s + 1)
                End If

                'writes Dimension ID in selected cell
                If report(1).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(report(1).Cells(0).Row, columnIndex)
                    xCell?.SetValue(c.DisplayID)
                End If

                If report(2).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(report(2).Cells(0).Row, columnIndex)
                    xCell?.SetValue(c.AxLetter)
                End If

                If report(3).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(report(3).Cells(0).Row, columnIndex)
                    If xCell IsNot Nothing AndAlso PcdFontInstalled Then
                        xCell.SetFontFamily(New ThemableFontFamily("Pcdmis"))
                        xCell.SetValue(c.Symbol)
                    End If
                End If

                If report(4).Cells IsNot Nothing Then
                    xCell = XL.Sheet.Cells(report(4).Cells(0).Row, columnIndex)
                    xCell?.SetValue(c.Unit)
                End If

                If report(8).Cells IsNot Nothing Then xCell = XL.Sheet.Cells(report(8).Cells(0).Row, columnIndex) : xCell?.SetValue(c.NOM)
                If report(9).Cells IsNot Nothing Then xCell = XL.Sheet.Cells(report(9).Cells(0).Row, columnIndex) : xCell?.SetValue(c.UTOL)
                If report(10).Cells IsNot Nothing Then xCell = XL.Sheet.Cells(report(10).Cells(0).Row, columnIndex) : xCell?.SetValue(c.LTOL)

                ' The measured value goes to the run's Meas row at the characteristic's column.
                ' Skipped or unmarked characteristics get SkippedChar, as in the row layout.
                If report(11).Cells IsNot Nothing AndAlso nameRow > -1 Then 'Meas
                    xCell = XL.Sheet.Cells(nameRow, columnIndex)
                    Select Case True
                        Case c.Skipped, Not c.Marked
                            xCell.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            XL.CellFontPro(xCell, c)
                            xCell.SetValue(c.MEAS)
                    End Select
                End If

                If report(12).Cells IsNot Nothing AndAlso valueRow > -1 Then 'Dev
                    xCell = XL.Sheet.Cells(valueRow, columnIndex)
                    Select Case True
                        Case c.Skipped, Not c.Marked
                            xCell?.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            xCell?.SetValue(c.DEV)
                    End Select
                End If

                If report(13).Cells IsNot Nothing AndAlso oolRow > -1 Then 'OOL
                    xCell = XL.Sheet.Cells(oolRow, columnIndex)
                    Select Case True
                        Case c.Skipped, Not c.Marked
                            xCell?.SetValue(ExcelReport.SkippedChar)
                        Case Else
                            xCell?.SetValue(c.OOT)
                    End Select
                End If

                If report(14).Cells IsNot Nothing Then xCell = XL.Sheet.Cells(report(14).Cells(0).Row, columnIndex) : xCell?.SetValue(c.BONUS)
                If report(15).Cells IsNot Nothing Then xCell = XL.Sheet.Cells(report(15).Cells(0).Row, columnIndex) : xCell?.SetValue(c.Comm)

                ' As in the row layout, at most three feature cells and three datum cells are
                ' filled, each at its own template row.
                If report(16).Cells?.Count > 0 Then
                    xCell = XL.Sheet.Cells(report(16).Cells(0).Row, columnIndex)
                    xCell?.SetValue(c.Feat1)
                    If report(16).Cells.Count > 1 Then
                        xCell = XL.Sheet.Cells(report(16).Cells(1).Row, columnIndex)
                        xCell?.SetValue(c.Feat2)
                        If report(16).Cells.Count > 2 Then
                            xCell = XL.Sheet.Cells(report(16).Cells(2).Row, columnIndex)
                            xCell?.SetValue(c.Feat3)
                        End If
                    End If
                End If

                If report(17).Cells?.Count > 0 Then
                    xCell = XL.Sheet.Cells(report(17).Cells(0).Row, columnIndex)
                    xCell?.SetValue(c.Datum1)
                    If report(17).Cells.Count > 1 Then
                        xCell = XL.Sheet.Cells(report(17).Cells(1).Row, columnIndex)
                        xCell?.SetValue(c.Datum2)
                        If report(17).Cells.Count > 2 Then
                            xCell = XL.Sheet.Cells(report(17).Cells(2).Row, columnIndex)
                            xCell?.SetValue(c.Datum3)
                        End If
                    End If
                End If

                ' The page stamps are applied only after the final characteristic, once the last
                ' page number is known.
                If report(22).Cells IsNot Nothing AndAlso s = outputChars.Count - 1 Then
                    xCell = XL.Sheet.Cells(report(22).Cells(0).Row, report(22).Cells(0).Column)
                    If xCell IsNot Nothing Then WriteReportPages(report(22).Cells(0).Row, report(22).Cells(0).Column)
                End If

                index += 1
                If showProgress Then UpdateProgressBar(statStrip, outputChars.Count)
            Next

            ' True only when at least one characteristic was written.
            Return index > 0

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(ReportByColumn), MessageBoxIcon.Error)
        End Try

        Return False
    End Function
#End Region
End Class
End Namespace
