' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' a worksheet over one NPOI sheet, with its cells, columns and rows.
Imports NPOI.SS.UserModel
Imports Telerik.Windows.Documents.Spreadsheet.PropertySystem

Namespace Telerik.Windows.Documents.Spreadsheet.Model

    Public Class Worksheet

        Friend Sub New(book As Workbook, sheet As ISheet)
            Workbook = book
            Npoi = sheet
            Cells = New Cells(Me)
            Columns = New Columns(Me)
            Rows = New Rows(Me)
        End Sub

        ''' <summary>The NPOI sheet; CopyFrom puts a new one in its place.</summary>
        Friend Property Npoi As ISheet

        Public ReadOnly Property Workbook As Workbook

        Public Property Name As String
            Get
                Return Npoi.SheetName
            End Get
            Set(value As String)
                If value <> Npoi.SheetName Then
                    Workbook.Npoi.SetSheetName(Workbook.Npoi.GetSheetIndex(Npoi), value)
                End If
            End Set
        End Property

        Public ReadOnly Property Cells As Cells

        Public ReadOnly Property Columns As Columns

        Public ReadOnly Property Rows As Rows

        ''' <summary>
        ''' From A1 to the last row and column that hold a cell with a value or a format, or a formatted row.
        ''' A1 alone on an empty sheet.
        ''' </summary>
        Public ReadOnly Property UsedCellRange As CellRange
            Get
                Return FindUsedRange(False)
            End Get
        End Property

        ''' <summary>
        ''' As UsedCellRange, counting only the cells that have one of the given properties; the value property
        ''' is the only one there is.
        ''' </summary>
        Public Function GetUsedCellRange(propertyDefinitions As IPropertyDefinition()) As CellRange
            If propertyDefinitions Is Nothing OrElse Not propertyDefinitions.Contains(CellPropertyDefinitions.ValueProperty) Then
                Return New CellRange(0, 0, 0, 0)
            End If
            Return FindUsedRange(True)
        End Function

        ''' <summary>
        ''' Replaces everything on this sheet by a copy of source, which may belong to another workbook; the
        ''' name and the place in the tab order stay. Within one workbook NPOI clones the whole sheet; across
        ''' workbooks values, formulas, styles, merges, column widths, row heights and page setup are copied.
        ''' </summary>
        Public Sub CopyFrom(source As Worksheet)
            If source Is Me Then Return

            Dim book As IWorkbook = Workbook.Npoi
            Dim index As Integer = book.GetSheetIndex(Npoi)
            Dim name As String = Npoi.SheetName
            Dim copy As ISheet

            If source.Workbook Is Workbook Then
                copy = book.CloneSheet(book.GetSheetIndex(source.Npoi))
            Else
                Dim tempName As String = "~copy"
                While book.GetSheet(tempName) IsNot Nothing
                    tempName &= "~"
                End While
                copy = book.CreateSheet(tempName)
                SheetCopier.CopySheet(source.Npoi, copy, New StyleMap(source.Workbook.Npoi, book))
            End If

            ' The copy was appended last; it takes this sheet's place and name.
            book.RemoveSheetAt(index)
            book.SetSheetOrder(copy.SheetName, index)
            book.SetSheetName(index, name)
            copy.IsSelected = False
            Npoi = copy
        End Sub

        Private Function FindUsedRange(valuesOnly As Boolean) As CellRange
            Dim lastRow As Integer = 0, lastColumn As Integer = 0
            Dim rowEnum As IEnumerator = Npoi.GetRowEnumerator()

            While rowEnum.MoveNext()
                Dim row As IRow = DirectCast(rowEnum.Current, IRow)
                If Not valuesOnly AndAlso row.IsFormatted Then lastRow = Math.Max(lastRow, row.RowNum)

                For Each cell As ICell In row.Cells
                    If valuesOnly AndAlso CellContent.Read(cell).ResultValueType = CellValueType.Empty Then Continue For
                    lastRow = Math.Max(lastRow, cell.RowIndex)
                    lastColumn = Math.Max(lastColumn, cell.ColumnIndex)
                Next
            End While

            Return New CellRange(0, 0, lastRow, lastColumn)
        End Function

        ''' <summary>The cell at (row, column), or Nothing where NPOI has none.</summary>
        Friend Function FindCell(row As Integer, column As Integer) As ICell
            Return Npoi.GetRow(row)?.GetCell(column)
        End Function

        ''' <summary>
        ''' The cell at (row, column), made when missing. A new cell takes the row's format, else the column's,
        ''' as in Excel.
        ''' </summary>
        Friend Function GetOrCreateCell(row As Integer, column As Integer) As ICell
            Dim r As IRow = If(Npoi.GetRow(row), Npoi.CreateRow(row))
            Dim cell As ICell = r.GetCell(column)

            If cell Is Nothing Then
                cell = r.CreateCell(column)
                Dim inherited As ICellStyle = InheritedStyle(r, column)
                If inherited IsNot Nothing Then cell.CellStyle = inherited
            End If

            Return cell
        End Function

        ''' <summary>The style a cell at (row, column) has or would get.</summary>
        Friend Function GetStyle(row As Integer, column As Integer) As ICellStyle
            Dim cell As ICell = FindCell(row, column)
            If cell IsNot Nothing Then Return cell.CellStyle
            Return If(InheritedStyle(Npoi.GetRow(row), column), Workbook.Styles.DefaultStyle)
        End Function

        ''' <summary>
        ''' The row's format, else the column's. Where the row has no number format of its own (a bold row)
        ''' the column's number format is taken with it.
        ''' </summary>
        Private Function InheritedStyle(row As IRow, column As Integer) As ICellStyle
            Dim rowStyle As ICellStyle = If(row IsNot Nothing AndAlso row.IsFormatted, row.RowStyle, Nothing)
            Dim columnStyle As ICellStyle = Npoi.GetColumnStyle(column)

            If rowStyle Is Nothing Then Return columnStyle
            If columnStyle IsNot Nothing AndAlso rowStyle.DataFormat = 0 AndAlso columnStyle.DataFormat <> 0 Then
                Return Workbook.Styles.WithFormat(rowStyle, columnStyle.GetDataFormatString())
            End If
            Return rowStyle
        End Function

    End Class

    ''' <summary>Cells(row, column) and Cells(range) give selections.</summary>
    Public Class Cells

        Private ReadOnly _sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(rowIndex As Integer, columnIndex As Integer) As CellSelection
            Get
                Return Item(New CellRange(rowIndex, columnIndex, rowIndex, columnIndex))
            End Get
        End Property

        Default Public ReadOnly Property Item(cellRange As CellRange) As CellSelection
            Get
                If cellRange.ToIndex.RowIndex >= _sheet.Rows.Count OrElse cellRange.ToIndex.ColumnIndex >= _sheet.Columns.Count Then
                    Throw New ArgumentOutOfRangeException(NameOf(cellRange))
                End If
                Return New CellSelection(_sheet, cellRange)
            End Get
        End Property

    End Class

    Public Class Columns

        Private ReadOnly _sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            _sheet = sheet
        End Sub

        ''' <summary>How many columns a sheet of the backing format has (16384 in .xlsx, 256 in .xls).</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return _sheet.Workbook.Npoi.SpreadsheetVersion.MaxColumns
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ColumnSelection
            Get
                If index < 0 OrElse index >= Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
                Return New ColumnSelection(_sheet, index, index)
            End Get
        End Property

        ''' <summary>The columns that the range spans.</summary>
        Default Public ReadOnly Property Item(cellRange As CellRange) As ColumnSelection
            Get
                Return New ColumnSelection(_sheet, cellRange.FromIndex.ColumnIndex, cellRange.ToIndex.ColumnIndex)
            End Get
        End Property

    End Class

    Public Class Rows

        Private ReadOnly _sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            _sheet = sheet
        End Sub

        ''' <summary>How many rows a sheet of the backing format has (1048576 in .xlsx, 65536 in .xls).</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return _sheet.Workbook.Npoi.SpreadsheetVersion.MaxRows
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As RowSelection
            Get
                If index < 0 OrElse index >= Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
                Return New RowSelection(_sheet, index, index)
            End Get
        End Property

    End Class

End Namespace
