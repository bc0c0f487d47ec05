' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel), not Excel: a worksheet,
' backed by one NPOI sheet of the workbook held in memory.

Imports NPOI.SS.UserModel

Namespace Microsoft.Office.Interop.Excel

    Public Class Worksheet

        Friend ReadOnly Parent As Workbook
        ''' <summary>The NPOI sheet; replaced when SaveAs moves the workbook to another format.</summary>
        Friend Sheet As ISheet

        Friend Sub New(owner As Workbook, content As ISheet)
            Parent = owner
            Sheet = content
        End Sub

        ''' <summary>0-based position of the sheet in its workbook.</summary>
        Friend ReadOnly Property Position As Integer
            Get
                Dim index As Integer = Parent.Book.GetSheetIndex(Sheet)
                If index < 0 Then Throw ExcelError("The sheet has been deleted.")
                Return index
            End Get
        End Property

        Friend ReadOnly Property MaxRows As Integer
            Get
                Return Parent.Book.SpreadsheetVersion.MaxRows
            End Get
        End Property

        Friend ReadOnly Property MaxColumns As Integer
            Get
                Return Parent.Book.SpreadsheetVersion.MaxColumns
            End Get
        End Property

        ''' <summary>The sheet name; a new name must be unique in the workbook (case ignored).</summary>
        Public Property Name As String
            Get
                Return Sheet.SheetName
            End Get
            Set(value As String)
                Dim pos As Integer = Position
                For i As Integer = 0 To Parent.Book.NumberOfSheets - 1
                    If i <> pos AndAlso String.Equals(Parent.Book.GetSheetName(i), value, StringComparison.OrdinalIgnoreCase) Then
                        Throw ExcelError($"A sheet named '{value}' already exists.")
                    End If
                Next
                Parent.Book.SetSheetName(pos, value)
            End Set
        End Property

        ''' <summary>All cells of the sheet; Cells(row, column) gives one cell.</summary>
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxColumns, RangeKind.Cells)
            End Get
        End Property

        ''' <summary>All columns; Count is the number of columns the format allows.</summary>
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxColumns, RangeKind.Columns)
            End Get
        End Property

        ''' <summary>All rows; Count is the number of rows the format allows.</summary>
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxColumns, RangeKind.Rows)
            End Get
        End Property

        ''' <summary>
        ''' The smallest block holding every cell in the sheet, formatted-only cells included, as
        ''' in Excel; A1 for an empty sheet.
        ''' </summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim top As Integer = Integer.MaxValue, bottom As Integer = -1
                Dim left As Integer = Integer.MaxValue, right As Integer = -1
                For Each row As IRow In Sheet
                    If row.LastCellNum <= 0 Then Continue For
                    top = Math.Min(top, row.RowNum)
                    bottom = Math.Max(bottom, row.RowNum)
                    left = Math.Min(left, CInt(row.FirstCellNum))
                    right = Math.Max(right, row.LastCellNum - 1)
                Next
                If bottom < 0 Then Return New Range(Me, 1, 1, 1, 1, RangeKind.Cells)
                Return New Range(Me, top + 1, left + 1, bottom + 1, right + 1, RangeKind.Cells)
            End Get
        End Property

        ''' <summary>
        ''' A range by address ("A1", "A1:D4", "$B$2", "1:1", "A:C") or spanning two cells or ranges
        ''' of this sheet: Range(Cells(1, 1), Cells(5, 2)).
        ''' </summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = ToRange(Cell1)
                If Not Given(Cell2) Then Return first
                Return first.Spanning(ToRange(Cell2))
            End Get
        End Property

        ''' <summary>The same as Range, so the sheet can be indexed directly: sheet("A1:D1").</summary>
        Default Public ReadOnly Property Item(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Return Range(Cell1, Cell2)
            End Get
        End Property

        Private Function ToRange(cell As Object) As Range
            If TypeOf cell Is Range Then
                Dim rng As Range = DirectCast(cell, Range)
                If rng.Worksheet IsNot Me Then Throw ExcelError("The range belongs to another sheet.")
                Return rng
            End If
            Return Addressing.Parse(Me, CStr(cell))
        End Function

        ''' <summary>
        ''' Copies the sheet into its own workbook, before Before or after After; the copy is named as
        ''' Excel names it ("Name (2)") and becomes the active sheet.
        ''' </summary>
        Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
            Dim target As Worksheet
            If Given(Before) Then
                target = DirectCast(Before, Worksheet)
            ElseIf Given(After) Then
                target = DirectCast(After, Worksheet)
            Else
                Throw ExcelError("Copying a sheet into a new workbook is not served by this stand-in; give Before or After.")
            End If
            If target.Parent IsNot Parent Then Throw ExcelError("Copying a sheet into another workbook is not served by this stand-in.")
            Dim book As IWorkbook = Parent.Book
            Dim copy As ISheet = book.CloneSheet(Position)
            Dim newPosition As Integer = If(Given(Before), target.Position, target.Position + 1)
            book.SetSheetOrder(copy.SheetName, newPosition)
            Parent.ActiveSheet = copy
        End Sub

        ''' <summary>Deletes the sheet; the last sheet of a workbook cannot be deleted, as in Excel.</summary>
        Public Sub Delete()
            Dim book As IWorkbook = Parent.Book
            If book.NumberOfSheets <= 1 Then Throw ExcelError("A workbook must contain at least one sheet.")
            Dim pos As Integer = Position
            book.RemoveSheetAt(pos)
            Parent.ForgetSheet(Sheet)
            If Parent.ActiveSheet Is Sheet Then Parent.ActiveSheet = book.GetSheetAt(Math.Min(pos, book.NumberOfSheets - 1))
        End Sub

    End Class

End Namespace
