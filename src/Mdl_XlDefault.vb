' Writes a part's characteristics into an Excel report workbook through COM interop.
' CreateExcelData opens or reuses the workbook and makes sure a master template sheet exists. It
' then either saves a renamed copy (second workbook) or updates an ID sheet holding the current
' IDs, nominals and tolerances, and finally fills report sheets in a row or column layout. Report
' sheets are copies of the master named "<report name>_<report>.<page>": when characteristic slots
' run out a new page starts, and when run slots run out a new report number starts. The module
' fields and the shared XlBook, XlSheet and XlRng references carry the current sheet, counters and
' limits between methods, so CreateExcelData must set them before any helper runs.
Imports Microsoft.Office.Interop.Excel
Imports System.ComponentModel
Imports System.IO
Imports System.Globalization
Imports VelviLin.mdl_functions

Module Mdl_XlDefault
    ''' <summary>
    ''' Set by IsFontInstalled on each CreateExcelData run; when False, symbol cells (Report(2)) are
    ''' left untouched in both layouts.
    ''' </summary>
    Private PcdFontInstalled As Boolean = False
    ''' <summary>
    ''' Used extent of the copy file, read once per run. GetColRowList puts these in place of a "*"
    ''' range end, and ReportByRow also limits value columns to MaxColumnIndex.
    ''' </summary>
    Private MaxRowIndex As Integer
    Private MaxColumnIndex As Integer
    Private MaxColumnName As String
    ''' <summary>
    ''' Name of the report sheet being filled. CreateReportSheet, LastReportSheet and
    ''' SaveSecondXlFile set it, and both report layouts start by opening XlBook.Sheets(SheetName),
    ''' so it must name an existing sheet by then.
    ''' </summary>
    Private SheetName As String
    ''' <summary>
    ''' Numbers that make up the sheet name. CreateReportSheet stores the numbers it is given, so
    ''' passing ReportNum + 1 starts a new report and PageNum + 1 starts a new page of the same
    ''' report.
    ''' </summary>
    Private ReportNum As Integer
    Private PageNum As Integer
    ''' <summary>
    ''' Every report sheet touched in this run, without duplicates, so WriteReportPages can stamp
    ''' the final page number on each of them.
    ''' </summary>
    Private Pages As List(Of String)
    Private ShowProgress As Boolean

    ''' <summary>
    ''' Returns the target name (possibly rewritten), the workbook file actually saved, and whether
    ''' the report was written; each early exit returns the third item as False. Excel events are
    ''' suppressed during the work and restored in Finally, which also releases the COM objects on
    ''' every path, including Exit Try.
    ''' </summary>
    Public Function CreateExcelData(xFile As String, copyFile As String, ByVal s_St As StatusStrip, Optional secondXl As Boolean = False) As Tuple(Of String, String, Boolean)
        Dim xlOk As Boolean = True
        Dim reportByRowOk As Boolean = False
        Try
            ' Clears the shared interop references so that a later check such as XlBook Is Nothing
            ' cannot see an object left over from an earlier call.
            XlApp = Nothing : XlBooks = Nothing : XlBook = Nothing : XlSheets = Nothing : XlSheet = Nothing : XlRng = Nothing
            ShowProgress = AppSettings.General.ShowProgress
            ' SheetName must start as Nothing. LastReportSheet returns it unchanged when the book
            ' has no report sheet, and that Nothing is what makes the first sheet, report 1 page
            ' 1, get created.
            SheetName = Nothing : ReportNum = 1 : PageNum = 1
            Pages = New List(Of String)
            ' An empty skip marker is replaced by one space, so skipped or unmarked results still
            ' overwrite their cell with a non-empty value.
            If ExcelReport.SkippedChar = "" Then ExcelReport.SkippedChar = " "
            If ShowProgress = xlOk Then UpdateProgressBar(s_St, 50) Else UpdateStatusLabel(LangString("Status_ExcelFileWrite"), s_St.Items(0), False)
            If GetExcelObject() IsNot Nothing Then
                ' With no copy file given, the name comes from Mdl_XlGeneral.XlFile; with no
                ' target name, the copy file also serves as the target.
                If String.IsNullOrEmpty(copyFile) Then copyFile = Mdl_XlGeneral.XlFile(copyFile, secondXl)
                If String.IsNullOrEmpty(xFile) Then xFile = copyFile
                If Not XlFileExists(copyFile) Then Return New Tuple(Of String, String, Boolean)(xFile, copyFile, reportByRowOk)
                ' A copy file that is not open is opened here. The exception is when FileWasOpen
                ' is set and the target workbook is already open: then the run stops without
                ' writing.
                If Not IsBookOpen(copyFile) Then
                    If FileWasOpen AndAlso IsBookOpenEx(xFile) Then
                        Return New Tuple(Of String, String, Boolean)(xFile, copyFile, reportByRowOk)
                    Else
                        'Open xls file
                        XlBook = XlApp.Workbooks.Open(copyFile)
                    End If
                End If
                'Suppress xls events
                XlsEvents(False)
                ' Exit Try jumps to Finally and returns the tuple with False, so an empty copy
                ' file writes nothing.
                MaxRowIndex = GetXlMaxRowIndex(copyFile)
                MaxColumnIndex = GetXlMaxColumnIndex(copyFile)
                If MaxRowIndex <= 0 OrElse MaxColumnIndex <= 0 Then Exit Try
                MaxColumnName = GetXlMaxColumnName(copyFile)
                If XlBook Is Nothing Then Exit Try
                If ShowProgress Then UpdateProgressBar(s_St, 50)
                ' Adds a master sheet if it is missing, because report sheets are created by
                ' copying it.
                If MasterSheetExists(XlBook) = False Then Exit Try
                PcdFontInstalled = IsFontInstalled("PCDGDTICO")
                ' For a second workbook, the master sheet itself becomes page 1.1 and the book is
                ' saved under a new timestamped name before filling.
                If secondXl = xlOk Then
                    If Not SaveSecondXlFile(xFile) Then Return New Tuple(Of String, String, Boolean)(xFile, copyFile, reportByRowOk)
                Else
                    ' Otherwise the ID sheet is brought up to date first; this may save the book
                    ' under a new name and strip it to its master sheet.
                    If Not WriteIDSheet(XlBook, xFile) Then Return New Tuple(Of String, String, Boolean)(xFile, copyFile, reportByRowOk)
                    ' LastReportSheet either points SheetName and ReportNum at page 1 of the
                    ' highest-numbered report or returns Nothing. Only in the Nothing case is a
                    ' fresh "_1.1" sheet copied from the master.
                    If LastReportSheet(XlBook) Is Nothing Then CreateReportSheet(XlBook, ReportNum, PageNum)
                End If
                ' ExcelColumnFormat picks the layout. ReportByColumn puts characteristics across
                ' columns and runs down rows; ReportByRow puts characteristics down rows and runs
                ' across columns.
                If AppSettings.ExcelReportSetup.ExcelColumnFormat = xlOk Then
                    reportByRowOk = ReportByColumn(s_St)
                Else
                    reportByRowOk = ReportByRow(s_St)
                End If
                If reportByRowOk = xlOk Then
                    ' FullName is read before closing because a SaveAs in the helpers may have
                    ' moved the book to a new path, and callers get that path back as the second
                    ' tuple item.
                    copyFile = XlBook.FullName
                    XlBook.Save()
                    XlBook.Close()
                    reportByRowOk = True
                    'Close excel application if document is not open in Pcdlrn 
                    If XlBooks.Count <= 0 Then XlApp.Quit()
                Else
                    ' On failure the book is still closed with SaveChanges True, so the partial
                    ' writes and any sheets added so far are kept in the file.
                    XlBook.Close(True)
                End If
            End If
        Catch ex As Exception
            StopProgressBar(s_St)
            WriteErrorMessage(ex, True, Nothing)
        Finally
            XlsEvents(True)
            ReleaseExcel(True)
        End Try
        Return New Tuple(Of String, String, Boolean)(xFile, copyFile, reportByRowOk)
    End Function
    ''' <summary>
    ''' Keeps an "ID" sheet listing each characteristic's FullID, NOM, UTOL and LTOL, rounded to 8
    ''' decimals, under a bold header row. The book is rebuilt in two cases: when IsChanged finds a
    ''' difference (checked only when CloseInLoop is False), or when a "UniqueIDs" sheet exists.
    ''' Rebuilding strips the book to its master sheet, saves it under a new "_ID_" name and calls
    ''' this method again; the stripped book has no ID sheet, so the second call takes the Else
    ''' branch and writes a fresh one. Returns False on any exception or failed save.
    ''' </summary>
    Private Function WriteIDSheet(ByVal wb As Workbook, xFile As String) As Boolean
        Dim xlOk As Boolean = True
        Try
            Const idSheet As String = "ID"
            Dim xlValues() As String = New String() {"ID", "NOM", "UTOL", "LTOL"}
            If SheetExists(wb, idSheet) = xlOk Then
                XlSheet = XlBook.Worksheets(idSheet)
                XlRng = XlSheet.Range("A1:D1")
                ' Value2 of the four header cells comes back as a 2D array, which Cast flattens in
                ' row order. Empty cells become Nothing, so SequenceEqual fails and the header is
                ' rewritten.
                Dim sl As String() = CType(XlRng.Value2, Object(,)).Cast(Of Object).[Select](Function(s) CType(s, String)).ToArray()
                If Not sl.SequenceEqual(xlValues) Then
                    XlRng.Value = xlValues
                    RangeFontBold(XlSheet, "1:1") = xlOk
                End If
                ' IsChanged reads XlSheet, which at this point is the ID sheet selected above.
                If Not CloseInLoop Then
                    If IsChanged() Then
                        If XlSaveAs(wb, xFile) = xlOk Then
                            Return WriteIDSheet(XlBook, xFile)
                        Else
                            Return False
                        End If
                    End If
                End If
            ElseIf SheetExists(wb, "UniqueIDs") Then
                If XlSaveAs(wb, xFile) = xlOk Then
                    Return WriteIDSheet(XlBook, xFile)
                Else
                    Return False
                End If
            Else
                ' Worksheets.Add inserts the new sheet and returns it as XlSheet for the writes
                ' below.
                XlSheet = XlBook.Worksheets.Add
                XlSheet.Name = idSheet
                ' Write cells
                XlSheet.Range("A1:D1").Value = xlValues
                RangeFontBold(XlSheet, "1:1") = xlOk
                Dim row As Integer = 0
                ' The array is filled in memory and written with a single Range assignment instead
                ' of one COM call per cell; for 3 characteristics the values land in A2:D4.
                Dim values As BindingList(Of ClsCharacteristics) = myDimensions(ListIndex).ca
                Dim myArray(values.Count, 3) As Object
                For Each lineelement As ClsCharacteristics In values
                    myArray(row, 0) = lineelement.FullID
                    ' Rounding to 8 decimals here matches the rounding IsChanged applies to
                    ' current values, so unchanged data compares as equal on the next run.
                    myArray(row, 1) = Math.Round(lineelement.NOM, 8)
                    myArray(row, 2) = Math.Round(lineelement.UTOL, 8)
                    myArray(row, 3) = Math.Round(lineelement.LTOL, 8)
                    row += 1
                Next
                'Write range
                CType(XlSheet.Columns("A:A"), Range).NumberFormat = "@"
                XlSheet.Range("A2:D" & values.Count + 1).Value = myArray
                ' Autofit column width
                XlSheet.Cells.EntireColumn.AutoFit()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Decides whether the ID sheet (the current XlSheet) still matches myDimensions(ListIndex).ca.
    ''' It reports a change when there are more characteristics than stored rows, when any current
    ''' FullID is missing from column A, or when the stored rows whose IDs are still current, kept
    ''' in sheet order, differ by position from the current list in ID or rounded value. Stored rows
    ''' whose ID is no longer current are ignored. Any exception counts as a change.
    ''' </summary>
    Private Function IsChanged() As Boolean
        Try
            Dim lstIdRng As BindingList(Of ClsCharacteristics) = myDimensions(ListIndex).ca
            ' The used range row count includes the header, so lastRow - 1 is the number of stored
            ' rows. For example, 10 characteristics against 8 used rows (7 stored) is a change
            ' without reading any cell.
            Dim lastRow As Integer = XlSheet.UsedRange.Rows.Count
            If lstIdRng.Count > lastRow - 1 Then Return True
            Dim rngID As Range = XlSheet.Range("A2:A" & lastRow)
            Dim rngNOM As Range = XlSheet.Range("B2:B" & lastRow)
            Dim rngUTOL As Range = XlSheet.Range("C2:C" & lastRow)
            Dim rngLTOL As Range = XlSheet.Range("D2:D" & lastRow)
            Dim xl_id As List(Of String) = RangeValues(rngID)
            Dim xl_nom As List(Of String) = RangeValues(rngNOM)
            Dim xl_uTol As List(Of String) = RangeValues(rngUTOL)
            Dim xl_lTol As List(Of String) = RangeValues(rngLTOL)
            Dim idRng As New IdSheetRng
            For idx As Integer = 0 To xl_id.Count - 1
                ' CDbl turns the cell strings back into numbers. They were written already
                ' rounded, so they can be compared directly with rounded current values.
                idRng.Xrng.Add(New ClsCharacteristics() With {.FullID = xl_id(idx), .NOM = CDbl(xl_nom(idx)), .UTOL = CDbl(xl_uTol(idx)), .LTOL = CDbl(xl_lTol(idx))})
            Next
            ' A current ID that is absent from the sheet means a characteristic was added or
            ' renamed.
            Dim query = (From x As ClsCharacteristics In lstIdRng.ToList Where Not idRng.Xrng.Any(Function(t) x.FullID.Equals(t.FullID)) Select x).ToList
            If query.Count > 0 Then Return True
            ' Stored rows and current characteristics are paired by position, as the report sheets
            ' hold them. lstId keeps the sheet's row order, so a characteristic that stands at
            ' another position than on the ID sheet counts as a change before values are compared.
            Dim lstId As List(Of ClsCharacteristics) = (From x As ClsCharacteristics In idRng.Xrng Where lstIdRng.Any(Function(t) x.FullID.Equals(t.FullID)) Select x).ToList
            For idx As Integer = 0 To lstId.Count - 1
                If Not lstIdRng(idx).FullID.Equals(lstId(idx).FullID) Then Return True
                ' Example: a NOM of 12.123456789 is stored as 12.12345679; rounding the current
                ' value the same way gives an equal number, so this is not a change.
                If Math.Round(lstIdRng(idx).NOM, 8) <> lstId(idx).NOM Then Return True
                If Math.Round(lstIdRng(idx).UTOL, 8) <> lstId(idx).UTOL Then Return True
                If Math.Round(lstIdRng(idx).LTOL, 8) <> lstId(idx).LTOL Then Return True
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            ' Treating an error as a change makes WriteIDSheet rebuild the book rather than keep a
            ' sheet it could not read.
            Return True
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Reads a range's values as strings; a single cell gives a list with one item.
    ''' </summary>
    Private Function RangeValues(rng As Range) As List(Of String)
        Dim v As Object = rng.Value2
        ' Cast walks the 2D array in row order; empty cells come through CType as Nothing items.
        If TypeOf v Is Object(,) Then Return CType(v, Object(,)).Cast(Of Object).[Select](Function(s) CType(s, String)).ToList()
        Return New List(Of String) From {CType(v, String)}
    End Function
    ''' <summary>
    ''' Row layout. Each characteristic takes the next row of the Report(6) row list, and each run
    ''' takes one column from the Report(10) column list, chosen by NextFreeColumn. When the
    ''' characteristics outrun the row list, a new page of the same report continues in the same
    ''' column. When the free column lies beyond the last listed column or MaxColumnIndex, a new
    ''' report number starts at the first listed column. Returns False when the lists are unusable,
    ''' the sheet is protected, nothing is to be written, or an exception occurs.
    ''' </summary>
    Private Function ReportByRow(ByVal s_st As StatusStrip) As Boolean
        Try
            Dim ctrRow, ctrCol, rowIdx As Integer
            Dim maxCol As Integer = 1
            Dim lstColname As New List(Of String)
            Dim lstPagCol As New List(Of String)
            Dim lstFeatCol As New List(Of String)
            Dim lstDatumCol As New List(Of String)
            Dim decimalPlaces As Integer = AppSettings.General.DecimalPlaces
            XlSheet = CType(XlBook.Sheets(SheetName), Worksheet)
            lstColname = GetColRowList(XlSheet, ExcelReport.Report(6).Row, False) 'row list for report
            lstPagCol = GetColRowList(XlSheet, ExcelReport.Report(10).Column, True) 'column list for Page No
            lstFeatCol = GetColRowList(XlSheet, ExcelReport.Report(14).Column, True) 'column list for Feature Label
            lstDatumCol = GetColRowList(XlSheet, ExcelReport.Report(15).Column, True) 'column list for Datum Label
            ' maxCol is the sheet column number of the last listed value column; for example,
            ' "E-H" gives 8. It stays 1 when the list is empty.
            If lstPagCol?.Count > 0 Then maxCol = XlSheet.Range(lstPagCol(lstPagCol.Count - 1) & 1).Column
            ' A row list with an empty entry, such as "5,6," with its trailing comma, makes the
            ' layout invalid.
            If lstColname.Count < 1 OrElse lstColname.Any(Function(x As String) x.Equals(String.Empty)) Then Return False
            If XlSheet.ProtectContents Then Return False
            If lstPagCol Is Nothing OrElse lstColname Is Nothing OrElse lstFeatCol Is Nothing OrElse lstDatumCol Is Nothing Then Return False
            ' OutputList applies the feature filter and only its result is written; lstIdx + 1
            ' numbers the written items from 1 across all pages.
            Dim lst As List(Of ClsCharacteristics) = Mdl_Functions.OutputList(myDimensions(ListIndex).ca, ExcelReport.FeatureFilter)
            If lst Is Nothing OrElse lst.Count = 0 Then Return False
            ' The starting sheet is recorded so that WriteReportPages stamps it too.
            If Not Pages.Contains(SheetName) Then Pages.Add(SheetName)
            For lstIdx As Integer = 0 To lst.Count - 1
                Dim obj As ClsCharacteristics = lst(lstIdx)
                'Write Page No
                If rowIdx <= lstColname.Count - 1 Then
                    ctrRow = CInt(lstColname(rowIdx))
                    ' The value column is chosen and the header row written only on the first row
                    ' of a page; later rows reuse ctrCol.
                    If ctrRow = CInt(lstColname(0)) Then
                        ctrCol = NextFreeColumn(ctrRow, lstPagCol)
                        ' Example: with value columns "E-H", if NextFreeColumn yields a column
                        ' past 8, report ReportNum + 1 page PageNum is created and writing
                        ' restarts at column E.
                        If ctrCol > maxCol OrElse ctrCol > MaxColumnIndex Then
                            CreateReportSheet(XlBook, ReportNum + 1, PageNum)
                            ctrCol = XlSheet.Range(lstPagCol(0) & ctrRow).Column
                        End If
                        'Write header row
                        If Not HeaderRowReport(ctrCol) Then Return False
                    End If
                End If
                ' Example: rows "10-12" and five characteristics put items 1 to 3 on rows 10 to
                ' 12. Item 4 then resets to row 10 on page PageNum + 1, and item 5 goes to row 11,
                ' all in column ctrCol.
                If rowIdx > lstColname.Count - 1 Then
                    rowIdx = 0 : ctrRow = CInt(lstColname(rowIdx))
                    CreateReportSheet(XlBook, ReportNum, PageNum + 1)
                    'Write header row
                    If Not HeaderRowReport(ctrCol) Then Return False
                End If
                With ExcelReport
                    ' Descriptive cells are written only when empty, so text already in the sheet
                    ' is kept; the result cells of Report(10), (11) and (12) are always
                    ' overwritten.
                    If .Report(1).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(1).Column) & ctrRow), Range)
                        ' With CloseInLoop set, the label goes through GetFeat instead of being
                        ' written as DisplayID.
                        If XlRng.Value Is Nothing Then XlRng.Value = IIf(CloseInLoop = True, GetFeat(obj.DisplayID), obj.DisplayID)
                    End If

                    If .Report(0).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(0).Column) & ctrRow), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = lstIdx + 1
                    End If

                    If .Report(2).Use = True Then
                        If PcdFontInstalled Then
                            CType(XlSheet.Range(.Report(2).Column & ctrRow), Range).Font.Name = "PCDGDTICO"
                            XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(2).Column) & ctrRow), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = Mdl_Functions.GetSymbol(obj.DimType)
                        End If
                    End If

                    If .Report(3).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(3).Column) & ctrRow), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.Unit
                    End If

                    If .Report(4).Use = True Then
                        ' Date and time belong to the run, so they go into the run's column on
                        ' their fixed rows, once per page at its first row.
                        If ctrRow = CInt(lstColname(0)) Then
                            XlRng = CType(XlSheet.Cells(.Report(4).Row, ctrCol), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.StrDate
                        End If
                    End If

                    If .Report(5).Use = True Then
                        If ctrRow = CInt(lstColname(0)) Then
                            XlRng = CType(XlSheet.Cells(.Report(5).Row, ctrCol), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.StrTime
                        End If
                    End If

                    If .Report(7).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(7).Column) & ctrRow), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.NOM
                    End If

                    If .Report(8).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(8).Column) & ctrRow), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.UTOL
                    End If

                    If .Report(9).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(9).Column) & ctrRow), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.LTOL
                    End If

                    If .Report(10).Use = True Then
                        ' The measured value sits where the characteristic's row crosses the run's
                        ' column; skipped or unmarked characteristics get SkippedChar instead.
                        XlRng = CType(XlSheet.Cells(ctrRow, ctrCol), Range)
                        Select Case True
                            Case obj.Skipped, Not obj.Marked
                                XlRng.Value = .SkippedChar
                            Case Else
                                'Write in red and underline font if the result is not inside the limits
                                If Math.Abs(obj.UTOL) + Math.Abs(obj.LTOL) > 0 Then CellFont(XlRng, obj.MEAS, obj.NOM, obj.UTOL, obj.LTOL)
                                XlRng.Value = obj.MEAS
                        End Select
                    End If

                    If .Report(11).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(11).Column) & ctrRow), Range)
                        Select Case True
                            Case obj.Skipped, Not obj.Marked
                                XlRng.Value = .SkippedChar
                            Case Else
                                XlRng.Value = obj.DEV
                        End Select
                    End If

                    If .Report(12).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(12).Column) & ctrRow), Range)
                        Select Case True
                            Case obj.Skipped, Not obj.Marked
                                XlRng.Value = .SkippedChar
                            Case Else
                                XlRng.Value = obj.OOT
                        End Select
                    End If

                    If .Report(13).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(13).Column) & ctrRow), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.Comm
                    End If

                    If .Report(14).Use = True Then
                        'Feature 1,2,3
                        If lstFeatCol.Count > 0 Then
                            XlRng = CType(XlSheet.Range(lstFeatCol(0) & ctrRow), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Feat1
                        End If

                        If lstFeatCol.Count > 1 Then
                            XlRng = CType(XlSheet.Range(lstFeatCol(1) & ctrRow), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Feat2
                        End If

                        If lstFeatCol.Count > 2 Then
                            XlRng = CType(XlSheet.Range(lstFeatCol(2) & ctrRow), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Feat3
                        End If
                    End If

                    If .Report(15).Use = True Then
                        'Datum 1,2,3
                        If lstDatumCol.Count > 0 Then
                            XlRng = CType(XlSheet.Range(lstDatumCol(0) & ctrRow), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Datum1
                        End If

                        If lstDatumCol.Count > 1 Then
                            XlRng = CType(XlSheet.Range(lstDatumCol(1) & ctrRow), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Datum2
                        End If

                        If lstDatumCol.Count > 2 Then
                            XlRng = CType(XlSheet.Range(lstDatumCol(2) & ctrRow), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Datum3
                        End If
                    End If

                    ' Part description, amendment and number go to one fixed cell per sheet, so
                    ' each new sheet gets them once its cell is empty.
                    If .Report(16).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(16).Column) & .Report(16).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = myDimensions(ListIndex).DPartDescript
                    End If

                    If .Report(17).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(17).Column) & .Report(17).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = myDimensions(ListIndex).DPartAmendment
                    End If

                    If .Report(18).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(18).Column) & .Report(18).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = myDimensions(ListIndex).DPartNumber
                    End If

                    If .Report(19).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(19).Column) & .Report(19).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = PageNum
                    End If

                    If .Report(20).Use = True Then
                        ' The final PageNum is known only after the last item. WriteReportPages
                        ' then stamps it on every sheet in Pages, which leaves XlSheet on the last
                        ' of them.
                        If lstIdx = lst.Count - 1 Then WriteReportPages(Mdl_XlGeneral.ColumnName(.Report(20).Column), .Report(20).Row)
                    End If
                End With
                rowIdx += 1
                If ShowProgress Then UpdateProgressBar(s_st, lst.Count)
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Column layout, the transpose of ReportByRow. Each characteristic takes the next column of
    ''' the Report(6) column list, and each run takes one row from the Report(10) row list. ctrCol
    ''' holds that run row and lastCol the last listed row number. When characteristics outrun the
    ''' column list, a new page continues on the same row; when the run row passes the last listed
    ''' row, a new report starts at the first listed row. Returns False under the same conditions as
    ''' ReportByRow.
    ''' </summary>
    Private Function ReportByColumn(ByVal s_st As StatusStrip) As Boolean
        Try
            Dim lastCol As Integer
            Dim ctrCol As Integer
            Dim ctrRow As Integer = 0
            Dim colIdx As Integer = 0
            Dim rowLastColName As String = "A"
            Dim lstRowName As New List(Of String)
            Dim lstColname As New List(Of String)
            Dim lstFeatRow As New List(Of String)
            Dim lstDatumRow As New List(Of String)
            Dim decimalPlaces As Integer = AppSettings.General.DecimalPlaces
            XlSheet = CType(XlBook.Sheets(SheetName), Worksheet)
            lstColname = GetColRowList(XlSheet, ExcelReport.Report(6).Column, True) 'column list for report
            lstRowName = GetColRowList(XlSheet, ExcelReport.Report(10).Row, False) 'row list for Page No
            lstFeatRow = GetColRowList(XlSheet, ExcelReport.Report(14).Row, False) 'row list for Feature Label 
            lstDatumRow = GetColRowList(XlSheet, ExcelReport.Report(15).Row, False) 'row list for Datum Label 
            If lstColname.Count < 1 OrElse lstColname.Any(Function(x As String) x.Equals(String.Empty)) Then Return False
            If XlSheet.ProtectContents Then Return False
            If lstColname Is Nothing OrElse lstRowName Is Nothing OrElse lstFeatRow Is Nothing OrElse lstDatumRow Is Nothing Then Return False
            Dim lst As List(Of ClsCharacteristics) = Mdl_Functions.OutputList(myDimensions(ListIndex).ca, ExcelReport.FeatureFilter)
            If lst Is Nothing OrElse lst.Count = 0 Then Return False
            ' An empty Report(10) row list makes this index throw, and the Catch turns that into a
            ' False result.
            lastCol = CInt(lstRowName(lstRowName.Count - 1))
            If Not Pages.Contains(SheetName) Then Pages.Add(SheetName)
            For lstIdx As Integer = 0 To lst.Count - 1
                Dim obj As ClsCharacteristics = lst(lstIdx)
                'Write Page No
                If lstIdx = 0 Then
                    ' The free row is looked up once, from the first characteristic column, and
                    ' used for the whole run.
                    ctrCol = NextFreeRow(lstColname(0), lstRowName)
                    'Write header row
                    If Not HeaderColumnReport(ctrCol) Then Return False
                    colIdx = 0
                End If

                ' Example: rows "20-25" give lastCol 25. If NextFreeRow yields 26, report
                ' ReportNum + 1 is created and this run goes to row 20; after that ctrCol stays
                ' inside the list, so this fires at most once.
                If ctrCol > lastCol Then
                    CreateReportSheet(XlBook, ReportNum + 1, PageNum)
                    colIdx = 0 : ctrCol = CInt(lstRowName(0))
                    'Write header row
                    If Not HeaderColumnReport(ctrCol) Then Return False
                End If

                ' Example: columns "C-E" hold three characteristics per page, so the fourth one
                ' starts page PageNum + 1 in column C on the same run row.
                If colIdx > lstColname.Count - 1 Then
                    CreateReportSheet(XlBook, ReportNum, PageNum + 1)
                    'Write header row
                    If Not HeaderColumnReport(ctrCol) Then Return False
                    colIdx = 0
                End If

                rowLastColName = lstColname(colIdx)
                With ExcelReport
                    If .Report(1).Use = True Then
                        XlRng = CType(XlSheet.Range(rowLastColName & .Report(1).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = IIf(CloseInLoop = True, GetFeat(obj.DisplayID), obj.DisplayID)
                    End If

                    If .Report(0).Use = True Then
                        XlRng = CType(XlSheet.Range(rowLastColName & .Report(0).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = lstIdx + 1
                    End If

                    If .Report(2).Use = True Then
                        If PcdFontInstalled Then
                            CType(XlSheet.Range(rowLastColName & .Report(2).Row), Range).Font.Name = "PCDGDTICO"
                            XlRng = CType(XlSheet.Range(rowLastColName & .Report(2).Row), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = Mdl_Functions.GetSymbol(obj.DimType)
                        End If
                    End If

                    If .Report(3).Use = True Then
                        XlRng = CType(XlSheet.Range(rowLastColName & .Report(3).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.Unit
                    End If

                    If .Report(4).Use = True Then
                        ' Date and time go into their fixed column on the run's row. Unlike
                        ' ReportByRow, this is tried for every item, but only an empty cell is
                        ' written.
                        XlRng = CType(XlSheet.Range(.Report(4).Column & ctrCol), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.StrDate
                    End If

                    If .Report(5).Use = True Then
                        XlRng = CType(XlSheet.Range(.Report(5).Column & ctrCol), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.StrTime
                    End If

                    If .Report(7).Use = True Then
                        XlRng = CType(XlSheet.Range(rowLastColName & .Report(7).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.NOM
                    End If

                    If .Report(8).Use = True Then
                        XlRng = CType(XlSheet.Range(rowLastColName & .Report(8).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.UTOL
                    End If

                    If .Report(9).Use = True Then
                        XlRng = CType(XlSheet.Range(rowLastColName & .Report(9).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.LTOL
                    End If

                    If .Report(10).Use = True Then
                        ' Cells accepts the column letter directly, so the value lands at the run
                        ' row and the characteristic's column.
                        XlRng = CType(XlSheet.Cells(ctrCol, rowLastColName), Range)
                        Select Case True
                            Case obj.Skipped, Not obj.Marked
                                XlRng.Value = .SkippedChar
                            Case Else
                                'Write in red and underline font if the result is not inside the limits
                                If Math.Abs(obj.UTOL) + Math.Abs(obj.LTOL) > 0 Then CellFont(XlRng, obj.MEAS, obj.NOM, obj.UTOL, obj.LTOL)
                                XlRng.Value = obj.MEAS
                        End Select
                    End If

                    If .Report(11).Use = True Then
                        XlRng = CType(XlSheet.Range(rowLastColName & .Report(11).Row), Range)
                        Select Case True
                            Case obj.Skipped, Not obj.Marked
                                XlRng.Value = .SkippedChar
                            Case Else
                                XlRng.Value = obj.DEV
                        End Select
                    End If

                    If .Report(12).Use = True Then
                        XlRng = CType(XlSheet.Range(rowLastColName & .Report(12).Row), Range)
                        Select Case True
                            Case obj.Skipped, Not obj.Marked
                                XlRng.Value = .SkippedChar
                            Case Else
                                XlRng.Value = obj.OOT
                        End Select
                    End If

                    If .Report(13).Use = True Then
                        XlRng = CType(XlSheet.Range(rowLastColName & .Report(13).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = obj.Comm
                    End If

                    If .Report(14).Use = True Then
                        'Feature 1,2,3
                        If lstFeatRow.Count > 0 Then
                            XlRng = CType(XlSheet.Range(rowLastColName & lstFeatRow(0)), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Feat1
                        End If

                        If lstFeatRow.Count > 1 Then
                            XlRng = CType(XlSheet.Range(rowLastColName & lstFeatRow(1)), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Feat2
                        End If

                        If lstFeatRow.Count > 2 Then
                            XlRng = CType(XlSheet.Range(rowLastColName & lstFeatRow(2)), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Feat3
                        End If
                    End If

                    If .Report(15).Use = True Then
                        'Datum 1,2,3
                        If lstDatumRow.Count > 0 Then
                            XlRng = CType(XlSheet.Range(rowLastColName & lstDatumRow(0)), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Datum1
                        End If

                        If lstDatumRow.Count > 1 Then
                            XlRng = CType(XlSheet.Range(rowLastColName & lstDatumRow(1)), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Datum2
                        End If

                        If lstDatumRow.Count > 2 Then
                            XlRng = CType(XlSheet.Range(rowLastColName & lstDatumRow(2)), Range)
                            If XlRng.Value Is Nothing Then XlRng.Value = obj.Datum3
                        End If
                    End If

                    If .Report(16).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(16).Column) & .Report(16).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = myDimensions(ListIndex).DPartDescript
                    End If

                    If .Report(17).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(17).Column) & .Report(17).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = myDimensions(ListIndex).DPartAmendment
                    End If

                    If .Report(18).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(18).Column) & .Report(18).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = myDimensions(ListIndex).DPartNumber
                    End If

                    If .Report(19).Use = True Then
                        XlRng = CType(XlSheet.Range(Mdl_XlGeneral.ColumnName(.Report(19).Column) & .Report(19).Row), Range)
                        If XlRng.Value Is Nothing Then XlRng.Value = PageNum
                    End If

                    If .Report(20).Use = True Then
                        If lstIdx = lst.Count - 1 Then WriteReportPages(Mdl_XlGeneral.ColumnName(.Report(20).Column), .Report(20).Row)
                    End If
                End With
                colIdx += 1
                If ShowProgress Then UpdateProgressBar(s_st, lst.Count)
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Marks a result outside its tolerance by making the cell red and underlined. The deviation
    ''' meas - nom is compared with uTol and lTol as signed limits, so the lower tolerance is
    ''' expected to be negative. Example: nom 10, uTol 0.1, lTol -0.1 and meas 10.15 give 0.15 &gt;
    ''' 0.1, which is marked; meas 9.95 gives -0.05, which is not.
    ''' </summary>
    Private Sub CellFont(ByRef cell As Range, meas As Double, nom As Double, uTol As Double, lTol As Double)
        Dim resultat As Double = meas - nom
        If resultat > uTol OrElse resultat < lTol Then
            cell.Font.Color = Drawing.Color.Red
            cell.Font.Underline = True
        End If
    End Sub
    ''' <summary>
    ''' Returns False only when adding or naming the sheet throws; an existing master sheet is left
    ''' as it is. The added sheet is blank, so copies made from it carry no template content.
    ''' </summary>
    Private Function MasterSheetExists(wb As Workbook) As Boolean
        Try
            'Add master sheet if is not exists
            If Not SheetExists(wb, MasterSheet) Then
                XlSheet = wb.Worksheets.Add
                XlSheet.Name = MasterSheet
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Deletes every sheet except the master (names compared case-insensitively) and saves under a
    ''' new "_ID_" timestamped name from NewWbName. XlBook then refers to the new file, and the file
    ''' it was opened from is not overwritten. Only the template remains, so the next WriteIDSheet
    ''' pass rebuilds the ID sheet and the report restarts at report 1 page 1.
    ''' </summary>
    Private Function XlSaveAs(wb As Workbook, xFile As String) As Boolean
        Try
            For Each sht As Worksheet In wb.Sheets
                If Not sht.Name.ToUpper = MasterSheet.ToUpper Then sht.Delete()
            Next
            XlBook.SaveAs(NewWbName(xFile, False))
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Turns the master sheet into report 1 page 1 by renaming it and setting SheetName to match,
    ''' then saves the book under a new timestamped name, so the report loops start on that sheet.
    ''' </summary>
    Private Function SaveSecondXlFile(xlFile As String) As Boolean
        Try
            XlSheet = CType(XlBook.Worksheets(MasterSheet), Worksheet)
            Dim reportName As String = LangString("Excel_ReportName")
            SheetName = $"{reportName}_1.1"
            XlSheet.Name = SheetName
            XlBook.SaveAs(NewWbName(xlFile, True))
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Builds a file name in the same folder from the base name plus the suffix
    ''' "_&lt;date&gt;_&lt;time&gt;&lt;extension&gt;", with "_ID" inserted first when secondXl is
    ''' False. Only the suffix, which holds the colons of the invariant long time pattern HH:mm:ss,
    ''' is passed to CleanFilename with "_" as the replacement argument; the folder and base name
    ''' are used as given.
    ''' </summary>
    Private Function NewWbName(xFile As String, Optional secondXl As Boolean = False) As String
        Dim folder As String = Path.GetDirectoryName(xFile)
        Dim xlFileName As String = Path.GetFileNameWithoutExtension(xFile)
        Dim extension As String = Path.GetExtension(xFile)
        If secondXl = True Then
            Return $"{Path.Combine(folder, xlFileName)}{mdl_functions.CleanFilename($"_{GetDate(Now)}_{Now.ToString(CultureInfo.InvariantCulture.DateTimeFormat.LongTimePattern)}{extension}", "_")}"
        Else
            Return $"{Path.Combine(folder, xlFileName)}{mdl_functions.CleanFilename($"_ID_{GetDate(Now)}_{Now.ToString(CultureInfo.InvariantCulture.DateTimeFormat.LongTimePattern)}{extension}", "_")}"
        End If
    End Function

    ''' <summary>
    ''' Makes "&lt;report name&gt;_&lt;repNum&gt;.&lt;num&gt;" the current sheet. A missing sheet is
    ''' copied from the master; an existing one is reused as it stands, so only its empty cells and
    ''' result cells get written. ReportNum, PageNum, SheetName, XlSheet and Pages are all updated,
    ''' which is how the report loops move on to the new sheet. Returns False on an exception.
    ''' </summary>
    Private Function CreateReportSheet(wb As Workbook, repNum As Integer, num As Integer) As Boolean
        Try
            Dim reportName As String = LangString("Excel_ReportName")
            SheetName = $"{reportName}_{repNum}.{num}"
            If Not SheetExists(wb, SheetName) Then
                XlSheet = CType(wb.Worksheets(MasterSheet), Worksheet)
                ' Copy with only the After argument places the copy after the last sheet, so the
                ' copy is then wb.Sheets(wb.Sheets.Count) and is renamed there.
                XlSheet.Copy(Type.Missing, wb.Sheets(wb.Sheets.Count))
                CType(wb.Sheets(wb.Sheets.Count), Worksheet).Name = SheetName
            End If
            ReportNum = repNum : PageNum = num
            XlSheet = CType(XlBook.Sheets(SheetName), Worksheet)
            If Not Pages.Contains(SheetName) Then Pages.Add(SheetName)
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Splits each sheet name at "_" and "."; a name with exactly three parts whose first part
    ''' matches the localized report name (using Like) counts as a report sheet, and its second part
    ''' is the report number. Example: sheets "&lt;report&gt;_2.1" and "&lt;report&gt;_3.4" give
    ''' maxNum 3, so SheetName becomes "&lt;report&gt;_3.1", page 1 of that report. With no match,
    ''' SheetName is returned unchanged; an exception, such as a non-numeric second part, returns
    ''' Nothing.
    ''' </summary>
    Private Function LastReportSheet(wb As Workbook) As String
        Try
            Dim reportName As String = LangString("Excel_ReportName")
            Dim lstSheetName As New List(Of List(Of String))
            Dim Xsplit As New List(Of String)
            Dim maxNum As Integer = 0
            For Each Xsheet In wb.Sheets
                Xsplit = CType(Xsheet, Worksheet).Name.ToString.Split("_"c, "."c).ToList
                If Xsplit(0) Like reportName AndAlso Xsplit.Count = 3 Then
                    lstSheetName.Add(Xsplit)
                    If CInt(Xsplit(1)) > maxNum Then maxNum = CInt(Xsplit(1))
                End If
            Next
            If maxNum > 0 Then
                ReportNum = maxNum
                SheetName = $"{reportName}_{maxNum}.1"
            End If
            Return SheetName
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Expands a list spec such as "B,D-F" or "2-4,7" into single column names or row numbers.
    ''' Items are split at commas, and an item with a hyphen is a range whose end may be "*",
    ''' meaning MaxColumnName or MaxRowIndex. Column ranges are resolved to column numbers through
    ''' row-1 cells, and each number goes back through Mdl_XlGeneral.ColumnName, so "D-F" yields
    ''' three entries. Row ranges need both ends to parse as integers, or the item adds nothing. A
    ''' Nothing spec gives an empty list, and an exception returns the entries gathered so far.
    ''' </summary>
    Private Function GetColRowList(ws As Worksheet, searchStr As String, isColumn As Boolean) As List(Of String)
        Const Xlok As Boolean = True
        Dim lst As New List(Of String)
        Try
            Dim lstString As New List(Of String)
            If searchStr Is Nothing Then Return lst
            lstString = searchStr.Split(","c).ToList
            For Each itm As String In lstString
                If itm.Contains("-".ToArray()) = Xlok Then
                    Dim firstItm As String = itm.Substring(0, itm.IndexOf("-".ToArray))
                    Dim lastItm As String = itm.Substring(itm.IndexOf("-".ToArray) + 1)
                    If isColumn = Xlok Then
                        If lastItm.Equals("*") Then lastItm = MaxColumnName
                        Dim intFirst As Integer = ws.Range(Mdl_XlGeneral.ColumnName(firstItm) & "1").Column
                        Dim intLast As Integer = ws.Range(Mdl_XlGeneral.ColumnName(lastItm) & "1").Column
                        For i As Integer = intFirst To intLast
                            lst.Add(Mdl_XlGeneral.ColumnName(i.ToString))
                        Next
                    Else
                        ' Example: "5-*" with a MaxRowIndex of 40 gives rows 5 to 40.
                        If lastItm.Equals("*") Then lastItm = MaxRowIndex.ToString()
                        If Integer.TryParse(firstItm, Nothing) AndAlso Integer.TryParse(lastItm, Nothing) Then
                            For i As Integer = CType(firstItm, Integer) To CType(lastItm, Integer)
                                lst.Add(i.ToString)
                            Next
                        End If
                    End If
                Else
                    If isColumn = Xlok Then
                        lst.Add(Mdl_XlGeneral.ColumnName(itm))
                    Else
                        lst.Add(itm)
                    End If
                End If
            Next
            Return lst
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return lst
    End Function
    ''' <summary>
    ''' Stamps the current PageNum into the given cell of every sheet in Pages where that cell is
    ''' empty, so each page shows the same total; with Pages empty, only the current sheet gets 1.
    ''' It moves XlSheet and XlRng as it goes and leaves them on the last sheet in Pages.
    ''' </summary>
    Private Sub WriteReportPages(column As String, row As String)
        'Pagnum if we run report in a loop
        If Pages.Count > 0 Then
            For p As Integer = 0 To Pages.Count - 1
                XlSheet = CType(XlBook.Sheets(Pages(p)), Worksheet)
                XlRng = CType(XlSheet.Range(column & row), Range)
                If XlRng.Value Is Nothing Then XlRng.Value = PageNum
            Next
        Else
            XlRng = CType(XlSheet.Range(column & row), Range)
            If XlRng.Value Is Nothing Then XlRng.Value = 1
        End If
    End Sub

End Module
