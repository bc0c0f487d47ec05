' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel), not Excel: the
' application object and its workbook list. There is no Excel window; workbooks are held in memory
' and read and written through NPOI.

Imports System.Runtime.InteropServices
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Excel's application object, made with New (or by the ProgId Excel.Application). Started for
    ''' automation it is hidden, with alerts, events and screen updating on, as Excel starts.
    ''' </summary>
    <ProgId("Excel.Application")>
    Public Class Application

        Private ReadOnly books As Workbooks

        Public Sub New()
            books = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return books
            End Get
        End Property

        ''' <summary>Kept for the caller; there is no window to show.</summary>
        Public Property Visible As Boolean = False
        ''' <summary>Kept for the caller; the stand-in never prompts, whatever this holds.</summary>
        Public Property DisplayAlerts As Boolean = True
        ''' <summary>Kept for the caller; workbooks here run no event code.</summary>
        Public Property EnableEvents As Boolean = True
        ''' <summary>Kept for the caller; there is no screen to update.</summary>
        Public Property ScreenUpdating As Boolean = True

        ''' <summary>Closes every open workbook without saving it.</summary>
        Public Sub Quit()
            For Each wb As Workbook In books.ToList()
                wb.Close(False)
            Next
        End Sub

    End Class

    ''' <summary>The workbooks open in one Application, in the order they were opened or added.</summary>
    Public Class Workbooks
        Implements IEnumerable

        Private ReadOnly app As Application
        Private ReadOnly list As New List(Of Workbook)
        Private newCount As Integer

        Friend Sub New(owner As Application)
            app = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        ''' <summary>A workbook by 1-based position or by its Name (case ignored).</summary>
        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    Dim found As Workbook = list.FirstOrDefault(Function(wb) String.Equals(wb.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw BadIndex(Index)
                    Return found
                End If
                Dim pos As Integer = CInt(Index)
                If pos < 1 OrElse pos > list.Count Then Throw BadIndex(Index)
                Return list(pos - 1)
            End Get
        End Property

        ''' <summary>
        ''' A new workbook. Without a template it is an .xlsx workbook with one sheet, Sheet1, named
        ''' Book1, Book2, ... until it is saved. A template given as a file path is read as the
        ''' starting content and names the workbook after it (Report.xlsx gives Report1).
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            newCount += 1
            Dim book As IWorkbook
            Dim name As String
            If Given(Template) AndAlso TypeOf Template Is String Then
                book = Workbook.ReadFile(CStr(Template))
                name = Path.GetFileNameWithoutExtension(CStr(Template)) & newCount
            Else
                book = New XSSFWorkbook()
                book.CreateSheet("Sheet1")
                name = "Book" & newCount
            End If
            Dim wb As New Workbook(app, book, Nothing, name)
            list.Add(wb)
            Return wb
        End Function

        ''' <summary>
        ''' Opens an .xlsx, .xlsm or .xls file. A file already open in this Application gives the
        ''' open workbook, as Excel does. The file is read whole, so it is not held open.
        ''' </summary>
        Public Function Open(Filename As String) As Workbook
            Dim fullPath As String = Path.GetFullPath(Filename)
            Dim already As Workbook = list.FirstOrDefault(Function(wb) String.Equals(wb.FullName, fullPath, StringComparison.OrdinalIgnoreCase))
            If already IsNot Nothing Then Return already
            If Not File.Exists(fullPath) Then Throw ExcelError($"'{fullPath}' could not be found.")
            Dim wbNew As New Workbook(app, Workbook.ReadFile(fullPath), fullPath, Nothing)
            list.Add(wbNew)
            Return wbNew
        End Function

        ''' <summary>Enumerates a copy of the list, so closing a workbook in the loop is safe.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.ToList().GetEnumerator()
        End Function

        Friend Function ToList() As List(Of Workbook)
            Return list.ToList()
        End Function

        Friend Sub Remove(wb As Workbook)
            list.Remove(wb)
        End Sub

    End Class

End Namespace
