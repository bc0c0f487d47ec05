Imports System.ComponentModel
Imports System.IO
Imports VelviLin.XlGlobal
Imports Microsoft.Office.Interop.Excel
Namespace Interop
Module Mdl_XlDefault

#Region "Declarations"

    ''' <summary>
    ''' Bounds of the template read from the workbook at export.Copy. CreateExcelData abandons the
    ''' export when either bound is zero or less, and WriteIDSheet uses the row bound to size the
    ''' text-formatted ID column.
    ''' </summary>
    Private maxRowIndex As Integer
    Private maxColumnIndex As Integer
    ''' <summary>
    ''' Name of the template sheet. CreateReportSheet copies it for every new report page, and
    ''' XlSaveAs keeps only this sheet when it strips a workbook.
    ''' </summary>
    Private masterSheetName As String
    ''' <summary>
    ''' Name of the report sheet being written. It is set from SaveSecondXlFile's sheet, from
    ''' LastReportSheet or from CreateReportSheet. ReportByRow and ReportByColumn read it to select
    ''' their sheet, and it goes back to the caller as export.UsedSheet.
    ''' </summary>
    Private sheetName As String
    ''' <summary>
    ''' These are the two numbers in a report sheet name of the form name_report.page.
    ''' CreateReportSheet stores the last pair it was given, so a new report raises reportNum and a
    ''' full page raises pageNum.
    ''' </summary>
    Private reportNum As Integer
    Private pageNum As Integer
    ''' <summary>
    ''' Every report sheet touched in this run, without duplicates. WriteReportPages stamps the
    ''' final pageNum into the page-of-pages cell of each one.
    ''' </summary>
    Private pages As List(Of String)
    ''' <summary>
    ''' Read once per export from the settings. It decides whether the report loops advance the
    ''' status strip's progress bar once per characteristic.
    ''' </summary>
    Private showProgress As Boolean
    Private statStrip As StatusStrip
    ''' <summary>
    ''' Characteristics to write, taken from UsedCharList at the start of each export. A
    ''' characteristic's position in this list gives the running Number written to the sheet.
    ''' </summary>
    Private outputChars As List(Of Characteristic)

#End Region

#Region "Functions"

    ''' <summary>
    ''' Runs one export. It resets the module state, attaches to Excel, opens or prepares the target
    ''' workbook, writes every characteristic by row or by column, then saves or closes. The same
    ''' XlExport is returned with Error, Success, UsedSheet and Copy filled in as far as the run
    ''' got.
    ''' </summary>
    Public Function CreateExcelData(ByVal export As XlExport, ByVal s_St As StatusStrip) As XlExport
        ' STHISSUB is simply True; the Select Case blocks below use it as their True branch.
        Const STHISSUB As Boolean = True
        Try
            ' The shared XlGlobal handles are cleared first, so nothing from an earlier export is
            ' reused before GetExcelObject attaches anew.
            XlApp = Nothing
            XlBooks = Nothing
            XlBook = Nothing
            XlSheets = Nothing
            XlSheet = Nothing
            XlRng = Nothing
            showProgress = AppSettings.Advanced.ShowProgress
            sheetName = Nothing
            ' Both counters restart at CustInt1 for every export. LastReportSheet may later raise
            ' reportNum to the highest report already in the workbook.
            reportNum = CustInt1
            pageNum = CustInt1
            pages = New List(Of String)
            statStrip = s_St
            outputChars = UsedCharList
            ' GoTo jumps to a label that is still inside Try, so Finally still runs and releases
            ' Excel.
            If GetExcelObject() Is Nothing Then GoTo _ReleaseExcel
            maxRowIndex = GetXlMaxRowIndex(export.Copy)
            maxColumnIndex = GetXlMaxColumnIndex(export.Copy)
            masterSheetName = export.MasterSheet
            If (maxRowIndex <= CustInt0) OrElse (maxColumnIndex <= CustInt0) Then GoTo _ReleaseExcel
            XlBooks = XlApp.Workbooks
            ' This call is paired with XlsEvents(True) in Finally, so every exit path restores the
            ' setting, including exceptions and the early Returns.
            XlsEvents(False)

            ' A second export goes through SaveSecondXlFile, which leaves XlSheet on the sheet to
            ' write. Otherwise the existing copy is opened here and prepared with an ID sheet and
            ' a report sheet.
            Select Case export.IsSecond
                Case STHISSUB
                    If Not SaveSecondXlFile(export, export.MasterSheet, False) Then Return export
                    sheetName = XlSheet?.Name
                    ' Progress is set to 50 once the workbook is ready.
                    If showProgress Then UpdateProgressBar(s_St, 50)
                Case Else
                    If XlFileExists(export.Copy, export.MasterSheet) Then
                        If Not IsBookOpen(export.Copy) Then
                            ' When the book was open before and IsBookOpenEx still reports it
                            ' open, the export stops instead of opening the file again.
                            If (FileWasOpen AndAlso IsBookOpenEx(export.Copy)) Then Return export
                            XlBook = XlApp.Workbooks.Open(export.Copy)
                        End If
                        If (XlBook IsNot Nothing) AndAlso MasterSheetExists(XlBook, export.MasterSheet) Then
                            If showProgress Then UpdateProgressBar(s_St, 50)
                            ' WriteIDSheet may save the workbook under a new name with only the
                            ' master sheet left. It must therefore run before the report sheets
                            ' are searched.
                            If Not WriteIDSheet(XlBook, export) Then Return export
                            ' When no existing report sheet is found, the first one is copied from
                            ' the master using the starting counters.
                            If LastReportSheet(XlBook) Is Nothing Then CreateReportSheet(XlBook, reportNum, pageNum)
                        End If
                    End If
            End Select

            Dim xlRepRange As BindingList(Of ReportRange) = export.XlReportRange(ExcelReport)
            ' A non-empty error string from the report ranges stops the export before anything is
            ' written.
            export.Error = export.EvaluateErrorString(xlRepRange)
            If export.Error IsNot Nothing Then Return export

            ' When ExcelColumnFormat is True, characteristics go across columns and each run takes
            ' a new row. Otherwise characteristics go down rows and each run takes a new column.
            Select Case AppSettings.EXCEL.ExcelColumnFormat
                Case STHISSUB : export.Success = ReportByColumn(xlRepRange)
                Case Else : export.Success = ReportByRow(xlRepRange)
            End Select

            ' UsedSheet receives the sheet that was current when writing ended, which is the last
            ' page or report created.
            export.UsedSheet = sheetName
            Select Case export.Success
                Case STHISSUB
                    ' Copy is refreshed from FullName because WriteIDSheet may have saved the book
                    ' under a new file name.
                    export.Copy = XlBook.FullName
                    XlBook.Save()
                    XlBook.Close()
                    ' Excel is quit only when no other workbook remains open in it.
                    If Not (XlBooks?.Count > CustInt0) Then XlApp.Quit()
                Case Else
                    ' On failure the book is closed with True passed as SaveChanges.
                    XlBook.Close(STHISSUB)
            End Select
_ReleaseExcel:
        Catch ex As Exception
            StopProgressBar(s_St)
            WriteErrorMessage(ex, STHISSUB, NameOf(CreateExcelData), MessageBoxIcon.Hand)
        Finally
            ' Finally runs on every exit, including the early Returns and the GoTo, so events are
            ' restored and the Excel objects released.
            XlsEvents(STHISSUB)
            ReleaseExcel(STHISSUB)
        End Try
        Return export
    End Function

    ''' <summary>
    ''' Ensures the workbook has an ID sheet listing FullID, NOM, UTOL and LTOL for every
    ''' characteristic of the current dimension list. When an existing ID sheet no longer matches
    ''' the program, or only a UniqueIDs sheet exists, the workbook is stripped to its master sheet
    ''' and saved under a new name. This method then runs again on it and builds a fresh ID sheet.
    ''' Returns False only when that save or the writing fails.
    ''' </summary>
    Private Function WriteIDSheet(ByVal wb As Workbook, ByVal export As XlExport) As Boolean
        Const STHISSUB As Boolean = True
        Try

            Dim idsheet_name As String = "ID"
            Dim idsheet_headers As String() = {"ID", "NOM", "UTOL", "LTOL"}
            Select Case SheetExists(wb, idsheet_name)
                Case STHISSUB
                    ' The existing sheet is left in XlSheet, which is where IsChanged reads it
                    ' from.
                    XlSheet = XlBook.Worksheets(idsheet_name)
                    XlRng = XlSheet("A1:D1")
                    ' Value2 of a one-row range is a two-dimensional array; flattening it gives
                    ' the four header strings in order for comparison.
                    Dim xlHeaders = CType(XlRng.Value2, Object(,)).Cast(Of Object)().Select(Function(s) CStr(s)).ToArray
                    ' Headers that differ are rewritten in place; the data rows below them are
                    ' left as they are.
                    If Not xlHeaders.SequenceEqual(idsheet_headers) Then
                        XlRng.Value = idsheet_headers
                        RangeFontBold(XlSheet, "1:1") = True
                    End If
                    ' With CloseInLoop and PcdOnline both set, the sheet is not compared, so an
                    ' online loop keeps writing into the same workbook.
                    If AppSettings.CloseInLoop And AppSettings.PCDMIS.PcdOnline Then GoTo _XLOPENED
                    ' An unchanged program keeps the current workbook; the jump lands at the end
                    ' of Try and the method returns True.
                    If Not IsChanged() Then GoTo _XLOPENED
                    ' A changed program gets a new workbook. After XlSaveAs the book no longer has
                    ' an ID sheet, so the recursive call takes the other branch and builds one,
                    ' which ends the recursion.
                    Select Case XlSaveAs(wb, export)
                        Case STHISSUB : Return WriteIDSheet(XlBook, export)
                        Case Else : Return False
                    End Select
                Case Else
                    ' A workbook that has the UniqueIDs sheet but no ID sheet is also moved to a
                    ' new file before the ID sheet is created.
                    If SheetExists(wb, "UniqueIDs") Then
                        Select Case XlSaveAs(wb, export)
                            Case STHISSUB : Return WriteIDSheet(XlBook, export)
                            Case Else : Return False
                        End Select
                    End If
            End Select

            ' This is reached only when no ID sheet exists. The new sheet gets a bold header row
            ' and one data row per characteristic.
            XlSheet = XlBook.Worksheets.Add
            XlSheet.Name = idsheet_name
            XlSheet("A1:D1").Value = idsheet_headers
            RangeFontBold(XlSheet, "1:1") = True
            Dim rowIndex As Integer = CustInt0
            Dim chars = AllDimensions(ListIndex).Characteristics
            ' Upper bounds of chars.Count and 3 give chars.Count+1 rows of four columns. Only the
            ' first chars.Count rows are filled and written; for example, 12 characteristics go to
            ' A2:D13.
            Dim xlArray As Object(,) = New Object(chars.Count, 3) {}
            For Each dev In chars
                xlArray(rowIndex, CustInt0) = dev.FullID
                ' Values are rounded to 8 places, the same precision IsChanged applies to the
                ' program values before comparing.
                xlArray(rowIndex, CustInt1) = Math.Round(dev.NOM, 8)
                xlArray(rowIndex, 2) = Math.Round(dev.UTOL, 8)
                xlArray(rowIndex, 3) = Math.Round(dev.LTOL, 8)
                rowIndex += CustInt1
            Next
            ' Column A is set to text format before writing, so Excel keeps each FullID as the
            ' given string instead of converting it.
            XlSheet($"A1:A{maxRowIndex}").NumberFormat = "@"
            XlSheet($"A2:D{chars.Count + CustInt1}").Value = xlArray
            XlSheet.Cells.EntireColumn.AutoFit()
