Imports System.ComponentModel
Imports Microsoft.Office.Interop.Excel
Imports VelviLin.XlGlobal
Imports VelviLin.Global

Namespace Interop
''' <summary>
''' Copies or reopens an Excel report template, fills it with the values of every used
''' characteristic and saves it, all from within the two-argument constructor, which leaves the
''' resulting export in XlsData. CreateExcelDataXD2 prepares the workbook and sheet, then hands the
''' report-range list to ReportByRow or ReportByColumn according to the ExcelColumnFormat setting.
''' Both layouts first call GetObjects, which fills the private two-dimensional arrays shaped as one
''' column (row layout) or one row (column layout), so each array can be assigned to a whole Excel
''' range in one call. The chosen sheet is held in the shared XlSheet reference that every write
''' helper reads, and the shared Excel references are released in a Finally block on every path.
''' </summary>
Public Class ClsXlDesign2
    ''' <summary>
    ''' Highest characteristic index (count minus one), set in GetObjects and used as the upper
    ''' bound of every value array.
    ''' </summary>
    Private cnt As Integer
    ''' <summary>
    ''' Both limits are read from the copy path, and the export only proceeds when both are
    ''' positive.
    ''' </summary>
    Private maxRowIndex As Integer
    Private maxColumnIndex As Integer
    Private ReadOnly statStrip As StatusStrip
    ''' <summary>
    ''' Characteristics taken from Mdl_Declarations.UsedCharList at construction; their order
    ''' decides the order of rows or columns in the sheet.
    ''' </summary>
    Private ReadOnly outputChars As List(Of Characteristic)
    ''' <summary>
    ''' Read once per instance, so a settings change takes effect only for the next export.
    ''' </summary>
    Private ReadOnly showProgress As Boolean = AppSettings.Advanced.ShowProgress
    ''' <summary>
    ''' One array per report field, each sized in GetObjects to n×1 for the row layout or 1×n for
    ''' the column layout, where n is the characteristic count.
    ''' </summary>
    Private oCnt(,) As Object
    Private oID(,) As Object
    Private oAxis(,) As Object
    Private oSymbol(,) As Object
    Private oUnit(,) As Object
    Private oDate(,) As Object
    Private oTime(,) As Object
    Private oNOM(,) As Object
    Private oUTOL(,) As Object
    Private oLTOL(,) As Object
    Private oMEAS(,) As Object
    Private oDEV(,) As Object
    Private oOOT(,) As Object
    Private oBon(,) As Object
    Private oCom(,) As Object
    Private oFeat1(,) As Object
    Private oFeat2(,) As Object
    Private oFeat3(,) As Object
    Private oDatum1(,) As Object
    Private oDatum2(,) As Object
    Private oDatum3(,) As Object
    ''' <summary>
    ''' Part description, amendment and number are single values, so these stay 1×1 arrays written
    ''' to one cell.
    ''' </summary>
    Private oPartDesc(0, 0) As Object
    Private oPartAmen(0, 0) As Object
    Private oPartNumb(0, 0) As Object

    Private _XlsData As XlExport

    ''' <summary>
    ''' Holds the export returned by CreateExcelDataXD2, with Error, Success, Copy and UsedSheet
    ''' filled as far as the run got.
    ''' </summary>
    Public Property XlsData As XlExport
        Get
            Return _XlsData
        End Get
        Set
            _XlsData = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves XlsData as Nothing and touches no Excel objects.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal export As XlExport, ByVal s_St As StatusStrip)
        ' Clears the shared Excel references so nothing from an earlier run is reused before
        ' GetExcelObject is called.
        XlApp = Nothing : XlBooks = Nothing : XlBook = Nothing : XlSheets = Nothing : XlSheet = Nothing : XlRng = Nothing
        statStrip = s_St : outputChars = Mdl_Declarations.UsedCharList
        ' The whole export runs here; callers read the outcome from XlsData.
        XlsData = CreateExcelDataXD2(export)
    End Sub

    ''' <summary>
    ''' Updates and returns the same export object it received. Early Returns still pass through
    ''' Finally, so events are switched back on and Excel is released on every path.
    ''' </summary>
    Private Function CreateExcelDataXD2(ByVal export As XlExport) As XlExport
        Dim ret As Boolean = True
        Try
            If GetExcelObject() IsNot Nothing Then
                maxRowIndex = GetXlMaxRowIndex(export.Copy) : maxColumnIndex = GetXlMaxColumnIndex(export.Copy)
                If maxRowIndex > 0 AndAlso maxColumnIndex > 0 Then
                    ' Excel events stay off while the sheet is written and are turned back on in
                    ' Finally.
                    XlBooks = XlApp.Workbooks : XlsEvents(False)
                    ' A second export goes through SaveSecondXlFile and returns at once if that
                    ' reports failure; otherwise the template is copied, the copy is opened and
                    ' the master sheet is selected or created.
                    Select Case export.IsSecond
                        Case True
                            If SaveSecondXlFile(export, export.MasterSheet, False) Then
                            Else
                                Return export
                            End If
                        Case Else
                            If CopyXD2File(export) Then
                                XlBook = XlApp.Workbooks.Open(export.Copy)
                                If XlBook IsNot Nothing Then SetReportSheet(XlBook, export.MasterSheet)
                            End If
                    End Select
                    ' If neither branch left a workbook in XlBook, nothing is written and export
                    ' comes back with Success unchanged.
                    If XlBook IsNot Nothing Then
                        If showProgress Then UpdateProgressBar(statStrip, 50)
                        ' The layout methods read this list by position: 0 counter, 1 ID, 2 axis,
                        ' 3 symbol, 4 unit, 5 date, 6 time, 7 start cell, 8 to 10 nominal and
                        ' tolerances, 11 to 13 measured, deviation and out-of-tolerance, 14 bonus,
                        ' 15 comment, 16 features, 17 datums, 18 to 20 part details.
                        Dim xlRptArray As BindingList(Of ReportRange) = export.XlReportRange(ExcelReport)
                        ' A non-Nothing Error stops the run before any value is written.
                        export.Error = export.EvaluateErrorString(xlRptArray)
                        If export.Error Is Nothing Then
                            Select Case AppSettings.EXCEL.ExcelColumnFormat
                                Case True
                                    export.Success = ReportByColumn(xlRptArray)
                                Case Else
                                    export.Success = ReportByRow(xlRptArray)
                            End Select
                            export.UsedSheet = XlSheet.Name
                            Select Case export.Success
                                Case True
                                    ' Copy is replaced by the workbook's full path before saving,
                                    ' so XlsData points at the file that was actually written.
                                    export.Copy = XlBook.FullName : XlBook.Save()
                                    DirectCast(XlBook, _Workbook).Close()
                                    ' Excel is quit when no workbooks remain, and also when
                                    ' XlBooks is Nothing, because the null-conditional comparison
                                    ' is then not True.
                                    If Not (XlBooks?.Count > 0) Then XlApp.Quit()
                                Case False
                                    ' Close(True) passes SaveChanges as True, so whatever was
                                    ' written before the failure is kept in the file.
                                    DirectCast(XlBook, _Workbook).Close(True)
                            End Select
                        Else
                            Return export
                        End If
                    End If
                End If
            End If
        Catch exc As Exception
            ' Errors stop the progress bar and are reported; export is still returned, in whatever
            ' state it had reached.
            StopProgressBar(statStrip)
            exc.WriteErrorMessage(True, "CreateExcelDataXD2", MessageBoxIcon.Error)
        Finally
            XlsEvents(True) : ReleaseExcel(True)
        End Try
        Return export
    End Function

    ''' <summary>
    ''' Copies the template at export.File over export.Copy and reports whether the copy now exists.
    ''' When the template is missing or both paths are the same string, no copy is made and the
    ''' result comes from XlFileExists on the copy and master sheet. Any exception is reported and
    ''' yields False.
    ''' </summary>
    Private Function CopyXD2File(ByVal export As XlExport) As Boolean
        Try
            If (IO.File.Exists(export.File) AndAlso Not export.File.Equals(export.Copy)) Then
                IO.File.Copy(export.File, export.Copy, True)
            Else
                Return XlFileExists(export.Copy, export.MasterSheet)
            End If
            Return IO.File.Exists(export.Copy)
        Catch ioExc As UnauthorizedAccessException
            ioExc.WriteErrorMessage(True, "CopyXD2File", MessageBoxIcon.Error)
        Catch exc As Exception
            exc.WriteErrorMessage(True, "CopyXD2File", MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Uses the named sheet if the workbook has it, otherwise adds a new one; either way the result
    ''' becomes the shared XlSheet that every later write targets.
    ''' </summary>
    Private Sub SetReportSheet(ByVal wb As Workbook, ByVal sheet As String)
        Try
            If SheetExists(wb, sheet) Then XlSheet = CType(wb.Worksheets.Item(sheet), Worksheet) Else XlSheet = CType(wb.Worksheets.Add(), Worksheet)
            ' Renaming changes nothing on an existing sheet and gives an added sheet the master
            ' name.
            XlSheet.Name = sheet
        Catch exc As Exception
            exc.WriteErrorMessage(True, "SetReportSheet", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a vertical block from sRow to eRow in one column; obj must have eRow - sRow + 1 rows
    ''' and one column. The block is written only when its first cell is empty, so template content
    ''' already at the start cell leaves the whole block untouched.
    ''' </summary>
    Private Sub SetColumnRange(ByVal columnName As String, ByVal sRow As Integer, ByVal eRow As Integer, ByVal obj As Object)
        Try
            If XlSheet(String.Format("{0}{1}", columnName, sRow)).Value2 Is Nothing Then
                XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", columnName, sRow, columnName, eRow))
                XlRng.Value = obj
            End If
        Catch exc As Exception
            exc.WriteErrorMessage(True, "SetColumnRange", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Horizontal counterpart: writes obj across one row from startColLetter to endColLetter, only
    ''' when row is positive and the first cell is empty. With equal letters it fills a single cell,
    ''' as the part details use it.
    ''' </summary>
    Private Sub SetRowRange(ByVal row As Integer, ByVal startColLetter As String, ByVal endColLetter As String, ByVal obj As Object)
        Try
            If row > 0 Then
                If XlSheet(String.Format("{0}{1}", startColLetter, row)).Value2 Is Nothing Then
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", startColLetter, row, endColLetter, row))
                    XlRng.Value = obj
                End If
            End If
        Catch exc As Exception
            exc.WriteErrorMessage(True, "SetRowRange", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' columnType True builds 1×n arrays for the column layout, False builds n×1 arrays for the row
    ''' layout. For three characteristics in row layout cnt is 2, so each array is New Object(2, 0)
    ''' and item i lands at (i, 0); in column layout it lands at (0, i).
    ''' </summary>
    Private Function GetObjects(ByVal report As BindingList(Of ReportRange), ByVal columnType As Boolean) As Boolean
        Try
            cnt = outputChars.Count - 1
            Dim ly As Integer = If(columnType = True, 0, cnt)
            Dim lx As Integer = If(columnType = True, cnt, 0)
            'create sets
            oCnt = New Object(ly, lx) {}
            oID = New Object(ly, lx) {}
            oAxis = New Object(ly, lx) {}
            oSymbol = New Object(ly, lx) {}
            oUnit = New Object(ly, lx) {}
            oDate = New Object(ly, lx) {}
            oTime = New Object(ly, lx) {}
            oNOM = New Object(ly, lx) {}
            oUTOL = New Object(ly, lx) {}
            oLTOL = New Object(ly, lx) {}
            oMEAS = New Object(ly, lx) {}
            oDEV = New Object(ly, lx) {}
            oOOT = New Object(ly, lx) {}
            oBon = New Object(ly, lx) {}
            oCom = New Object(ly, lx) {}
            oFeat1 = New Object(ly, lx) {}
            oFeat2 = New Object(ly, lx) {}
            oFeat3 = New Object(ly, lx) {}
            oDatum1 = New Object(ly, lx) {}
            oDatum2 = New Object(ly, lx) {}
            oDatum3 = New Object(ly, lx) {}
            oPartDesc = New Object(0, 0) {} : oPartAmen = New Object(0, 0) {} : oPartNumb = New Object(0, 0) {}
            For i As Integer = 0 To cnt
                ly = If(columnType = True, 0, i) : lx = If(columnType = True, i, 0)
                ' The counter is 1-based. Fields with no mapped cell get 0 for numeric ones or
                ' Nothing for text; those values never reach the sheet because the layout methods
                ' check the same Cells before writing.
                oCnt(ly, lx) = If(report(0).Cells IsNot Nothing, i + 1, 0)
                oID(ly, lx) = If(report(1).Cells IsNot Nothing, outputChars(i).DisplayID, Nothing)
                oAxis(ly, lx) = If(report(2).Cells IsNot Nothing, outputChars(i).AxLetter, Nothing)
                oSymbol(ly, lx) = If(report(3).Cells IsNot Nothing, outputChars(i).Symbol, Nothing)
                oUnit(ly, lx) = If(report(4).Cells IsNot Nothing, outputChars(i).Unit, Nothing)
                oNOM(ly, lx) = If(report(8).Cells IsNot Nothing, outputChars(i).NOM, 0)
                oUTOL(ly, lx) = If(report(9).Cells IsNot Nothing, outputChars(i).UTOL, 0)
                oLTOL(ly, lx) = If(report(10).Cells IsNot Nothing, outputChars(i).LTOL, 0)
                oBon(ly, lx) = If(report(14).Cells IsNot Nothing, outputChars(i).BONUS, 0)
                oCom(ly, lx) = If(report(15).Cells IsNot Nothing, outputChars(i).Comm, Nothing)
                ' Skipped characteristics, and any not marked, show ExcelReport.SkippedChar in the
                ' measured, deviation and out-of-tolerance fields instead of numbers.
                If outputChars(i).Skipped = True OrElse outputChars(i).Marked = False Then
                    oMEAS(ly, lx) = If(report(11).Cells IsNot Nothing, ExcelReport.SkippedChar, Nothing)
                    oDEV(ly, lx) = If(report(12).Cells IsNot Nothing, ExcelReport.SkippedChar, Nothing)
                    oOOT(ly, lx) = If(report(13).Cells IsNot Nothing, ExcelReport.SkippedChar, Nothing)
                Else
                    oMEAS(ly, lx) = If(report(11).Cells IsNot Nothing, outputChars(i).MEAS, 0)
                    oDEV(ly, lx) = If(report(12).Cells IsNot Nothing, outputChars(i).DEV, 0)
                    oOOT(ly, lx) = If(report(13).Cells IsNot Nothing, outputChars(i).OOT, 0)
                End If
                ' All three feature values depend on the single range at index 16 and all three
                ' datums on index 17; how many of them reach the sheet depends on how many cells
                ' those ranges hold.
                oFeat1(ly, lx) = If(report(16).Cells IsNot Nothing, outputChars(i).Feat1, Nothing)
                oFeat2(ly, lx) = If(report(16).Cells IsNot Nothing, outputChars(i).Feat2, Nothing)
                oFeat3(ly, lx) = If(report(16).Cells IsNot Nothing, outputChars(i).Feat3, Nothing)
                oDatum1(ly, lx) = If(report(17).Cells IsNot Nothing, outputChars(i).Datum1, Nothing)
                oDatum2(ly, lx) = If(report(17).Cells IsNot Nothing, outputChars(i).Datum2, Nothing)
                oDatum3(ly, lx) = If(report(17).Cells IsNot Nothing, outputChars(i).Datum3, Nothing)
                If showProgress Then UpdateProgressBar(statStrip, outputChars.Count)
            Next
            ' Date, time and part details are taken once, not per characteristic, and are gated by
            ' the Use flags of ExcelReport.Report rather than by mapped cells. Date and time come
            ' from the first characteristic, so with an empty list the call raises here and the
            ' method returns False.
            Dim col As BindingList(Of Excel_Report) = ExcelReport.Report
            oDate(0, 0) = If(col(5).Use = True, outputChars(0).StrDate, Nothing)
            oTime(0, 0) = If(col(6).Use = True, outputChars(0).StrTime, Nothing)
            ' Part details come from the AllDimensions entry at ListIndex.
            oPartDesc(0, 0) = If(col(18).Use, AllDimensions(ListIndex).DPartDescript, Nothing)
            oPartAmen(0, 0) = If(col(19).Use, AllDimensions(ListIndex).DPartAmendment, Nothing)
            oPartNumb(0, 0) = If(col(20).Use, AllDimensions(ListIndex).DPartNumber, Nothing)
            Return True
        Catch exc As Exception
            exc.WriteErrorMessage(True, "GetObjects", MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes each field as a vertical block starting at the row of the start cell at index 7, one
    ''' row per characteristic. Returns False if the arrays could not be built or anything raises.
    ''' </summary>
    Private Function ReportByRow(ByVal report As BindingList(Of ReportRange)) As Boolean
        Dim ret As Boolean = True
        Try
            Dim reportLimits As BindingList(Of ReportRange) = ImportantOutputProperties(report)
            Dim repRange As ReportRange = report(7)
            If GetObjects(report, False) = False Then Return False
            'connect to master report
            Dim sRow As Integer = repRange.Cells(0).Row
            ' Example: start row 10 with 4 characteristics gives eRow 13, so a field mapped to
            ' column C fills C10:C13.
            Dim eRow As Integer = sRow + outputChars.Count - 1
            ' Takes the smallest positive column number among the important output cells and hands
            ' it to HeaderReport and RecolorRange. Min raises on an empty sequence, which ends in
            ' the catch and returns False.
            Dim headerRow As Integer = (From x In reportLimits Where x.Cells IsNot Nothing
                                        From i In x.Cells Where i.Column > 0 Select i.Column).Min()
            HeaderReport(False, headerRow)
            repRange = report(0) 'cnt
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oCnt)
            repRange = report(1)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oID)
            repRange = report(2)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oAxis)
            repRange = report(3)
            ' Symbols are written directly, not through SetColumnRange, so an occupied start cell
            ' is overwritten; the named font is applied only when PcdFontInstalled is set.
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells(0).Column > 0 Then
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", repRange.Cells(0).ColLetter, sRow, repRange.Cells(0).ColLetter, eRow))
                    If PcdFontInstalled Then XlRng.Font.Name = "Pcdmis"
                    XlRng.Value = oSymbol
                End If
            End If
            repRange = report(4)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oUnit)
            ' When date and time are combined, both go into the first cell of range 5 as "date
            ' time" and range 6 is ignored; otherwise each goes to its own cell through
            ' WriteDateTime, provided that cell has a column letter and a positive row.
            Select Case New CombineDateAndTime(report, True).Combine
                Case True
                    Dim cell As ReportCell = report(5).Cells(0)
                    XlRng = XlSheet(String.Format("{0}{1}", cell.ColLetter, cell.Row))
                    XlRng.Value = String.Format("{0} {1}", outputChars(0).StrDate, outputChars(0).StrTime)
                Case False
                    repRange = report(5)
                    If repRange.Cells IsNot Nothing Then
                        If Not repRange.Cells(0).ColLetter Is Nothing AndAlso repRange.Cells(0).Row > 0 Then
                            XlRng = XlSheet(String.Concat(repRange.Cells(0).ColLetter, repRange.Cells(0).Row))
                            WriteDateTime(XlRng, outputChars(0).StrDate, Nothing)
                        End If
                    End If
                    repRange = report(6)
                    If repRange.Cells IsNot Nothing Then
                        If Not repRange.Cells(0).ColLetter Is Nothing AndAlso repRange.Cells(0).Row > 0 Then
                            XlRng = XlSheet(String.Concat(repRange.Cells(0).ColLetter, repRange.Cells(0).Row))
                            WriteDateTime(XlRng, outputChars(0).StrTime, Nothing)
                        End If
                    End If
            End Select
            repRange = report(8)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oNOM)
            repRange = report(9)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oUTOL)
            repRange = report(10)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oLTOL)
            repRange = report(11)
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells(0).Column > 0 Then
                    SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oMEAS)
                    ' Recoloring is keyed by the start row and the smallest column, and only runs
                    ' when the measured column is mapped.
                    RecolorRange(New Dictionary(Of Integer, Integer) From {{sRow, headerRow}}, outputChars, False)
                End If
            End If
            repRange = report(12)
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells(0).Column > 0 Then
                    SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oDEV)
                End If
            End If
            repRange = report(13)
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells(0).Column > 0 Then
                    SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oOOT)
                End If
            End If
            repRange = report(14)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oBon)
            repRange = report(15)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oCom)
            repRange = report(16)
            If repRange.Cells IsNot Nothing Then
                ' Feature columns are filled in order; a second or third one is written only if
                ' the range lists that many cells, so further values are dropped.
                If repRange.Cells.Count > 0 Then
                    SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oFeat1)
                    If repRange.Cells.Count > 1 Then
                        SetColumnRange(repRange.Cells(1).ColLetter, sRow, eRow, oFeat2)
                        If repRange.Cells.Count > 2 Then
                            SetColumnRange(repRange.Cells(2).ColLetter, sRow, eRow, oFeat3)
                        End If
                    End If
                End If
            End If
            repRange = report(17)
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells.Count > 0 Then
                    SetColumnRange(repRange.Cells(0).ColLetter, sRow, eRow, oDatum1)
                    If repRange.Cells.Count > 1 Then
                        SetColumnRange(repRange.Cells(1).ColLetter, sRow, eRow, oDatum2)
                        If repRange.Cells.Count > 2 Then
                            SetColumnRange(repRange.Cells(2).ColLetter, sRow, eRow, oDatum3)
                        End If
                    End If
                End If
            End If
            ' Part details fill a single cell at their own mapped position, independent of sRow,
            ' and still only when that cell is empty.
            repRange = report(18)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, repRange.Cells(0).Row, repRange.Cells(0).Row, oPartDesc)
            repRange = report(19)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, repRange.Cells(0).Row, repRange.Cells(0).Row, oPartAmen)
            repRange = report(20)
            If repRange.Cells IsNot Nothing Then SetColumnRange(repRange.Cells(0).ColLetter, repRange.Cells(0).Row, repRange.Cells(0).Row, oPartNumb)
            If showProgress Then UpdateProgressBar(statStrip, outputChars.Count)
            Return True
        Catch exc As Exception
            exc.WriteErrorMessage(True, "ReportByRow", MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Column layout: each field becomes a horizontal block on its mapped row, starting at the
    ''' column of the start cell at index 7 and extending one column per characteristic.
    ''' </summary>
    Private Function ReportByColumn(ByVal report As BindingList(Of ReportRange)) As Boolean
        Dim ret As Boolean = True
        Try
            Dim reportLimits As BindingList(Of ReportRange) = ImportantOutputProperties(report)
            Dim repRange As ReportRange = report(7)
            If GetObjects(report, True) = False Then Return False
            'connect to master report
            Dim sColumn As Integer = repRange.Cells(0).Column : Dim sColName As String = repRange.Cells(0).ColLetter
            ' The end letter comes from ColumnName applied to the last column number; for example
            ' start column 5 with 3 characteristics passes "7".
            Dim eColName As String = ColumnName((repRange.Cells(0).Column + outputChars.Count - 1).ToString())
            ' Smallest positive row among the important output cells, passed to HeaderReport; with
            ' no such cells Min raises and the method returns False.
            Dim headerColumn As Integer = (From x In reportLimits Where x.Cells IsNot Nothing
                                           From i In x.Cells Where i.Row > 0 Select i.Row).Min()
            HeaderReport(False, headerColumn)
            repRange = report(0) 'cnt
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, sColName, eColName, oCnt)
            repRange = report(1)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, sColName, eColName, oID)
            repRange = report(2)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, sColName, eColName, oAxis)
            repRange = report(3)
            ' Symbols, measured, deviation and out-of-tolerance rows are assigned directly, so
            ' unlike SetRowRange they overwrite an occupied first cell.
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells(0).Row > 0 Then
                    Dim ind As Integer = repRange.Cells(0).Row
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", sColName, ind, eColName, ind))
                    If PcdFontInstalled Then XlRng.Font.Name = "Pcdmis"
                    XlRng.Value = oSymbol
                End If
            End If
            repRange = report(4)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, sColName, eColName, oUnit)
            Dim xlExp As New XlExport : xlExp.XlReportCell(report)
            ' Same date and time rule as the row layout: one combined cell at range 5, or separate
            ' cells for ranges 5 and 6.
            Select Case New CombineDateAndTime(report, True).Combine
                Case True
                    Dim cell As ReportCell = report(5).Cells(0)
                    XlRng = XlSheet(String.Concat(cell.ColLetter, cell.Row))
                    XlRng.Value = String.Format("{0} {1}", outputChars(0).StrDate, outputChars(0).StrTime)
                Case False
                    repRange = report(5)
                    If repRange.Cells IsNot Nothing Then
                        If Not repRange.Cells(0).ColLetter Is Nothing AndAlso repRange.Cells(0).Row > 0 Then
                            XlRng = XlSheet(String.Concat(repRange.Cells(0).ColLetter, repRange.Cells(0).Row))
                            WriteDateTime(XlRng, outputChars(0).StrDate, Nothing)
                        End If
                    End If
                    repRange = report(6)
                    If repRange.Cells IsNot Nothing Then
                        If Not repRange.Cells(0).ColLetter Is Nothing AndAlso repRange.Cells(0).Row > 0 Then
                            XlRng = XlSheet(String.Concat(repRange.Cells(0).ColLetter, repRange.Cells(0).Row))
                            WriteDateTime(XlRng, outputChars(0).StrTime, Nothing)
                        End If
                    End If
            End Select
            repRange = report(8)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, sColName, eColName, oNOM)
            repRange = report(9)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, sColName, eColName, oUTOL)
            repRange = report(10)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, sColName, eColName, oLTOL)
            repRange = report(11)
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells(0).Row > 0 Then
                    Dim ind As Integer = repRange.Cells(0).Row
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", sColName, ind, eColName, ind))
                    XlRng.Value = oMEAS
                    ' Recoloring is keyed by the measured row and the start column number, and
                    ' runs only when that row is mapped.
                    RecolorRange(New Dictionary(Of Integer, Integer) From {{ind, sColumn}}, outputChars, True)
                End If
            End If
            repRange = report(12)
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells(0).Row > 0 Then
                    Dim ind As Integer = repRange.Cells(0).Row
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", sColName, ind, eColName, ind))
                    XlRng.Value = oDEV
                End If
            End If
            repRange = report(13)
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells(0).Row > 0 Then
                    Dim ind As Integer = repRange.Cells(0).Row
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", sColName, ind, eColName, ind))
                    XlRng.Value = oOOT
                End If
            End If
            repRange = report(14)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, sColName, eColName, oBon)
            repRange = report(15)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, sColName, eColName, oCom)
            ' Each feature and datum cell supplies its own row, while all of them share the same
            ' start and end columns.
            repRange = report(16)
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells.Count > 0 Then
                    SetRowRange(repRange.Cells(0).Row, sColName, eColName, oFeat1)
                    If repRange.Cells.Count > 1 Then
                        SetRowRange(repRange.Cells(1).Row, sColName, eColName, oFeat2)
                        If repRange.Cells.Count > 2 Then
                            SetRowRange(repRange.Cells(2).Row, sColName, eColName, oFeat3)
                        End If
                    End If
                End If
            End If
            repRange = report(17)
            If repRange.Cells IsNot Nothing Then
                If repRange.Cells.Count > 0 Then
                    SetRowRange(repRange.Cells(0).Row, sColName, eColName, oDatum1)
                    If repRange.Cells.Count > 1 Then
                        SetRowRange(repRange.Cells(1).Row, sColName, eColName, oDatum2)
                        If repRange.Cells.Count > 2 Then
                            SetRowRange(repRange.Cells(2).Row, sColName, eColName, oDatum3)
                        End If
                    End If
                End If
            End If
            repRange = report(18)
            ' A start and end letter that are equal make SetRowRange fill just the one mapped
            ' cell.
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, repRange.Cells(0).ColLetter, repRange.Cells(0).ColLetter, oPartDesc)
            repRange = report(19)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, repRange.Cells(0).ColLetter, repRange.Cells(0).ColLetter, oPartAmen)
            repRange = report(20)
            If repRange.Cells IsNot Nothing Then SetRowRange(repRange.Cells(0).Row, repRange.Cells(0).ColLetter, repRange.Cells(0).ColLetter, oPartNumb)
            Return True
        Catch exc As Exception
            exc.WriteErrorMessage(True, "ReportByColumn", MessageBoxIcon.Error)
        End Try
        Return False
    End Function

End Class
End Namespace
