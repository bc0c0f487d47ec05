Imports System.ComponentModel
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic.CompilerServices

Namespace Interop
''' <summary>
''' Holds the whole Excel write for one measurement in module-level state. CreateExcelDataXD1
''' prepares the workbook and sheet, then hands off to ReportByRow or ReportByColumn. Each of those
''' first has GetObjects fill the o* arrays from outputChars and then writes those arrays into the
''' ranges that the report layout defines. Because every member shares these fields and the global
''' Xl* objects, calls must stay sequential and GetObjects must run before any array is written.
''' </summary>
Friend Module Mdl_XlDesign1

#Region "Declarations"

    ''' <summary>
    ''' Last index of outputChars, set by GetObjects; it is -1 when the list is empty, so the fill
    ''' loop then does not run.
    ''' </summary>
    Private cnt As Integer
    Private ShowProgress As Boolean
    ''' <summary>
    ''' Status strip and progress flag are copied at the start of CreateExcelDataXD1 so that
    ''' GetObjects can update progress without receiving them as parameters.
    ''' </summary>
    Private StatStrip As StatusStrip
    ''' <summary>
    ''' Snapshot of UsedCharList taken per export; its order defines the order of every exported
    ''' array and of the rows or columns written.
    ''' </summary>
    Private outputChars As List(Of Characteristic)

    'Export values
    Private oCnt(,) As Object,
        oID(,) As Object,
        oAxis(,) As Object,
        oSymbol(,) As Object,
        oUnit(,) As Object,
        oDate(,) As Object,
        oTime(,) As Object,
        oNOM(,) As Object,
        oUTOL(,) As Object,
        oLTOL(,) As Object,
        oMEAS(,) As Object,
        oDEV(,) As Object,
        oOOT(,) As Object,
        oBon(,) As Object,
        oCom(,) As Object,
        oFeat(,) As Object,
        oDatum(,) As Object,
        oPartDesc(0, 0) As Object,
        oPartAmen(0, 0) As Object,
        oPartNumb(0, 0) As Object

#End Region

    ''' <summary>
    ''' Runs one export and always returns the same export object. Success is set only by the report
    ''' writers, and Error is set only by EvaluateErrorString. An early exit for a missing Excel, a
    ''' failed second-file save, an open or read-only workbook, or a report error leaves Success
    ''' unchanged. The Finally block runs on every path, so Excel events are restored and the COM
    ''' objects are released even after an early Return.
    ''' </summary>
    Public Function CreateExcelDataXD1(export As XlGlobal.XlExport, s_St As StatusStrip) As XlGlobal.XlExport

        '   Export characteristics to Ms Excel file
        Dim success = True

        Try
            '   Set fields to default values
            XlApp = Nothing
            XlBooks = Nothing
            XlBook = Nothing
            XlSheets = Nothing
            XlSheet = Nothing
            XlRng = Nothing

            ' These must be set before the report writers run, because GetObjects reads StatStrip,
            ' outputChars and ShowProgress from the module fields rather than from parameters.
            StatStrip = s_St
            outputChars = UsedCharList
            ShowProgress = AppSettings.Advanced.ShowProgress

            '   Check if Excel is not installed or open >>> exit sub
            If GetExcelObject() Is Nothing Then Exit Try
            ' GetExcelObject is expected to have filled XlApp; when it returns Nothing, Exit Try
            ' skips straight to Finally and nothing is written.
            XlBooks = XlApp.Workbooks

            '   Write events
            XlsEvents(False)

            ' An empty sheet name falls back to "UC-Sheet1", so the sheet lookup and creation
            ' below always have a name to work with.
            If String.IsNullOrEmpty(export.UsedSheet) Then export.UsedSheet = "UC-Sheet1"

            ' Second reports go to the master sheet through SaveSecondXlFile; a False result
            ' returns at once and leaves the export unchanged apart from the cleanup in Finally.
            Select Case export.IsSecond
                Case True
                    '   Try to save to master sheet of second report 
                    If Not SaveSecondXlFile(export, export.MasterSheet, True) Then Return export
                Case Else
                    '   Check no changes can be lost - update global status FileWasOpen
                    If XlFileExists(export.File, export.UsedSheet) AndAlso Not IsBookOpen(export.File) Then
                        ' Both returns leave XlBook untouched, and the Finally block still
                        ' releases Excel.
                        If FileWasOpen AndAlso IsBookOpenEx(export.File) Then Return export
                        '   If file can be opened (not read-only), check history and reset table
                        If Not CanOpenWb(export.File) Then Return export
                    End If

                    '   If the workbook is available, make sure the sheet exists
                    If XlBook IsNot Nothing Then
                        '   First check then add new sheet
                        If Not SheetExists(XlBook, export.UsedSheet) Then
                            ' Worksheets.Add returns an Object under interop, so it is cast before
                            ' renaming; the new sheet takes the requested name.
                            XlSheet = CType(XlBook.Worksheets.Add, Worksheet)
                            XlSheet.Name = export.UsedSheet
                        End If
                        ' Fetching the sheet by name covers both cases, the sheet that already
                        ' existed and the one just added, so XlSheet always points at the target
                        ' sheet afterwards.
                        XlSheet = CType(XlBook.Sheets(export.UsedSheet), Worksheet)
                    End If
            End Select

            If XlBook IsNot Nothing Then

                ' Clearing MeasNumber means that CanWriteRange and HeaderReport only see the
                ' numbering built by the report writer for this run.
                MeasNumber = Nothing

                '   Progress
                If ShowProgress Then UpdateProgressBar(s_St, 50)

                ' The report list is indexed by position: 0 count, 1 ID, 2 axis, 3 symbol, 4 unit,
                ' 5 date, 6 time, 7 start anchor, 8 to 10 nominal and tolerances, 11 to 13
                ' measured, deviation and out-of-tolerance, 14 bonus, 15 comment, 18 to 20 part
                ' data.
                Dim report = export.XlReportRange(ExcelReport)
                export.Error = export.EvaluateErrorString(report)
                If export.Error IsNot Nothing Then Return export

                '   All data to export
                Select Case AppSettings.EXCEL.ExcelColumnFormat
                    ' The column format setting chooses the orientation: True lays characteristics
                    ' across columns, False lays them down rows. export.Number picks which
                    ' inspection slot is written, and 0 means the next free one.
                    Case True _
                        : export.Success = ReportByColumn(export.Number, report)
                    Case Else _
                        : export.Success = ReportByRow(export.Number, report)
                End Select

                Select Case export.Success
                    Case True
                        XlBook.Save()

                        '   Quit Excel and clean up variables
                        XlBook.Close()
                        ' XlBooks?.Count yields Nothing when XlBooks is Nothing, and the If then
                        ' treats the condition as False; Quit therefore runs only when the
                        ' collection exists and no workbook is left open.
                        If Not XlBooks?.Count > 0 Then XlApp.Quit()
                    Case Else : XlBook.Close(False)
                End Select
            End If

        Catch ex As Exception
            StopProgressBar(s_St)
            ex.WriteErrorMessage(True, "CreateExcelDataXD1", MessageBoxIcon.Hand)
        Finally
            ' Events are turned back on here, which pairs with the XlsEvents(False) call above
            ' whatever path left the Try.
            XlsEvents(True)
            ReleaseExcel(True)
        End Try
        Return export
    End Function

    ''' <summary>
    ''' Fills the module arrays for one export and returns False after reporting any exception. In
    ''' row layout each array is (cnt, 0), one Excel column; in column layout it is (0, cnt), one
    ''' Excel row. Range.Value only accepts an array whose shape matches the target range. Example:
    ''' with 3 characteristics, row layout gives 3×1 arrays and column layout gives 1×3 arrays.
    ''' </summary>
    Private Function GetObjects(columnType As Boolean, report As BindingList(Of XlGlobal.ReportRange)) As Boolean
        Try
            '   File always existing - Report >>> Export values
            cnt = outputChars.Count - 1
            Dim n = If(columnType, 0, cnt)
            Dim m = If(columnType, cnt, 0)
            ReDim oCnt(n, m)
            ReDim oID(n, m)
            ReDim oAxis(n, m)
            ReDim oSymbol(n, m)
            ReDim oUnit(n, m)
            ReDim oDate(n, m)
            ReDim oTime(n, m)
            ReDim oNOM(n, m)
            ReDim oUTOL(n, m)
            ReDim oLTOL(n, m)
            ReDim oMEAS(n, m)
            ReDim oDEV(n, m)
            ReDim oOOT(n, m)
            ReDim oBon(n, m)
            ReDim oCom(n, m)
            ReDim oFeat(n, m)
            ReDim oDatum(n, m)

            ReDim oPartDesc(0, 0)
            ReDim oPartAmen(0, 0)
            ReDim oPartNumb(0, 0)

            ' n and m are recomputed per item so that the same index i lands in the row dimension
            ' or the column dimension depending on the layout.
            For i = 0 To cnt
                n = If(columnType, 0, i)
                m = If(columnType, i, 0)
                ' VB's If() evaluates only the chosen branch, so a property is read only when its
                ' report entry has cells; otherwise the slot stays Nothing and Excel receives an
                ' empty cell.
                oCnt(n, m) = If(report(0).Cells IsNot Nothing, i + 1, Nothing)
                oID(n, m) = If(report(1).Cells IsNot Nothing, outputChars.Item(i).DisplayID, Nothing)
                oAxis(n, m) = If(report(2).Cells IsNot Nothing, outputChars.Item(i).AxLetter, Nothing)
                oSymbol(n, m) = If(report(3).Cells IsNot Nothing, outputChars.Item(i).Symbol, Nothing)
                oUnit(n, m) = If(report(4).Cells IsNot Nothing, outputChars.Item(i).Unit, Nothing)
                oNOM(n, m) = If(report(8).Cells IsNot Nothing, outputChars.Item(i).NOM, Nothing)
                oUTOL(n, m) = If(report(9).Cells IsNot Nothing, outputChars.Item(i).UTOL, Nothing)
                oLTOL(n, m) = If(report(10).Cells IsNot Nothing, outputChars.Item(i).LTOL, Nothing)
                oBon(n, m) = If(report(14).Cells IsNot Nothing, outputChars.Item(i).BONUS, Nothing)
                oCom(n, m) = If(report(15).Cells IsNot Nothing, outputChars.Item(i).Comm, Nothing)

                ' Skipped or unmarked characteristics still take their slot, so the alignment with
                ' the IDs is kept, but measured, deviation and out-of-tolerance show
                ' ExcelReport.SkippedChar instead of values.
                If outputChars.Item(i).Skipped OrElse Not outputChars.Item(i).Marked Then
                    oMEAS(n, m) = If(report(11).Cells IsNot Nothing, ExcelReport.SkippedChar, Nothing)
                    oDEV(n, m) = If(report(12).Cells IsNot Nothing, ExcelReport.SkippedChar, Nothing)
                    oOOT(n, m) = If(report(13).Cells IsNot Nothing, ExcelReport.SkippedChar, Nothing)
                Else
                    oMEAS(n, m) = If(report(11).Cells IsNot Nothing, outputChars.Item(i).MEAS, Nothing)
                    oDEV(n, m) = If(report(12).Cells IsNot Nothing, outputChars.Item(i).DEV, Nothing)
                    oOOT(n, m) = If(report(13).Cells IsNot Nothing, outputChars.Item(i).OOT, Nothing)
                End If
                '   Progress
                If ShowProgress Then UpdateProgressBar(StatStrip, outputChars.Count)
            Next i
            ' Date, time and part data are single values taken from the first characteristic and
            ' from AllDimensions(ListIndex). They are chosen by the Use flags of
            ' ExcelReport.Report rather than by the cells of the passed report list.
            With ExcelReport.Report
                oDate(0, 0) = If(.Item(5).Use, outputChars.Item(0).StrDate, Nothing)
                oTime(0, 0) = If(.Item(6).Use, outputChars.Item(0).StrTime, Nothing)

                oPartDesc(0, 0) = If(.Item(18).Use, AllDimensions(ListIndex).DPartDescript, Nothing)
                oPartAmen(0, 0) = If(.Item(19).Use, AllDimensions(ListIndex).DPartAmendment, Nothing)
                oPartNumb(0, 0) = If(.Item(20).Use, AllDimensions(ListIndex).DPartNumber, Nothing)
            End With
            Return True
        Catch ex As Exception
            ex.WriteErrorMessage(True, "GetObjects", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Compares the IDs already in the sheet against the characteristics being exported. It fails,
    ''' after showing a warning, when any characteristic's DisplayID is missing from the sheet list
    ''' or when oID holds more entries than the sheet list, or when the IDs stand in another order:
    ''' sheet IDs A,B,C against characteristics A,C,D fail on D, and C,B,A against A,B,C fail too.
    ''' </summary>
    Private Function IdSequenceEqual(lstXlID As List(Of String)) As Boolean
        Try
            '   Check for deleted characteristics
            Dim idsWb = oID.Cast(Of Object).Select(Function(s) CType(s, String)).ToList
            ' DisplayID.Equals is an ordinal, case-sensitive comparison, so "a1" and "A1" count as
            ' different IDs.
            Dim idsDb = (From x In outputChars.ToList Where Not lstXlID.Any(Function(t) x.DisplayID.Equals(t))).ToList

            If idsDb.Count > 0 _
            Or idsWb.Count > lstXlID.Count _
            Or Not outputChars.Select(Function(x) x.DisplayID).SequenceEqual(lstXlID) Then
                Dim msg = LangString("Msg_WrongSequence", False)
                ' The throwaway TopMost form serves as the owner so the warning is not hidden
                ' behind the Excel window.
                ShowOnTop(msg, FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Return True
        Catch ex As Exception
            ex.WriteErrorMessage(True, "IdSequenceEqual", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes obj into the vertical range columnName sRow:eRow, for example "C10:C14", but only
    ''' when the first cell is empty. Reference columns such as nominal or units are therefore
    ''' written once and left alone on later inspections. Errors are reported and swallowed, so the
    ''' caller carries on with the next column.
    ''' </summary>
    Private Sub SetColumnRange(columnName As String, sRow As Integer, eRow As Integer, obj As Object)
        Try
            If XlSheet(String.Format("{0}{1}", columnName, sRow)).Value2 Is Nothing Then
                XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", columnName, sRow, columnName, eRow))
                XlRng.Value = obj
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "SetColumnRange", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Horizontal counterpart of SetColumnRange. A row of 0 or less means the item has no place in
    ''' the layout, and an occupied first cell means data already exists; either way nothing is
    ''' written.
    ''' </summary>
    Private Sub SetRowRange(row As Integer, startColLetter As String, endColLetter As String, obj As Object)

        Try
            If row > 0 _
            AndAlso XlSheet(String.Format("{0}{1}", startColLetter, row)).Value2 Is Nothing Then
                XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", startColLetter, row, endColLetter, row))
                XlRng.Value = obj
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "SetRowRange", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Probes the first measurement cell of the target slot: (Offs0, SCol) for column layout and
    ''' (SRow, Offs0) for row layout. If the cell is occupied, FormSetNumber is shown and anything
    ''' but OK cancels the write. Both writers read MeasNumber.Offs0 again after this returns, so
    ''' the slot chosen here is the one that gets written.
    ''' </summary>
    Public Function CanWriteRange(isColumnType As Boolean) As Boolean
        Dim rc = True
        Try
            If isColumnType Then
                XlRng = CType(XlSheet.Cells(MeasNumber.Offs0, MeasNumber.SCol), Range)
            Else
                XlRng = CType(XlSheet.Cells(MeasNumber.SRow, MeasNumber.Offs0), Range)
            End If

            If XlRng.Value IsNot Nothing Then
                With New FormSetNumber
                    If .ShowDialog <> DialogResult.OK Then rc = False
                    .Dispose()
                End With
            End If
            Return rc
        Catch ex As Exception
            ex.WriteErrorMessage(True, "CanWriteRange", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Row layout: characteristics run down from the anchor row of report(7), and each inspection
    ''' fills a block of xn columns to the right. The order is ID check, slot choice, overwrite
    ''' confirmation, header, reference columns, measured values, date/time and part data. Any False
    ''' return stops the export before anything is saved.
    ''' </summary>
    Private Function ReportByRow(n As Integer, report As BindingList(Of XlGlobal.ReportRange)) As Boolean

        Try
            Dim points = ImportantOutputProperties(report)
            Dim row As XlGlobal.ReportRange
            Dim offs0 As Integer,
                offset As Integer
            Dim colIdx0 As Integer,
                xlColumn As String

            '   Get objects depend on option >>> Objects() OR ObjectsWB()
            If Not GetObjects(False, report) Then Return False

            ' xn is the number of report items that own cells, which is the width of one
            ' inspection's block. It is used to step from one numbered inspection to the next.
            Dim xn = points.Where(Function(x) x.Cells IsNot Nothing AndAlso x.Cells.Count > 0).Count
            '   Get first and last row of measure report
            Dim startRow = report(7).Cells(0).Row
            ' Example: anchor row 10 with 5 characteristics gives rows 10 to 14, one per
            ' characteristic in list order.
            Dim lastRow = startRow + outputChars.Count - 1

            '   Prepare report range equivalent
            Dim fromCol = (
                From x In points Where x.Cells IsNot Nothing
                From i In x.Cells
                Where i.Column > 0 Select i.Column).Min

            '   Check if sequence of row IDs is still equal ---------------
            row = report(1)
            ' An existing ID column must hold every exported ID in order. An empty one, for
            ' instance a column just inserted, is filled with the current IDs instead of being
            ' compared.
            If row.Cells IsNot Nothing AndAlso row.Cells(0).Column > 0 Then

                XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", row.Cells(0).ColLetter, startRow, row.Cells(0).ColLetter, lastRow))
                ' Value2 of a multi-cell range is a 1-based Object(,); Cast flattens it in
                ' row-major order, which for a single column is simply top to bottom. A single
                ' characteristic gives a one-cell range, whose Value2 is the bare value.
                Dim lstXlID = If(TryCast(XlRng.Value2, Object(,)), New Object(,) {{XlRng.Value2}}).Cast(Of Object).Select(Function(s) CType(s, String)).ToList
                '   This avoids writing empty column when it was just inserted with a new vc
                Dim hasContents = (From v As String In lstXlID Where v IsNot Nothing).Any
                If hasContents Then
                    If Not IdSequenceEqual(lstXlID) Then Return False
                Else
                    SetColumnRange(row.Cells(0).ColLetter, startRow, lastRow, oID)
                End If
            End If

            '   ------------------------------------------------------------------------
            '   Idx   Column   Excel Columns  Object column     
            '    0       1          0             +0     
            '    1       3          1             +0     
            '    2       5          2             +2     
            '    3       7          3             +0     
            '    4       9          4             +2  
            '    5      11          5             +2  
            '    
            '   In excel 0-based indexing: Col # = Index: 0 = XLcolumn1
            '                                             1 = XLcolumn2 etc.
            '   `````````````````````````````````````````````````````````````````````
            '   Get A) row number to begin at column   OR   B) column number to begin at row
            '   xn = number of columns per inspections 
            '   offs0 = row/column at which the measurement printout starts (insert) 
            '           If the incoming parameter number is 0 (not defined) then 
            '               insert at first ffree row/column
            '           If the incoming parameter number is not equal 0 then 
            '               allow it if xn repeats fits that defined number 
            '       >>> column type: exclude A and Bon! 
            '   `````````````````````````````````````````````````````````````````````
            Select Case n
                ' With no number given, the anchor row is scanned from the first block column to
                ' the last used column; the first empty cell becomes the slot. If none is empty,
                ' offs0 stays 0.
                Case 0
                    '   Add new inspection in next free column                                
                    colIdx0 = GetXlMaxColumnIndex(XlBook.Name)
                    For i = fromCol To colIdx0
                        XlRng = CType(XlSheet.Cells(startRow, i), Range)
                        If XlRng.Value Is Nothing Then
                            offs0 = XlRng.Column
                            Exit For
                        End If
                    Next
                ' offs0 = fromCol + (n - 1) * xn. Example: fromCol 5, xn 3, n 2 gives 5 + 3 =
                ' column 8, the start of the second block.
                Case Else
                    '   Overwrite measurements
                    offs0 = n * xn + fromCol - xn
            End Select

            ' CanWriteRange and HeaderReport read this shared object, and FormSetNumber may change
            ' its Offs0, so it has to exist before either of them is called.
            MeasNumber = New ClsMeasNum With {.SRow = startRow, .SCol = fromCol, .Item = fromCol,
                                          .CurNum = n, .NewNum = n, .Offs0 = offs0, .Offset = xn,
                                        .ColType = False}
            '   Is it sure that MEAS column values will be overwritten
            If Not CanWriteRange(False) Then Return False
            '   This number is written to 
            offs0 = MeasNumber.Offs0 ' << Measure report >> for this process
            HeaderReport(False, offs0)

            row = report(0)
            If row.Cells IsNot Nothing Then
                ' Count, axis and unit are written through SetColumnRange, so they only fill
                ' columns that are still empty.
                SetColumnRange(row.Cells(0).ColLetter, startRow, lastRow, oCnt)
            End If
            row = report(2)
            If row.Cells IsNot Nothing Then
                SetColumnRange(row.Cells(0).ColLetter, startRow, lastRow, oAxis)
            End If
            row = report(3)
            ' The symbol column is written only when it is mapped to a real column and its first
            ' cell is empty. The font is switched before the value is set so the symbols render in
            ' the installed symbol font.
            If row.Cells IsNot Nothing _
            AndAlso row.Cells(0).Column > 0 _
            AndAlso XlSheet(String.Format("{0}{1}", row.Cells(0).ColLetter, startRow)).Value Is Nothing Then
                XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", row.Cells(0).ColLetter, startRow, row.Cells(0).ColLetter, lastRow))
                If PcdFontInstalled Then XlRng.Font.Name = "Pcdmis"
                XlRng.Value = oSymbol
            End If
            row = report(4)
            If row.Cells IsNot Nothing Then
                SetColumnRange(row.Cells(0).ColLetter, startRow, lastRow, oUnit)
            End If

            offset = offs0
            ' Column letter of the slot start; the date and time cells are placed in this column,
            ' on the rows that the template gives for them.
            xlColumn = ColumnName(offset.ToString)

            ' Each measurement item keeps its position relative to the block: offset = offs0 +
            ' templateColumn - fromCol. Example: fromCol 5, MEAS template column 6, offs0 8 gives
            ' column 9.
            row = report(11)
            If row.Cells IsNot Nothing Then
                '   Column offset
                Dim colOffs = row.Cells(0).Column
                '   Write columns with these column offset
                If colOffs > 0 Then
                    '   Column offset: col/row - 1
                    offset = offs0 + colOffs - fromCol
                    XlRng = XlSheet.Range(XlSheet.Cells(startRow, offset), XlSheet.Cells(lastRow, offset))
                    XlRng.Value = oMEAS

                    ' Recoloring starts at the first measured cell and walks outputChars, so it
                    ' relies on the values having just been written in the same order.
                    RecolorRange(New Dictionary(Of Integer, Integer) From {{startRow, offset}}, outputChars, False)
                End If
            End If
            row = report(12)
            If row.Cells IsNot Nothing Then
                '   Column offset
                Dim colOffs = row.Cells(0).Column
                '   Write columns with these column offset
                If colOffs > 0 Then
                    '   Column offset: col/row - 1
                    offset = offs0 + colOffs - fromCol
                    XlRng = XlSheet.Range(XlSheet.Cells(startRow, offset), XlSheet.Cells(lastRow, offset))
                    XlRng.Value = oDEV
                End If
            End If
            row = report(13)
            If row.Cells IsNot Nothing Then
                '   Column offset
                Dim colOffs = row.Cells(0).Column
                '   Write columns with these column offset
                If colOffs > 0 Then
                    '   Column offset: col/row - 1
                    offset = offs0 + colOffs - fromCol
                    XlRng = XlSheet.Range(XlSheet.Cells(startRow, offset), XlSheet.Cells(lastRow, offset))
                    XlRng.Value = oOOT
                End If
            End If

            ' When date and time are combined, one cell on the date row receives "date time";
            ' otherwise each goes to its own row through WriteDateTime.
            Dim combine = New XlGlobal.CombineDateAndTime(report, False).Combine
            If combine Then
                Dim cell = report(5).Cells(0)
                XlRng = XlSheet(String.Format("{0}{1}", xlColumn, cell.Row))
                XlRng.Value = String.Format("{0} {1}", outputChars.Item(0).StrDate, outputChars.Item(0).StrTime)
            Else
                row = report(5)
                If row.Cells IsNot Nothing AndAlso row.Cells(0).Row > 0 Then
                    '   Write date value
                    XlRng = XlSheet(String.Format("{0}{1}", xlColumn, row.Cells(0).Row))
                    WriteDateTime(XlRng, outputChars.Item(0).StrDate, Nothing)
                End If
                row = report(6)
                If row.Cells IsNot Nothing AndAlso row.Cells(0).Row > 0 Then
                    '   Write time string
                    XlRng = XlSheet(String.Format("{0}{1}", xlColumn, row.Cells(0).Row))
                    WriteDateTime(XlRng, outputChars.Item(0).StrTime, Nothing)
                End If
            End If

            ' Nominal, tolerances, bonus and comment are shared reference columns, so
            ' SetColumnRange writes them only if they are still empty.
            row = report(8)
            If row.Cells IsNot Nothing Then SetColumnRange(row.Cells(0).ColLetter, startRow, lastRow, oNOM)
            row = report(9)
            If row.Cells IsNot Nothing Then SetColumnRange(row.Cells(0).ColLetter, startRow, lastRow, oUTOL)
            row = report(10)
            If row.Cells IsNot Nothing Then SetColumnRange(row.Cells(0).ColLetter, startRow, lastRow, oLTOL)
            row = report(14)
            If row.Cells IsNot Nothing Then SetColumnRange(row.Cells(0).ColLetter, startRow, lastRow, oBon)
            row = report(15)
            If row.Cells IsNot Nothing Then SetColumnRange(row.Cells(0).ColLetter, startRow, lastRow, oCom)

            ' Part data are single cells: start and end row are the same, and the 1×1 arrays fill
            ' exactly one cell.
            row = report(18)
            If row.Cells IsNot Nothing Then SetColumnRange(row.Cells(0).ColLetter, row.Cells(0).Row, row.Cells(0).Row, oPartDesc)
            row = report(19)
            If row.Cells IsNot Nothing Then SetColumnRange(row.Cells(0).ColLetter, row.Cells(0).Row, row.Cells(0).Row, oPartAmen)
            row = report(20)
            If row.Cells IsNot Nothing Then SetColumnRange(row.Cells(0).ColLetter, row.Cells(0).Row, row.Cells(0).Row, oPartNumb)

            Return True
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ReportByRow", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Column layout: the transpose of ReportByRow. Characteristics run across from the anchor
    ''' column of report(7), and each inspection fills a block of xn rows downward. Row numbers take
    ''' the place of columns in the slot choice, in the offsets and in the overwrite probe.
    ''' </summary>
    Private Function ReportByColumn(n As Integer, report As BindingList(Of XlGlobal.ReportRange)) As Boolean

        Try
            Dim points = ImportantOutputProperties(report)
            Dim col As XlGlobal.ReportRange
            Dim offs0 As Integer,
                offset As Integer
            Dim rowIdx0 As Integer

            '   Get objects depend on option >>> Objects() OR ObjectsWB()
            col = report(7)
            ' Without a valid anchor column there is no place to lay out the characteristics, so
            ' the export stops before any array is built.
            If col.Cells(0).Column <= 0 Then Return False
            If Not GetObjects(True, report) Then Return False

            Dim startCol = col.Cells(0).Column
            Dim xn = points.Where(Function(x) x.Cells IsNot Nothing AndAlso x.Cells.Count > 0).Count

            Dim startColLetter = col.Cells(0).ColLetter
            Dim endColLetter As String,
                startRow As Integer
            '   Get last row of measure report
            Dim lastCol = startCol + outputChars.Count - 1
            ' lastCol is the last characteristic column, for example anchor 3 with 4
            ' characteristics gives columns 3 to 6. It is converted to a letter for the A1-style
            ' range strings.
            endColLetter = ColumnName(lastCol.ToString)

            '   Prepare report range equivalent
            Dim fromRow = (
                From x In points Where x.Cells IsNot Nothing
                From i In x.Cells
                Where i.Row > 0 Select i.Row).Min

            '   Check if sequence of row IDs is still equal ---------------
            col = report(1)
            ' The ID row spans the same columns as the characteristics; the compare-or-fill rule
            ' is the same as in ReportByRow.
            If col.Cells IsNot Nothing Then
                Dim row = col.Cells(0).Row
                XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", startColLetter, row, endColLetter, row))
                Dim lstXlID = If(TryCast(XlRng.Value2, Object(,)), New Object(,) {{XlRng.Value2}}).Cast(Of Object).Select(Function(s) CType(s, String)).ToList
                '   This avoids writing empty column when it was just inserted with a new vc
                Dim hasContents = (From v As String In lstXlID Where v IsNot Nothing).Any
                If hasContents Then
                    If Not IdSequenceEqual(lstXlID) Then Return False
                Else
                    SetRowRange(row, startColLetter, endColLetter, oID)
                End If
            End If

            '    Report                                Interop.Excel
            '   Idx   Column   Excel Columns  Object column     
            '    0       1          0             +0     
            '    1       3          1             +0     
            '    2       5          2             +2     
            '    3       7          3             +0     
            '    4       9          4             +2  
            '    5      11          5             +2  
            '   In excel 0-based indexing: Row # = Index: 0 = Xlrow1
            '                                             1 = Xlrow2 etc.
            '   `````````````````````````````````````````````````````````````````````
            '   Get A) column number to begin at row   OR   B) row number to begin at column
            '   xn = number of columns per inspections 
            '   offs0 = row/column at which the measurement printout starts (insert) 
            '           If the incoming parameter number is 0 (not defined) then 
            '               insert at first ffree row/column
            '           If the incoming parameter number is not equal 0 then 
            '               allow it if xn repeats fits that defined number 
            '       >>> column type: exclude A and Bon! 
            '   `````````````````````````````````````````````````````````````````````
            Select Case n
                Case 0
                    '   Add new inspection in next free row                                
                    rowIdx0 = GetXlMaxRowIndex(XlBook.Name)
                    ' With no number given, the anchor column is scanned downward from the first
                    ' block row; the first empty cell's row becomes the slot, and offs0 stays 0 if
                    ' none is found.
                    For i = fromRow To rowIdx0
                        XlRng = CType(XlSheet.Cells(i, startCol), Range)
                        If XlRng.Value Is Nothing Then
                            offs0 = XlRng.Row
                            Exit For
                        End If
                    Next
                ' offs0 = fromRow + (n - 1) * xn. Example: fromRow 4, xn 3, n 3 gives row 10.
                Case Else
                    '   Overwrite measurements
                    offs0 = n * xn + fromRow - xn
            End Select

            ' In this layout SRow holds fromRow and SCol holds the anchor column, so CanWriteRange
            ' probes cell (Offs0, startCol).
            MeasNumber = New ClsMeasNum With {.SRow = fromRow, .SCol = startCol, .Item = fromRow,
                                          .CurNum = n, .NewNum = n, .Offs0 = offs0, .Offset = xn,
                                        .ColType = True}
            '   Is it sure that MEAS column values will be overwritten
            If Not CanWriteRange(True) Then Return False
            '   This number is written to 
            offs0 = MeasNumber.Offs0 ' << Measure report >> for this process
            HeaderReport(True, offs0)

            col = report(0)
            If col.Cells IsNot Nothing Then
                SetRowRange(col.Cells(0).Row, startColLetter, endColLetter, oCnt)
            End If
            col = report(2)
            If col.Cells IsNot Nothing Then
                SetRowRange(col.Cells(0).Row, startColLetter, endColLetter, oAxis)
            End If
            col = report(3)
            ' The symbol row is written only when it has a positive row and its first cell is
            ' empty; the font is set before the value, as in ReportByRow.
            If col.Cells IsNot Nothing AndAlso col.Cells(0).Row > 0 Then
                startRow = col.Cells(0).Row
                If XlSheet(startColLetter & CStr(startRow)).Value Is Nothing Then
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", startColLetter, startRow, endColLetter, startRow))
                    If PcdFontInstalled Then XlRng.Font.Name = "Pcdmis"
                    XlRng.Value = oSymbol
                End If
            End If
            col = report(4)
            If col.Cells IsNot Nothing Then
                SetRowRange(col.Cells(0).Row, startColLetter, endColLetter, oUnit)
            End If

            offset = offs0

            ' Row offset = offs0 + templateRow - fromRow. Example: fromRow 4, MEAS template row 5,
            ' offs0 10 gives row 11, spanning all characteristic columns.
            col = report(11)
            If col.Cells IsNot Nothing Then
                startRow = col.Cells(0).Row
                If startRow > 0 Then
                    '   Column offset: col/row - 1
                    offset = offs0 + startRow - fromRow
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", startColLetter, offset, endColLetter, offset))
                    XlRng.Value = oMEAS

                    ' The recolor start cell is (measured row, anchor column), and the colors
                    ' follow outputChars across that row.
                    RecolorRange(New Dictionary(Of Integer, Integer) From {{offset, startCol}}, outputChars, True)
                End If
            End If
            col = report(12)
            If col.Cells IsNot Nothing Then
                startRow = col.Cells(0).Row
                If startRow > 0 Then
                    '   Column offset: col/row - 1
                    offset = offs0 + startRow - fromRow
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", startColLetter, offset, endColLetter, offset))
                    XlRng.Value = oDEV
                End If
            End If
            col = report(13)
            If col.Cells IsNot Nothing Then
                startRow = col.Cells(0).Row
                If startRow > 0 Then
                    '   Column offset: col/row - 1
                    offset = offs0 + startRow - fromRow
                    XlRng = XlSheet(String.Format("{0}{1}:{2}{3}", startColLetter, offset, endColLetter, offset))
                    XlRng.Value = oOOT
                End If
            End If

            ' Date and time go into their template columns on the slot's first row (offs0), not on
            ' their template rows.
            Dim combine = New XlGlobal.CombineDateAndTime(report, False).Combine
            If combine Then
                Dim cell = report(5).Cells(0)
                XlRng = XlSheet(String.Format("{0}{1}", CStr(cell.ColLetter), offs0))
                XlRng.Value = String.Format("{0} {1}", outputChars.Item(0).StrDate, outputChars.Item(0).StrTime)
            Else
                col = report(5)
                If col.Cells IsNot Nothing AndAlso col.Cells(0).ColLetter IsNot Nothing Then
                    '   Write date value
                    XlRng = XlSheet(String.Format("{0}{1}", col.Cells(0).ColLetter, offs0))
                    WriteDateTime(XlRng, outputChars.Item(0).StrDate, Nothing)
                End If
                col = report(6)
                If col.Cells IsNot Nothing AndAlso col.Cells(0).ColLetter IsNot Nothing Then
                    '   Write time string
                    XlRng = XlSheet(String.Format("{0}{1}", col.Cells(0).ColLetter, offs0))
                    WriteDateTime(XlRng, outputChars.Item(0).StrTime, Nothing)
                End If
            End If

            ' Reference rows are written only when their first cell is empty, so a later
            ' inspection leaves them unchanged.
            col = report(8)
            If col.Cells IsNot Nothing Then SetRowRange(col.Cells(0).Row, startColLetter, endColLetter, oNOM)
            col = report(9)
            If col.Cells IsNot Nothing Then SetRowRange(col.Cells(0).Row, startColLetter, endColLetter, oUTOL)
            col = report(10)
            If col.Cells IsNot Nothing Then SetRowRange(col.Cells(0).Row, startColLetter, endColLetter, oLTOL)
            col = report(14)
            If col.Cells IsNot Nothing Then SetRowRange(col.Cells(0).Row, startColLetter, endColLetter, oBon)
            col = report(15)
            If col.Cells IsNot Nothing Then SetRowRange(col.Cells(0).Row, startColLetter, endColLetter, oCom)

            ' Each part field fills one cell: start and end column letter are the same, and the
            ' arrays are 1×1.
            col = report(18)
            If col.Cells IsNot Nothing Then SetRowRange(col.Cells(0).Row, col.Cells(0).ColLetter, col.Cells(0).ColLetter, oPartDesc)
            col = report(19)
            If col.Cells IsNot Nothing Then SetRowRange(col.Cells(0).Row, col.Cells(0).ColLetter, col.Cells(0).ColLetter, oPartAmen)
            col = report(20)
            If col.Cells IsNot Nothing Then SetRowRange(col.Cells(0).Row, col.Cells(0).ColLetter, col.Cells(0).ColLetter, oPartNumb)

            Return True
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ReportByColumn", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

End Module
End Namespace