_XLOPENED:
        Catch ex As Exception
            WriteErrorMessage(ex, True, "WriteIDSheet", MessageBoxIcon.Hand)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Decides whether the current program differs from the ID sheet held in XlSheet. It compares
    ''' the row count first, then the IDs, then NOM, UTOL and LTOL. Any exception counts as a
    ''' change, so a sheet that cannot be read leads to a new workbook.
    ''' </summary>
    Private Function IsChanged() As Boolean
        Try
            Dim idChars As BindingList(Of Characteristic) = AllDimensions(ListIndex).Characteristics
            ' End(xlDown) from A1 stops at the last filled cell of the first unbroken block in
            ' column A, so a blank row ends the list early. With only the header filled, it runs
            ' to the bottom of the sheet and the count test reports a change.
            Dim lastRow As Integer = XlSheet("A1").End(Microsoft.Office.Interop.Excel.XlDirection.xlDown).Row
            ' Row 1 is the header, so 12 characteristics need lastRow to be 13; any other count is
            ' treated as a change.
            If (idChars.Count <> (lastRow - CustInt1)) Then Return True
            Dim reportRangeFullIDs = XlSheet($"A1:A{lastRow}").Value2
            Dim reportRangeNOMs = XlSheet($"B1:B{lastRow}").Value2
            Dim reportRangeUTOLs = XlSheet($"C1:C{lastRow}").Value2
            Dim reportRangeLTOLs = XlSheet($"D1:D{lastRow}").Value2
            ' Each column is flattened to strings with the header at index 0, which the loop below
            ' skips by starting at CustInt1.
            Dim xlFullIDs = CType(reportRangeFullIDs, Object(,)).Cast(Of Object)().Select(Function(s) CStr(s)).ToList
            Dim xlNOMs = CType(reportRangeNOMs, Object(,)).Cast(Of Object)().Select(Function(s) CStr(s)).ToList
            Dim xlUTOLs = CType(reportRangeUTOLs, Object(,)).Cast(Of Object)().Select(Function(s) CStr(s)).ToList
            Dim xlLTOLs = CType(reportRangeLTOLs, Object(,)).Cast(Of Object)().Select(Function(s) CStr(s)).ToList
            Dim irng As New IdSheetRng()
            For i As Integer = CustInt1 To xlFullIDs.Count - CustInt1
                Dim tmp As New Characteristic()
                tmp.FullID = xlFullIDs(i)
                ' CDbl parses the sheet text back to Double. A non-numeric cell throws, and the
                ' Catch reports that as a change.
                tmp.NOM = CDbl(xlNOMs(i))
                tmp.UTOL = CDbl(xlUTOLs(i))
                tmp.LTOL = CDbl(xlLTOLs(i))
                irng.Xrng.Add(tmp)
            Next
            ' Any program FullID missing from the sheet counts as a change.
            Dim missingChars As List(Of Characteristic) = (From x In idChars.ToList
                                                           Where Not irng.Xrng.Any(Function(t) x.FullID.Equals(t.FullID))
                                                           Select x).ToList
            If missingChars.Count > CustInt0 Then Return True
            Dim lst As List(Of Characteristic) = (From x In irng.Xrng
                                                  Where idChars.Any(Function(t) x.FullID.Equals(x.FullID))
                                                  Select x).ToList
            ' Values are compared by position, so the i-th program characteristic is matched with
            ' the i-th sheet row, as the report sheets hold them; an ID at another position counts
            ' as a change. Program values are rounded to 8 places, as WriteIDSheet stored them.
            For i As Integer = CustInt0 To lst.Count - CustInt1
                If Not idChars(i).FullID.Equals(lst(i).FullID) Then Return True
                If Not (Math.Round(idChars(i).NOM, 8) = lst(i).NOM) Then Return True
                If Not (Math.Round(idChars(i).UTOL, 8) = lst(i).UTOL) Then Return True
                If Not (Math.Round(idChars(i).LTOL, 8) = lst(i).LTOL) Then Return True
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, "IsChanged", MessageBoxIcon.Hand)
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Deletes every sheet except the master sheet, comparing names case-insensitively. It then
    ''' saves the book as a new file named by NewExcelBookName from export.File. Returns True only
    ''' when that file exists afterwards; an exception shows the error and returns False.
    ''' </summary>
    Private Function XlSaveAs(ByVal wb As Workbook, ByVal export As XlExport) As Boolean
        Try
            For Each sheet As Worksheet In wb.Sheets
                If Not sheet.Name.ToUpper = export.MasterSheet.ToUpper Then
                    ' A sheet is not deleted while it is the only one left, since a workbook must
                    ' keep at least one sheet.
                    If (wb.Sheets.Count <= 1) Then Continue For
                    sheet.Delete()
                End If
            Next
            Dim NewFileName As String = NewExcelBookName(export.File, False)
            wb.SaveAs(NewFileName)
            Return File.Exists(NewFileName)
        Catch ex As Exception
            WriteErrorMessage(ex, True, "XlSaveAs", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Makes the sheet name_repNum.num current, copying the master sheet to the end of the workbook
    ''' when no sheet of that name exists; for example, repNum 2 and num 3 give name_2.3. It also
    ''' stores repNum and num as the current counters and records the sheet in pages, so callers
    ''' pass only the counter they want changed.
    ''' </summary>
    Private Sub CreateReportSheet(ByVal wb As Workbook, ByVal repNum As Integer, ByVal num As Integer)
        Try
            Dim XlReportName As String = LangString("Excel_ReportName", False)
            sheetName = $"{XlReportName}_{repNum}.{num}"
            If Not SheetExists(wb, sheetName) Then
                XlSheet = wb.Worksheets(masterSheetName)
                ' Copying with After set to the last sheet puts the copy at the end, so it can
                ' then be renamed by its position as the last sheet.
                XlSheet.Copy(Type.Missing, wb.Sheets(wb.Sheets.Count))
                CType(wb.Sheets(wb.Sheets.Count), Worksheet).Name = sheetName
            End If
            reportNum = repNum
            pageNum = num
            ' XlSheet is switched to the named sheet whether it was just created or already
            ' existed.
            XlSheet = XlBook.Sheets(sheetName)
            If Not pages.Contains(sheetName) Then pages.Add(sheetName)
        Catch ex As Exception
            WriteErrorMessage(ex, True, "CreateReportSheet", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the highest report number among sheets named name_report.page and makes page 1 of that
    ''' report the current sheet. When no report sheet is found, sheetName is returned unchanged,
    ''' which is Nothing in an ordinary export. An exception returns Nothing; in both cases the
    ''' caller then creates the first report sheet.
    ''' </summary>
    Private Function LastReportSheet(ByVal wb As Workbook) As String
        Try
            Dim XlReportName As String = LangString("Excel_ReportName", False)
            Dim listOfReportSheets As New List(Of List(Of String))
            Dim splitSheetStr As New List(Of String)
            Dim lastPage As Integer = CustInt0
            For Each sheet As Worksheet In wb.Sheets
                ' Splitting at the last underscore and then on the dot turns name_2.3 into name, 2
                ' and 3, also when the report name holds an underscore itself (Excel_Report). Only
                ' names that split into CustInt3 parts and whose first part matches the report name
                ' with Like are counted.
                Dim cut As Integer = sheet.Name.LastIndexOf("_"c)
                splitSheetStr = $"{sheet.Name.Substring(CustInt0, Math.Max(cut, CustInt0))}.{sheet.Name.Substring(cut + CustInt1)}".Split("."c).ToList
                If splitSheetStr(CustInt0) Like XlReportName Then
                    If splitSheetStr.Count <> CustInt3 Then Continue For
                    listOfReportSheets.Add(splitSheetStr)
                    ' CInt throws on a non-numeric report part, which ends the search through the
                    ' Catch.
                    If CInt(splitSheetStr(CustInt1)) > lastPage Then lastPage = CInt(splitSheetStr(CustInt1))
                End If
            Next
            If lastPage > 0 Then
                reportNum = lastPage
                ' Page 1 of the highest report is chosen, not the last page of that report.
                sheetName = $"{XlReportName}_{lastPage}.1"
            End If
            Return sheetName
        Catch ex As Exception
            WriteErrorMessage(ex, False, "LastReportSheet", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the page-of-pages cell at column and row on every sheet in pages with pageNum, the
    ''' page counter reached by the end of the run. Every page therefore shows the same final count,
    ''' and cells that already hold a value are kept. With no recorded pages, the current sheet gets
    ''' CustInt1.
    ''' </summary>
    Private Sub WriteReportPages(ByVal column As String, ByVal row As Integer)
        Try
            ' A row below CustInt1 or an empty column letter means no page cell is configured, so
            ' nothing is written.
            If (row < CustInt1) OrElse String.IsNullOrEmpty(column) Then Return
            If pages.Count > CustInt0 Then
                For page As Integer = CustInt0 To pages.Count - CustInt1
                    ' The loop leaves XlSheet on the last sheet in pages.
                    XlSheet = XlBook.Sheets(pages(page))
                    XlRng = XlSheet($"{column}{row}")
                    If XlRng.Value Is Nothing Then XlRng.Value = pageNum
                Next
            Else
                XlRng = XlSheet($"{column}{row}")
                If XlRng.Value Is Nothing Then XlRng.Value = CustInt1
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "WriteReportPages", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first candidate row whose cell in column is empty or holds a formula, which is
    ''' where a new run can be written. For candidates 10, 11 and 12 with values in 10 and 11, the
    ''' result is 12. With all three filled, the For Each leaves rowvalue at 12 and 12 plus CustInt1
    ''' is returned. An empty list or an exception gives CustInt1.
    ''' </summary>
    Private Function NextFreeRowIndex(ByVal column As String, ByVal rows As Integer()) As Integer
        Try
            If rows.Count > CustInt0 Then
                Dim rowvalue As Integer = rows.First
                For Each rowvalue In rows
                    XlRng = XlSheet($"{column}{rowvalue}")
                    ' A formula cell counts as free, so template formulas in the data area get
                    ' overwritten.
                    If (XlRng.Value2 Is Nothing) OrElse CBool(XlRng.HasFormula) Then Return rowvalue
                Next
                Return (rowvalue + CustInt1)
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "NextFreeRowIndex", MessageBoxIcon.Hand)
        End Try
        Return CustInt1
    End Function

    ''' <summary>
    ''' Column counterpart of NextFreeRowIndex: it returns the first candidate column whose cell in
    ''' row is empty or holds a formula. An empty candidate list or an exception gives Nothing,
    ''' which the callers treat as no free column.
    ''' </summary>
    Private Function NextFreeColumnLetter(ByVal row As Integer, ByVal columns As String()) As String
        Try
            If columns.Count > CustInt0 Then
                Dim columnvalue As String = columns.First
                For Each columnvalue In columns
                    XlRng = XlSheet($"{columnvalue}{row}")
                    If (XlRng.Value2 Is Nothing) OrElse CBool(XlRng.HasFormula) Then Return columnvalue
                Next
                ' When every candidate is filled, the last candidate's column number is read from
                ' row 1, and ColumnName builds the letter of the column after it.
                Dim num As Integer = XlSheet($"{columnvalue}1").Column
                Return ColumnName($"{num + CustInt1}")
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "NextFreeColumnLetter", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the value only when the cell is empty, so template text and values from an earlier
    ''' run are kept. The Actual, DEV and OOT cells in the report methods bypass this and always
    ''' overwrite.
    ''' </summary>
    Private Sub SetRangeValue(ByVal rng As Range, ByVal value As Object)
        Try
            If rng?.Value Is Nothing Then rng.Value = value
        Catch ex As Exception
            WriteErrorMessage(ex, True, "SetRangeValue", MessageBoxIcon.Hand)
        End Try
    End Sub

#Region "Report by row"

    ''' <summary>
    ''' Writes characteristics down the rows of the Skipped range, one run per column. The run
    ''' column is the first free one on the first row, and Actual, DEV and OOT each take their own
    ''' free column from their ranges. When a page's rows are used up, a new page of the same report
    ''' is copied; when no free column remains, a new report starts. Returns True once the loop
    ''' completes, also for an empty list.
    ''' </summary>
    Private Function ReportByRow(ByVal report As BindingList(Of ReportRange)) As Boolean
        Const STHISSUB As Boolean = True
        Try
            Dim cellIndex As Integer = CustInt0
            Dim rowIndex As Integer = CustInt0
            Dim columnIndex As Integer = CustInt0
            Dim columnLetter As String = Nothing
            Dim written_NOM_Columns As String() = Nothing
            Dim NOM_Column As String = Nothing
            Dim UTOL_Column As String = Nothing
            Dim LTOL_Column As String = Nothing

            XlSheet = XlBook.Sheets(sheetName)
            Dim outputProps As BindingList(Of ReportRange) = ImportantOutputProperties(report)
            ' All column numbers of all output cells, in ascending order. The largest marks the
            ' right edge of the page and the first is where a new report starts.
            Dim listOfCharacteristicColumns As Integer() = outputProps _
                .Where(Function(x) (x.Cells IsNot Nothing)) _
                .SelectMany(Function(x) x.Cells, Function(x, i) New With {x, i}) _
                .Where(Function(a) (a.i.Column > CustInt0)) _
                .OrderBy(Function(a) a.i.Column).Select(Function(a) a.i.Column).ToArray
            ' The same cells as letters, in the same order, used to search the first row for a
            ' free column.
            Dim listOfCharacteristicLetters As String() = outputProps _
                .Where(Function(x) (x.Cells IsNot Nothing)) _
                .SelectMany(Function(x) x.Cells, Function(x, i) New With {x, i}) _
                .Where(Function(a) (a.i.Column > CustInt0)) _
                .OrderBy(Function(a) a.i.Column).Select(Function(a) a.i.ColLetter).ToArray

            ' The starting sheet is recorded so WriteReportPages also numbers it.
            If Not pages.Contains(sheetName) Then pages.Add(sheetName)
            Dim rng As ReportRange = report(ReportProperty.Skipped)
            For charIndex As Integer = CustInt0 To outputChars.Count - CustInt1
                Dim [char] As Characteristic = outputChars(charIndex)
                rng = report(ReportProperty.Skipped)
                ' cellIndex walks through the Skipped cells, one row per characteristic. Past the
                ' last cell, the next page of the same report is created and writing restarts on
                ' its first row, keeping the columns already chosen.
                Select Case cellIndex
                    Case Is > rng.Cells.Count - CustInt1
                        cellIndex = CustInt0
                        rowIndex = rng.Cells(CustInt0).Row
                        CreateReportSheet(XlBook, reportNum, pageNum + CustInt1)
                    Case Else
                        rowIndex = rng.Cells(cellIndex).Row
                        ' The run columns are searched only on the first row of a page, and the
                        ' results are kept for every following characteristic.
                        If rowIndex = rng.Cells(CustInt0).Row Then
                            columnLetter = NextFreeColumnLetter(rowIndex, listOfCharacteristicLetters)
                            columnIndex = XlSheet($"{columnLetter}1").Column
                            ' A free column beyond the rightmost template column, or at the
                            ' sheet's last column, means this report is full. Report reportNum+1
                            ' is then created at the same page number and its first column is
                            ' used.
                            If (columnIndex > listOfCharacteristicColumns.Max) OrElse (columnIndex > XlSheet.Columns.Count - CustInt1) Then
                                CreateReportSheet(XlBook, reportNum + CustInt1, pageNum)
                                columnIndex = listOfCharacteristicColumns.First
                                columnLetter = ColumnName(columnIndex.ToString)
                            End If
                            ' NOM_Column, UTOL_Column and LTOL_Column receive the free columns of
                            ' the Actual, DEV and OOT ranges respectively, each searched on the
                            ' first row.
                            rng = report(ReportProperty.Actual)
                            If rng.Cells IsNot Nothing Then
                                written_NOM_Columns = rng.Cells.Select(Function(x) CStr(x.ColLetter)).ToArray
                                NOM_Column = NextFreeColumnLetter(rowIndex, written_NOM_Columns)
                            End If
                            rng = report(ReportProperty.DEV)
                            If rng.Cells IsNot Nothing Then
                                written_NOM_Columns = rng.Cells.Select(Function(x) CStr(x.ColLetter)).ToArray
                                UTOL_Column = NextFreeColumnLetter(rowIndex, written_NOM_Columns)
                            End If
                            rng = report(ReportProperty.OOT)
                            If rng.Cells IsNot Nothing Then
                                written_NOM_Columns = rng.Cells.Select(Function(x) CStr(x.ColLetter)).ToArray
                                LTOL_Column = NextFreeColumnLetter(rowIndex, written_NOM_Columns)
                            End If
                        End If
                End Select
                ' Header cells are filled once per page, when its first row is written.
                If rowIndex = report(ReportProperty.Skipped).Cells(CustInt0).Row Then
                    HeaderReport(False, columnIndex)
                    ' With date and time combined, the first characteristic's date and time go
                    ' into one cell of the Date row, overwriting it. Otherwise each is written
                    ' into its own row and only into an empty cell.
                    Select Case New CombineDateAndTime(report, False).Combine
                        Case STHISSUB
                            rng = report(ReportProperty.Date)
                            XlRng = XlSheet($"{columnLetter}{CStr(rng.Cells(CustInt0).Row)}")
                            XlRng.Value = $"{outputChars(CustInt0).StrDate} {outputChars(CustInt0).StrTime}"
                        Case Else
                            rng = report(ReportProperty.Date)
                            If rng.Cells IsNot Nothing Then
                                XlRng = XlSheet($"{columnLetter}{CStr(rng.Cells(CustInt0).Row)}")
                                If XlRng.Value Is Nothing Then WriteDateTime(XlRng, [char].StrDate, Nothing)
                            End If
                            rng = report(ReportProperty.Time)
                            If rng.Cells IsNot Nothing Then
                                XlRng = XlSheet($"{columnLetter}{CStr(rng.Cells(CustInt0).Row)}")
                                If XlRng.Value Is Nothing Then WriteDateTime(XlRng, [char].StrTime, Nothing)
                            End If
                    End Select
                    ' Part data comes from the current dimension list and goes to fixed template
                    ' cells, written only when they are empty.
                    rng = report(ReportProperty.DPartDescription)
                    If rng.Cells IsNot Nothing Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{CStr(rng.Cells(CustInt0).Row)}")
                        SetRangeValue(XlRng, AllDimensions(ListIndex).DPartDescript)
                    End If
                    rng = report(ReportProperty.DPartAmendment)
                    If rng.Cells IsNot Nothing Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{CStr(rng.Cells(CustInt0).Row)}")
                        SetRangeValue(XlRng, AllDimensions(ListIndex).DPartAmendment)
                    End If
                    rng = report(ReportProperty.DPartNumber)
                    If rng.Cells IsNot Nothing Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{CStr(rng.Cells(CustInt0).Row)}")
                        SetRangeValue(XlRng, AllDimensions(ListIndex).DPartNumber)
                    End If
                    rng = report(ReportProperty.PageNumber)
                    If rng.Cells IsNot Nothing Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{CStr(rng.Cells(CustInt0).Row)}")
                        SetRangeValue(XlRng, pageNum)
                    End If
                End If
                rng = report(ReportProperty.Number)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    ' The running number comes from charIndex, not from the row, so it continues
                    ' across pages.
                    SetRangeValue(XlRng, charIndex + CustInt1)
                End If
                rng = report(ReportProperty.ID)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].DisplayID)
                End If
                rng = report(ReportProperty.DimType)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].AxLetter)
                End If
                rng = report(ReportProperty.Symbol)
                ' The symbol is written only when the Pcdmis font is installed, and the cell is
                ' switched to that font first.
                If rng.Cells IsNot Nothing AndAlso PcdFontInstalled Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    XlRng.Font.Name = "Pcdmis"
                    SetRangeValue(XlRng, [char].Symbol)
                End If
                rng = report(ReportProperty.Unit)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].Unit)
                End If
                rng = report(ReportProperty.NOM)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].NOM)
                End If
                rng = report(ReportProperty.UTOL)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].UTOL)
                End If
                rng = report(ReportProperty.LTOL)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].LTOL)
                End If
                rng = report(ReportProperty.Actual)
                ' Actual, DEV and OOT are assigned directly, overwriting earlier content. Skipped
                ' or unmarked characteristics get the SkippedChar marker instead of a value, and
                ' nothing is written when no free column was found.
                If (rng.Cells IsNot Nothing) AndAlso Not String.IsNullOrEmpty(NOM_Column) Then
                    XlRng = XlSheet($"{NOM_Column}{rowIndex}")
                    Select Case True
                        Case [char].Skipped, Not [char].Marked
                            XlRng.Value = ExcelReport.SkippedChar
                        Case Else
                            ' CellFont is applied from the characteristic before the measured
                            ' value is set.
                            CellFont(XlRng, [char])
                            XlRng.Value = [char].MEAS
                    End Select
                End If
                rng = report(ReportProperty.DEV)
                If (rng.Cells IsNot Nothing) AndAlso Not String.IsNullOrEmpty(UTOL_Column) Then
                    XlRng = XlSheet($"{UTOL_Column}{rowIndex}")
                    Select Case True
                        Case [char].Skipped, Not [char].Marked
                            XlRng.Value = ExcelReport.SkippedChar
                        Case Else
                            XlRng.Value = [char].DEV
                    End Select
                End If
                rng = report(ReportProperty.OOT)
                If (rng.Cells IsNot Nothing) AndAlso Not String.IsNullOrEmpty(LTOL_Column) Then
                    XlRng = XlSheet($"{LTOL_Column}{rowIndex}")
                    Select Case True
                        Case [char].Skipped, Not [char].Marked
                            XlRng.Value = ExcelReport.SkippedChar
                        Case Else
                            XlRng.Value = [char].OOT
                    End Select
                End If
                rng = report(ReportProperty.Tolbon)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].BONUS)
                End If
                rng = report(ReportProperty.Comment)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].Comm)
                End If
                rng = report(ReportProperty.Feature)
                ' Up to three Feature cells are filled, as many as the range has; Datums follow
                ' the same pattern.
                If rng.Cells?.Count > CustInt0 Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].Feat1)
                    If rng.Cells.Count > CustInt1 Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt1).ColLetter)}{rowIndex}")
                        SetRangeValue(XlRng, [char].Feat2)
                        If rng.Cells.Count > CustInt2 Then
                            XlRng = XlSheet($"{CStr(rng.Cells(CustInt2).ColLetter)}{rowIndex}")
                            SetRangeValue(XlRng, [char].Feat3)
                        End If
                    End If
                End If
                rng = report(ReportProperty.Datums)
                If rng.Cells?.Count > CustInt0 Then
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                    SetRangeValue(XlRng, [char].Datum1)
                    If rng.Cells.Count > CustInt1 Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt1).ColLetter)}{rowIndex}")
                        SetRangeValue(XlRng, [char].Datum2)
                        If rng.Cells.Count > CustInt2 Then
                            XlRng = XlSheet($"{CStr(rng.Cells(CustInt2).ColLetter)}{rowIndex}")
                            SetRangeValue(XlRng, [char].Datum3)
                        End If
                    End If
                End If
                rng = report(ReportProperty.PageOfPages)
                ' Page numbers are written once, after the last characteristic, when every page of
                ' the run is known.
                If (rng.Cells IsNot Nothing) AndAlso (charIndex = outputChars.Count - CustInt1) Then
                    WriteReportPages(CStr(rng.Cells(CustInt0).ColLetter), CInt(rng.Cells(CustInt0).Row))
                End If
                cellIndex += CustInt1
                If showProgress Then UpdateProgressBar(statStrip, outputChars.Count)
            Next
            Return True
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ReportByRow", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

#End Region

#Region "Report by column"

    ''' <summary>
    ''' Mirror of ReportByRow with the axes swapped. Characteristics go across the columns of the
    ''' Skipped range, and each run takes the next free row, found once in the first Skipped column.
    ''' Returns True only when at least one characteristic was written.
    ''' </summary>
    Private Function ReportByColumn(ByVal report As BindingList(Of ReportRange)) As Boolean
        Const STHISSUB As Boolean = True
        Try
            Dim cellIndex As Integer = CustInt0
            Dim rowIndex As Integer = CustInt0

            XlSheet = XlBook.Sheets(sheetName)
            Dim outputProps As BindingList(Of ReportRange) = ImportantOutputProperties(report)
            Dim columnLetter As String
            Dim rowValue As Integer()
            Dim rng As ReportRange = report(ReportProperty.Skipped)
            ' All row numbers of all output cells, in ascending order; the first is where a new
            ' report starts.
            Dim listOfCharacteristicRows As Integer() = outputProps _
                .Where(Function(x) (x.Cells IsNot Nothing)) _
                .SelectMany(Function(x) x.Cells, Function(x, i) New With {x, i}) _
                .Where(Function(a) (a.i.Row > -1)) _
                .OrderBy(Function(a) a.i.Row).Select(Function(a) a.i.Row).ToArray
            Dim NOM_Row As Integer = CustInt0
            Dim UTOL_Row As Integer = CustInt0
            Dim LTOL_Row As Integer = CustInt0
            If Not pages.Contains(sheetName) Then pages.Add(sheetName)
            For charIndex As Integer = CustInt0 To outputChars.Count - CustInt1
                Dim [char] As Characteristic = outputChars(charIndex)
                ' Free rows are searched only for the first characteristic and then kept for the
                ' whole run. rowIndex is searched among all characteristic rows; NOM_Row, UTOL_Row
                ' and LTOL_Row among the Actual, DEV and OOT rows of the sheet the run goes to.
                If charIndex = CustInt0 Then
                    cellIndex = CustInt0
                    rng = report(ReportProperty.Skipped)
                    columnLetter = rng.Cells.First.ColLetter
                    rowIndex = NextFreeRowIndex(columnLetter, listOfCharacteristicRows)
                    rng = report(ReportProperty.Actual)
                    ' When the first free row lies past the last Actual row or at the sheet's last
                    ' row, report reportNum+1 is started at the first row, and the Actual, DEV and
                    ' OOT rows are searched on it.
                    If (rowIndex > rng.Cells.Last.Row) OrElse (rowIndex > XlSheet.Rows.Count - CustInt1) Then
                        CreateReportSheet(XlBook, reportNum + CustInt1, pageNum)
                        cellIndex = CustInt0
                        rowIndex = listOfCharacteristicRows.First
                    End If
                    If rng.Cells IsNot Nothing Then
                        rowValue = rng.Cells.Select(Function(x) x.Row).ToArray
                        NOM_Row = NextFreeRowIndex(columnLetter, rowValue)
                    End If
                    rng = report(ReportProperty.DEV)
                    If rng.Cells IsNot Nothing Then
                        rowValue = rng.Cells.Select(Function(x) x.Row).ToArray
                        UTOL_Row = NextFreeRowIndex(columnLetter, rowValue)
                    End If
                    rng = report(ReportProperty.OOT)
                    If rng.Cells IsNot Nothing Then
                        rowValue = rng.Cells.Select(Function(x) x.Row).ToArray
                        LTOL_Row = NextFreeRowIndex(columnLetter, rowValue)
                    End If
                End If
                rng = report(ReportProperty.Skipped)
                ' Past the last Skipped column, the next page of the same report is created and
                ' writing restarts at its first column.
                If cellIndex > rng.Cells.Count - CustInt1 Then
                    CreateReportSheet(XlBook, reportNum, pageNum + CustInt1)
                    cellIndex = CustInt0
                End If
                columnLetter = rng.Cells(cellIndex).ColLetter
                ' Header cells are filled once per page, when its first column is written; date
                ' and time go into the run's row.
                If cellIndex = CustInt0 Then
                    HeaderReport(True, rowIndex)
                    Select Case New CombineDateAndTime(report, False).Combine
                        Case STHISSUB
                            rng = report(ReportProperty.Date)
                            XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                            XlRng.Value = $"{outputChars(CustInt0).StrDate} {outputChars(CustInt0).StrTime}"
                        Case Else
                            rng = report(ReportProperty.Date)
                            If rng.Cells IsNot Nothing Then
                                XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                                If XlRng.Value Is Nothing Then WriteDateTime(XlRng, [char].StrDate, Nothing)
                            End If
                            rng = report(ReportProperty.Time)
                            If rng.Cells IsNot Nothing Then
                                XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rowIndex}")
                                If XlRng.Value Is Nothing Then WriteDateTime(XlRng, [char].StrTime, Nothing)
                            End If
                    End Select
                    rng = report(ReportProperty.DPartDescription)
                    If rng.Cells IsNot Nothing Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rng.Cells(CustInt0).Row}")
                        SetRangeValue(XlRng, AllDimensions(ListIndex).DPartDescript)
                    End If
                    rng = report(ReportProperty.DPartAmendment)
                    If rng.Cells IsNot Nothing Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rng.Cells(CustInt0).Row}")
                        SetRangeValue(XlRng, AllDimensions(ListIndex).DPartAmendment)
                    End If
                    rng = report(ReportProperty.DPartNumber)
                    If rng.Cells IsNot Nothing Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rng.Cells(CustInt0).Row}")
                        SetRangeValue(XlRng, AllDimensions(ListIndex).DPartNumber)
                    End If
                    rng = report(ReportProperty.PageNumber)
                    If rng.Cells IsNot Nothing Then
                        XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{rng.Cells(CustInt0).Row}")
                        SetRangeValue(XlRng, pageNum)
                    End If
                End If
                rng = report(ReportProperty.Number)
                If rng.Cells IsNot Nothing Then
                    ' Each characteristic value goes into the current column, at the row of its
                    ' template cell.
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, charIndex + CustInt1)
                End If
                rng = report(ReportProperty.ID)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].DisplayID)
                End If
                rng = report(ReportProperty.DimType)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].AxLetter)
                End If
                rng = report(ReportProperty.Symbol)
                If rng.Cells IsNot Nothing AndAlso PcdFontInstalled Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    XlRng.Font.Name = "Pcdmis"
                    SetRangeValue(XlRng, [char].Symbol)
                End If
                rng = report(ReportProperty.Unit)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].Unit)
                End If
                rng = report(ReportProperty.NOM)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].NOM)
                End If
                rng = report(ReportProperty.UTOL)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].UTOL)
                End If
                rng = report(ReportProperty.LTOL)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].LTOL)
                End If
                rng = report(ReportProperty.Actual)
                ' A run row of zero means no free Actual row was found, so nothing is written.
                ' Otherwise the cell is overwritten, with SkippedChar for skipped or unmarked
                ' characteristics.
                If (rng.Cells IsNot Nothing) AndAlso (NOM_Row > CustInt0) Then
                    XlRng = XlSheet($"{columnLetter}{NOM_Row}")
                    Select Case True
                        Case [char].Skipped, Not [char].Marked
                            XlRng.Value = ExcelReport.SkippedChar
                        Case Else
                            CellFont(XlRng, [char])
                            XlRng.Value = [char].MEAS
                    End Select
                End If
                rng = report(ReportProperty.DEV)
                If (rng.Cells IsNot Nothing) AndAlso (UTOL_Row > CustInt0) Then
                    XlRng = XlSheet($"{columnLetter}{UTOL_Row}")
                    Select Case True
                        Case [char].Skipped, Not [char].Marked
                            XlRng.Value = ExcelReport.SkippedChar
                        Case Else
                            XlRng.Value = [char].DEV
                    End Select
                End If
                rng = report(ReportProperty.OOT)
                If (rng.Cells IsNot Nothing) AndAlso (LTOL_Row > CustInt0) Then
                    XlRng = XlSheet($"{columnLetter}{LTOL_Row}")
                    Select Case True
                        Case [char].Skipped, Not [char].Marked
                            XlRng.Value = ExcelReport.SkippedChar
                        Case Else
                            XlRng.Value = [char].OOT
                    End Select
                End If
                rng = report(ReportProperty.Tolbon)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].BONUS)
                End If
                rng = report(ReportProperty.Comment)
                If rng.Cells IsNot Nothing Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].Comm)
                End If
                rng = report(ReportProperty.Feature)
                If rng.Cells?.Count > CustInt0 Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].Feat1)
                    If rng.Cells.Count > CustInt1 Then
                        XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt1).Row}")
                        SetRangeValue(XlRng, [char].Feat2)
                        If rng.Cells.Count > CustInt2 Then
                            XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt2).Row}")
                            SetRangeValue(XlRng, [char].Feat3)
                        End If
                    End If
                End If
                rng = report(ReportProperty.Datums)
                If rng.Cells?.Count > CustInt0 Then
                    XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt0).Row}")
                    SetRangeValue(XlRng, [char].Datum1)
                    If rng.Cells.Count > CustInt1 Then
                        XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt1).Row}")
                        SetRangeValue(XlRng, [char].Datum2)
                        If rng.Cells.Count > CustInt2 Then
                            XlRng = XlSheet($"{columnLetter}{rng.Cells(CustInt2).Row}")
                            SetRangeValue(XlRng, [char].Datum3)
                        End If
                    End If
                End If
                rng = report(ReportProperty.PageOfPages)
                If (rng.Cells IsNot Nothing) AndAlso (charIndex = outputChars.Count - CustInt1) Then
                    ' The current sheet's page cell is checked first, then WriteReportPages fills
                    ' every page of the run that is still empty.
                    XlRng = XlSheet($"{CStr(rng.Cells(CustInt0).ColLetter)}{CStr(rng.Cells(CustInt0).Row)}")
                    If XlRng.Value Is Nothing Then WriteReportPages(CStr(rng.Cells(CustInt0).ColLetter), CInt(rng.Cells(CustInt0).Row))
                End If
                cellIndex += CustInt1
                If showProgress Then UpdateProgressBar(statStrip, outputChars.Count)
            Next
            ' cellIndex is above zero only if the loop ran, so an empty characteristic list is
            ' reported as failure.
            Return cellIndex > CustInt0
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ReportByColumn", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

#End Region

#End Region

End Module
End Namespace
