' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' the workbook and its two sheet collections. A Workbook wraps one NPOI workbook; a new one is an
' XSSFWorkbook, an imported one is what its format provider read (HSSF for .xls, XSSF otherwise).
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace Telerik.Windows.Documents.Spreadsheet.Model

    Public Class Workbook

        Public Sub New()
            Me.New(New XSSFWorkbook())
        End Sub

        Friend Sub New(book As IWorkbook)
            Npoi = book
            Styles = New StyleDeriver(book)
            Worksheets = New WorksheetCollection(Me)
            Sheets = New SheetCollection(Me)
        End Sub

        ''' <summary>The NPOI workbook that holds the data.</summary>
        Friend ReadOnly Property Npoi As IWorkbook

        ''' <summary>Derived cell styles and fonts, shared by every selection of this workbook.</summary>
        Friend ReadOnly Property Styles As StyleDeriver

        Public Property Name As String

        Public ReadOnly Property Worksheets As WorksheetCollection

        Public ReadOnly Property Sheets As SheetCollection

    End Class

    ''' <summary>
    ''' The worksheets in tab order. Items(i) always wraps the NPOI sheet at index i.
    ''' </summary>
    Public Class WorksheetCollection
        Implements IEnumerable(Of Worksheet)

        Private ReadOnly _book As Workbook
        Friend ReadOnly Items As New List(Of Worksheet)

        Friend Sub New(book As Workbook)
            _book = book
            For i As Integer = 0 To book.Npoi.NumberOfSheets - 1
                Items.Add(New Worksheet(book, book.Npoi.GetSheetAt(i)))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return Items(index)
            End Get
        End Property

        ''' <summary>Sheet names compare as Excel compares them, ignoring case. Nothing when absent.</summary>
        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                Return Items.FirstOrDefault(Function(w) String.Equals(w.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        ''' <summary>Appends a sheet named SheetN, N being the first number not taken.</summary>
        Public Function Add() As Worksheet
            Dim n As Integer = 1
            While Item("Sheet" & n) IsNot Nothing
                n += 1
            End While

            Dim ws As New Worksheet(_book, _book.Npoi.CreateSheet("Sheet" & n))
            Items.Add(ws)
            Return ws
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetUntypedEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' The sheet order of the workbook.
    ''' </summary>
    Public Class SheetCollection

        Private ReadOnly _book As Workbook

        Friend Sub New(book As Workbook)
            _book = book
        End Sub

        ''' <summary>
        ''' Takes itemCount sheets starting at fromIndex out of the order and puts them back so that the first
        ''' of them stands at toIndex.
        ''' </summary>
        Public Sub Move(fromIndex As Integer, itemCount As Integer, toIndex As Integer)
            Dim items As List(Of Worksheet) = _book.Worksheets.Items

            If itemCount < 1 OrElse fromIndex < 0 OrElse fromIndex + itemCount > items.Count Then
                Throw New ArgumentOutOfRangeException(NameOf(fromIndex))
            End If
            If toIndex < 0 OrElse toIndex + itemCount > items.Count Then
                Throw New ArgumentOutOfRangeException(NameOf(toIndex))
            End If

            Dim moved As List(Of Worksheet) = items.GetRange(fromIndex, itemCount)
            items.RemoveRange(fromIndex, itemCount)
            items.InsertRange(toIndex, moved)

            For i As Integer = 0 To items.Count - 1
                _book.Npoi.SetSheetOrder(items(i).Name, i)
            Next
        End Sub

    End Class

End Namespace
