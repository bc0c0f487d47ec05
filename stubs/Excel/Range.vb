' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel), not Excel: ranges of
' cells and their font. A range is a block of rows and columns of one worksheet; reading and writing
' it reads and writes the NPOI cells of the workbook held in memory.

Imports NPOI.SS.UserModel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>What a range was taken as: cells, or the Columns or Rows of a sheet (for Count and Item).</summary>
    Friend Enum RangeKind
        Cells
        Columns
        Rows
    End Enum

    Public Class Range

        Private ReadOnly ws As Worksheet
        ' 1-based, inclusive.
        Private ReadOnly top, left, bottom, right As Integer
        Private ReadOnly kind As RangeKind

        Friend Sub New(sheet As Worksheet, row1 As Integer, column1 As Integer, row2 As Integer, column2 As Integer, rangeKind As RangeKind)
            If row1 < 1 OrElse row2 > sheet.MaxRows OrElse column1 < 1 OrElse column2 > sheet.MaxColumns Then
                Throw ExcelError($"Cell (row {row1}-{row2}, column {column1}-{column2}) lies outside the sheet.")
            End If
            ws = sheet
            top = Math.Min(row1, row2) : bottom = Math.Max(row1, row2)
            left = Math.Min(column1, column2) : right = Math.Max(column1, column2)
            kind = rangeKind
        End Sub

        Friend ReadOnly Property Worksheet As Worksheet
            Get
                Return ws
            End Get
        End Property

        ''' <summary>The block covering this range and another of the same sheet.</summary>
        Friend Function Spanning(other As Range) As Range
            Return New Range(ws, Math.Min(top, other.top), Math.Min(left, other.left),
                             Math.Max(bottom, other.bottom), Math.Max(right, other.right), RangeKind.Cells)
        End Function

        ''' <summary>
        ''' Item(row, column) is the cell at that row and column counted from the range's top-left
        ''' cell (1, 1), which may lie outside the range, as in Excel; the column may be a number or
        ''' letters. Item(n) alone is the n-th column of Columns, the n-th row of Rows, or else the
        ''' n-th cell counting along the rows.
        ''' </summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If Given(ColumnIndex) Then
                    Dim column As Integer = If(TypeOf ColumnIndex Is String, Addressing.ColumnNumber(CStr(ColumnIndex)), CInt(ColumnIndex))
                    Dim r As Integer = top + CInt(RowIndex) - 1
                    Dim c As Integer = left + column - 1
                    Return New Range(ws, r, c, r, c, RangeKind.Cells)
                End If
                Dim n As Integer = CInt(RowIndex)
                Select Case kind
                    Case RangeKind.Columns
                        Return New Range(ws, top, left + n - 1, bottom, left + n - 1, RangeKind.Cells)
                    Case RangeKind.Rows
                        Return New Range(ws, top + n - 1, left, top + n - 1, right, RangeKind.Cells)
                    Case Else
                        Dim width As Integer = right - left + 1
                        Dim r As Integer = top + (n - 1) \ width
                        Dim c As Integer = left + (n - 1) Mod width
                        Return New Range(ws, r, c, r, c, RangeKind.Cells)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' One cell: its value (Double, String, Boolean, Date for date-formatted numbers, an Integer
        ''' error code for error cells) or Nothing when empty. Several cells: an Object(,) indexed
        ''' from 1. Writing a single value fills every cell; writing an array (one row, or rows and
        ''' columns) fills the cells from it, and cells beyond the array get #N/A, as in Excel.
        ''' Nothing or "" empties a cell; a Date is stored as a date number and formatted as a date.
        ''' </summary>
        Public Property Value As Object
            Get
                Return Read(False)
            End Get
            Set(value As Object)
                Write(value)
            End Set
        End Property

        ''' <summary>As Value, but dates are read as their numbers (Double).</summary>
        Public Property Value2 As Object
            Get
                Return Read(True)
            End Get
            Set(value As Object)
                Write(value)
            End Set
        End Property

        ''' <summary>
        ''' The number format code ("General", "@", "0.00", ...); for several cells with different
        ''' formats, DBNull (Excel's Null). Setting it formats every cell.
        ''' </summary>
        Public Property NumberFormat As Object
            Get
                Dim formats As New HashSet(Of String)
                Dim found As Long = 0
                For Each cell As ICell In ExistingCells()
                    formats.Add(FormatOf(cell))
                    found += 1
                Next
                If found < CellCount Then formats.Add("General")
                If formats.Count = 1 Then Return formats.First()
                Return DBNull.Value
            End Get
            Set(value As Object)
                Format("NumberFormat", CStr(value))
            End Set
        End Property

        ''' <summary>True when every cell holds a formula, False when none does, else DBNull.</summary>
        Public ReadOnly Property HasFormula As Object
            Get
                Dim formulas As Long = ExistingCells().LongCount(Function(cell) cell.CellType = CellType.Formula)
                If formulas = 0 Then Return False
                If formulas = CellCount Then Return True
                Return DBNull.Value
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        ''' <summary>Row number of the first cell.</summary>
        Public ReadOnly Property Row As Integer
            Get
                Return top
            End Get
        End Property

        ''' <summary>Column number of the first cell.</summary>
        Public ReadOnly Property Column As Integer
            Get
                Return left
            End Get
        End Property

        ''' <summary>Number of columns for a sheet's Columns, of rows for its Rows, else of cells.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Select Case kind
                    Case RangeKind.Columns : Return right - left + 1
                    Case RangeKind.Rows : Return bottom - top + 1
                    Case Else : Return CInt(CellCount)
                End Select
            End Get
        End Property

        ''' <summary>The whole columns the range lies in.</summary>
        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(ws, 1, left, ws.MaxRows, right, RangeKind.Cells)
            End Get
        End Property

        ''' <summary>
        ''' Moves from the first cell as Ctrl+arrow does in Excel: from a filled cell whose neighbour
        ''' is filled, to the last filled cell of that block; otherwise to the next filled cell, or
        ''' to the edge of the sheet when there is none.
        ''' </summary>
        Public Function [End](Direction As XlDirection) As Range
            Dim dr, dc As Integer
            Select Case Direction
                Case XlDirection.xlDown : dr = 1
                Case XlDirection.xlUp : dr = -1
                Case XlDirection.xlToRight : dc = 1
                Case XlDirection.xlToLeft : dc = -1
                Case Else : Throw ExcelError($"{CInt(Direction)} is not an XlDirection value.")
            End Select
            Dim r As Integer = top, c As Integer = left
            If Inside(r + dr, c + dc) Then
                If HasValue(r, c) AndAlso HasValue(r + dr, c + dc) Then
                    Do While Inside(r + dr, c + dc) AndAlso HasValue(r + dr, c + dc)
                        r += dr : c += dc
                    Loop
                Else
                    Do
                        r += dr : c += dc
                        ' Past the last stored row or cell nothing is filled: go straight to the edge.
                        If dr = 1 AndAlso r > ws.Sheet.LastRowNum + 1 Then r = ws.MaxRows : Exit Do
                        If dc = 1 AndAlso c > LastColumnInRow(r) Then c = ws.MaxColumns : Exit Do
                    Loop Until HasValue(r, c) OrElse Not Inside(r + dr, c + dc)
                End If
            End If
            Return New Range(ws, r, c, r, c, RangeKind.Cells)
        End Function

        ''' <summary>
        ''' Fits whole columns to their widest shown value (or whole rows to the default height);
        ''' Excel refuses AutoFit on a range that is neither.
        ''' </summary>
        Public Function AutoFit() As Object
            If top = 1 AndAlso bottom = ws.MaxRows Then
                Dim widths As New Dictionary(Of Integer, Integer)
                For Each cell As ICell In ExistingCells()
                    Dim length As Integer = ShownText(cell).Split(ChrW(10)).Max(Function(line) line.Length)
                    Dim known As Integer
                    widths.TryGetValue(cell.ColumnIndex, known)
                    widths(cell.ColumnIndex) = Math.Max(known, length)
                Next
                For Each pair In widths
                    If pair.Value > 0 Then ws.Sheet.SetColumnWidth(pair.Key, Math.Min(255, pair.Value + 2) * 256)
                Next
            ElseIf left = 1 AndAlso right = ws.MaxColumns Then
                For r As Integer = top To Math.Min(bottom, ws.Sheet.LastRowNum + 1)
                    Dim stored As IRow = ws.Sheet.GetRow(r - 1)
                    If stored IsNot Nothing Then stored.Height = -1
                Next
            Else
                Throw ExcelError("AutoFit method of Range class failed: the range is not whole rows or columns.")
            End If
            Return True
        End Function

        ''' <summary>Empties the cells' values and formulas; their formats stay.</summary>
        Public Function ClearContents() As Object
            For Each cell As ICell In ExistingCells().ToList()
                cell.SetBlank()
            Next
            Return True
        End Function

#Region "Cells, for this class and Font"

        Private ReadOnly Property CellCount As Long
            Get
                Return CLng(bottom - top + 1) * (right - left + 1)
            End Get
        End Property

        ''' <summary>The range spans whole rows or whole columns: formatting then touches stored cells only.</summary>
        Private ReadOnly Property IsWhole As Boolean
            Get
                Return (top = 1 AndAlso bottom = ws.MaxRows) OrElse (left = 1 AndAlso right = ws.MaxColumns)
            End Get
        End Property

        Private Function Inside(r As Integer, c As Integer) As Boolean
            Return r >= 1 AndAlso r <= ws.MaxRows AndAlso c >= 1 AndAlso c <= ws.MaxColumns
        End Function

        Private Function CellAt(r As Integer, c As Integer, create As Boolean) As ICell
            Dim stored As IRow = ws.Sheet.GetRow(r - 1)
            If stored Is Nothing Then
                If Not create Then Return Nothing
                stored = ws.Sheet.CreateRow(r - 1)
            End If
            Dim cell As ICell = stored.GetCell(c - 1)
            If cell Is Nothing AndAlso create Then cell = stored.CreateCell(c - 1)
            Return cell
        End Function

        Private Function HasValue(r As Integer, c As Integer) As Boolean
            Dim cell As ICell = CellAt(r, c, False)
            Return cell IsNot Nothing AndAlso cell.CellType <> CellType.Blank
        End Function

        ''' <summary>1-based number of the last stored cell in row r, 0 when the row has none.</summary>
        Private Function LastColumnInRow(r As Integer) As Integer
            Dim stored As IRow = ws.Sheet.GetRow(r - 1)
            Return If(stored Is Nothing, 0, Math.Max(0, CInt(stored.LastCellNum)))
        End Function

        ''' <summary>The stored cells inside the range.</summary>
        Private Iterator Function ExistingCells() As IEnumerable(Of ICell)
            For r As Integer = top To Math.Min(bottom, ws.Sheet.LastRowNum + 1)
                Dim stored As IRow = ws.Sheet.GetRow(r - 1)
                If stored Is Nothing Then Continue For
                For Each cell As ICell In stored.Cells
                    If cell.ColumnIndex + 1 >= left AndAlso cell.ColumnIndex + 1 <= right Then Yield cell
                Next
            Next
        End Function

        ''' <summary>Every cell of the range, created where it is not stored yet.</summary>
        Private Iterator Function AllCells() As IEnumerable(Of ICell)
            For r As Integer = top To bottom
                For c As Integer = left To right
                    Yield CellAt(r, c, True)
                Next
            Next
        End Function

        Private Function Read(raw As Boolean) As Object
            If top = bottom AndAlso left = right Then Return CellValue(CellAt(top, left, False), raw)
            Dim values As Array = Array.CreateInstance(GetType(Object), {bottom - top + 1, right - left + 1}, {1, 1})
            For Each cell As ICell In ExistingCells()
                values.SetValue(CellValue(cell, raw), cell.RowIndex + 2 - top, cell.ColumnIndex + 2 - left)
            Next
            Return values
        End Function

        Private Shared Function CellValue(cell As ICell, raw As Boolean) As Object
            If cell Is Nothing Then Return Nothing
            Dim type As CellType = cell.CellType
            If type = CellType.Formula Then type = cell.CachedFormulaResultType
            Select Case type
                Case CellType.Numeric
                    Dim number As Double = cell.NumericCellValue
                    If Not raw AndAlso DateUtil.IsCellDateFormatted(cell) AndAlso DateUtil.IsValidExcelDate(number) Then
                        Return DateTime.FromOADate(number)
                    End If
                    Return number
                Case CellType.String : Return cell.StringCellValue
                Case CellType.Boolean : Return cell.BooleanCellValue
                ' Excel hands error cells over as the code 0x800A07D0 + its error number (#N/A: 2042).
                Case CellType.Error : Return &H800A07D0 + CInt(cell.ErrorCellValue)
                Case Else : Return Nothing
            End Select
        End Function

        Private Sub Write(value As Object)
            Dim values As Array = TryCast(value, Array)
            If values Is Nothing Then
                For Each cell As ICell In AllCells()
                    SetCell(cell, value)
                Next
                Return
            End If
            If values.Rank > 2 Then Throw ExcelError("Only arrays of one or two dimensions can be written to a range.")
            For Each cell As ICell In AllCells()
                Dim i As Integer = cell.RowIndex + 1 - top
                Dim j As Integer = cell.ColumnIndex + 1 - left
                If values.Rank = 1 AndAlso j < values.GetLength(0) Then
                    SetCell(cell, values.GetValue(values.GetLowerBound(0) + j))
                ElseIf values.Rank = 2 AndAlso i < values.GetLength(0) AndAlso j < values.GetLength(1) Then
                    SetCell(cell, values.GetValue(values.GetLowerBound(0) + i, values.GetLowerBound(1) + j))
                Else
                    cell.SetBlank()
                    cell.SetCellErrorValue(FormulaError.NA.Code)
                End If
            Next
        End Sub

        Private Sub SetCell(cell As ICell, value As Object)
            ' A new value replaces a formula, as typing over it does.
            If cell.CellType = CellType.Formula Then cell.SetBlank()
            If value Is Nothing Then
                cell.SetBlank()
                Return
            End If
            Select Case Type.GetTypeCode(value.GetType())
                Case TypeCode.DBNull, TypeCode.Empty
                    cell.SetBlank()
                Case TypeCode.String, TypeCode.Char
                    Dim text As String = value.ToString()
                    If text.Length = 0 Then cell.SetBlank() Else cell.SetCellValue(text)
                Case TypeCode.Boolean
                    cell.SetCellValue(CBool(value))
                Case TypeCode.DateTime
                    Dim moment As Date = CDate(value)
                    cell.SetCellValue(moment.ToOADate())
                    ' A date written into a General cell gets a date format, as Excel gives it.
                    If cell.CellStyle.DataFormat = 0 Then
                        cell.CellStyle = ws.Parent.StyleWith(cell.CellStyle, "NumberFormat", If(moment.TimeOfDay = TimeSpan.Zero, "m/d/yy", "m/d/yy h:mm"))
                    End If
                Case TypeCode.Object
                    cell.SetCellValue(value.ToString())
                Case Else
                    cell.SetCellValue(Convert.ToDouble(value))
            End Select
        End Sub

        Private Shared Function FormatOf(cell As ICell) As String
            Dim code As String = cell.CellStyle.GetDataFormatString()
            Return If(String.IsNullOrEmpty(code), "General", code)
        End Function

        ''' <summary>The text a cell shows, for AutoFit.</summary>
        Private Shared Function ShownText(cell As ICell) As String
            If cell.CellType <> CellType.Formula Then Return New DataFormatter().FormatCellValue(cell)
            Select Case cell.CachedFormulaResultType
                Case CellType.Numeric
                    Return New DataFormatter().FormatRawCellContents(cell.NumericCellValue, cell.CellStyle.DataFormat, cell.CellStyle.GetDataFormatString())
                Case CellType.String : Return cell.StringCellValue
                Case CellType.Boolean : Return If(cell.BooleanCellValue, "TRUE", "FALSE")
                Case Else : Return ""
            End Select
        End Function

        ''' <summary>
        ''' Gives the range's cells a style with one attribute changed (see Workbook.StyleWith). A
        ''' range of whole rows or columns formats the cells stored in it.
        ''' </summary>
        Friend Sub Format(attribute As String, value As Object)
            Dim cells As IEnumerable(Of ICell) = If(IsWhole, ExistingCells().ToList(), AllCells())
            For Each cell As ICell In cells
                cell.CellStyle = ws.Parent.StyleWith(cell.CellStyle, attribute, value)
            Next
        End Sub

        ''' <summary>The font of the first cell.</summary>
        Friend Function FirstFont() As IFont
            Dim cell As ICell = CellAt(top, left, False)
            Dim book As IWorkbook = ws.Parent.Book
            Dim style As ICellStyle = If(cell Is Nothing, book.GetCellStyleAt(0), cell.CellStyle)
            Return style.GetFont(book)
        End Function

#End Region

    End Class

    ''' <summary>
    ''' The font of a range. Setting a property sets it on every cell of the range; reading gives the
    ''' first cell's.
    ''' </summary>
    Public Class Font

        Private ReadOnly target As Range

        Friend Sub New(rng As Range)
            target = rng
        End Sub

        Public Property Name As Object
            Get
                Return target.FirstFont().FontName
            End Get
            Set(value As Object)
                target.Format("FontName", CStr(value))
            End Set
        End Property

        Public Property Bold As Object
            Get
                Return target.FirstFont().IsBold
            End Get
            Set(value As Object)
                target.Format("Bold", CBool(value))
            End Set
        End Property

        ''' <summary>True or an xlUnderlineStyle value (2 single, -4119 double, -4142 none).</summary>
        Public Property Underline As Object
            Get
                Return Workbook.ExcelUnderline(target.FirstFont().Underline)
            End Get
            Set(value As Object)
                target.Format("Underline", value)
            End Set
        End Property

        ''' <summary>An OLE colour, &amp;HBBGGRR (ColorTranslator.ToOle).</summary>
        Public Property Color As Object
            Get
                Return target.Worksheet.Parent.FontColor(target.FirstFont())
            End Get
            Set(value As Object)
                target.Format("Color", CInt(value))
            End Set
        End Property

    End Class

    ''' <summary>Range addresses: "A1", "$A$1", "A1:D4", "1:3" (whole rows), "A:C" (whole columns).</summary>
    Friend Module Addressing

        Friend Function Parse(ws As Worksheet, address As String) As Range
            Dim parts As String() = address.Replace("$", "").Trim().Split(":"c)
            If parts.Length > 2 OrElse address.Contains(","c) OrElse address.Contains("!"c) Then
                Throw ExcelError($"Address '{address}' is not served by this stand-in.")
            End If
            Dim rows(1), columns(1) As Integer
            For i As Integer = 0 To 1
                Dim part As String = parts(Math.Min(i, parts.Length - 1)).ToUpperInvariant()
                Dim letters As String = New String(part.TakeWhile(Function(ch) ch >= "A"c AndAlso ch <= "Z"c).ToArray())
                Dim digits As String = part.Substring(letters.Length)
                If digits.Length > 0 AndAlso Not digits.All(AddressOf Char.IsDigit) Then Throw ExcelError($"'{address}' is not a range address.")
                If letters.Length = 0 AndAlso digits.Length = 0 Then Throw ExcelError($"'{address}' is not a range address.")
                columns(i) = If(letters.Length = 0, 0, ColumnNumber(letters))
                rows(i) = If(digits.Length = 0, 0, Integer.Parse(digits))
            Next
            If (rows(0) = 0) <> (rows(1) = 0) OrElse (columns(0) = 0) <> (columns(1) = 0) Then
                Throw ExcelError($"'{address}' is not a range address.")
            End If
            If parts.Length = 1 AndAlso (rows(0) = 0 OrElse columns(0) = 0) Then Throw ExcelError($"'{address}' is not a range address.")
            If rows(0) = 0 Then Return New Range(ws, 1, columns(0), ws.MaxRows, columns(1), RangeKind.Cells)
            If columns(0) = 0 Then Return New Range(ws, rows(0), 1, rows(1), ws.MaxColumns, RangeKind.Cells)
            Return New Range(ws, rows(0), columns(0), rows(1), columns(1), RangeKind.Cells)
        End Function

        ''' <summary>Column letters as a number: A = 1, Z = 26, AA = 27.</summary>
        Friend Function ColumnNumber(letters As String) As Integer
            Dim number As Integer = 0
            For Each ch As Char In letters.ToUpperInvariant()
                If ch < "A"c OrElse ch > "Z"c Then Throw ExcelError($"'{letters}' is not a column name.")
                number = number * 26 + (AscW(ch) - AscW("A"c) + 1)
                If number > 16384 Then Throw ExcelError($"'{letters}' is not a column name.")
            Next
            Return number
        End Function

    End Module

End Namespace
