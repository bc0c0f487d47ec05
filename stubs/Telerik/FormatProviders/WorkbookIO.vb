' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' reading and writing .xls (HSSF), .xlsx and .xlsm (XSSF) files for the three format providers.
Imports System.IO
Imports System.Runtime.ExceptionServices
Imports System.Threading.Tasks
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel
Imports Telerik.Windows.Documents.Spreadsheet.Model

Namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders

    Friend Enum WorkbookFormat
        Xls
        Xlsx
        Xlsm
    End Enum

    Friend Module WorkbookIO

        Friend Function Import(format As WorkbookFormat, input As Stream, timeout As TimeSpan?) As Workbook
            Return RunWithTimeout(Function()
                                      If format = WorkbookFormat.Xls Then Return New Workbook(New HSSFWorkbook(input))
                                      Return New Workbook(New XSSFWorkbook(input))
                                  End Function, timeout)
        End Function

        Friend Sub Export(format As WorkbookFormat, workbook As Workbook, output As Stream, timeout As TimeSpan?)
            RunWithTimeout(Function()
                               Write(format, workbook, output)
                               Return True
                           End Function, timeout)
        End Sub

        Friend Function Import(format As WorkbookFormat, input As Byte()) As Workbook
            Using stream As New MemoryStream(input)
                Return Import(format, stream, Nothing)
            End Using
        End Function

        Friend Function Export(format As WorkbookFormat, workbook As Workbook) As Byte()
            Using stream As New MemoryStream()
                Export(format, workbook, stream, Nothing)
                Return stream.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' A workbook held in the other family (a new workbook is .xlsx inside) is written through a converted
        ''' copy; the workbook itself stays as it is.
        ''' </summary>
        Private Sub Write(format As WorkbookFormat, workbook As Workbook, output As Stream)
            Dim book As IWorkbook = workbook.Npoi

            If format = WorkbookFormat.Xls Then
                If Not TypeOf book Is HSSFWorkbook Then book = SheetCopier.Convert(book, New HSSFWorkbook())
            Else
                If Not TypeOf book Is XSSFWorkbook Then book = SheetCopier.Convert(book, New XSSFWorkbook())
                DirectCast(book, XSSFWorkbook).WorkbookType = If(format = WorkbookFormat.Xlsm, XSSFWorkbookType.XLSM, XSSFWorkbookType.XLSX)
            End If

            ' Formula results are stored with the formulas, as Excel stores them, for readers that do not calculate.
            Dim evaluator As IFormulaEvaluator = book.GetCreationHelper().CreateFormulaEvaluator()
            For i As Integer = 0 To book.NumberOfSheets - 1
                Dim rowEnum As IEnumerator = book.GetSheetAt(i).GetRowEnumerator()
                While rowEnum.MoveNext()
                    For Each cell As ICell In DirectCast(rowEnum.Current, IRow).Cells
                        If cell.CellType <> CellType.Formula Then Continue For
                        Try
                            evaluator.EvaluateFormulaCell(cell)
                        Catch ex As Exception
                            ' A formula NPOI cannot calculate is left to Excel, which recalculates on opening.
                        End Try
                    Next
                End While
            Next

            ' One selected tab, the active one: copied sheets carry their source's selection, and Excel opens
            ' several selected tabs as a group.
            If book.NumberOfSheets > 0 Then
                Dim active As Integer = Math.Max(0, Math.Min(book.ActiveSheetIndex, book.NumberOfSheets - 1))
                book.SetActiveSheet(active)
                For i As Integer = 0 To book.NumberOfSheets - 1
                    book.GetSheetAt(i).IsSelected = (i = active)
                Next
            End If

            book.Write(output, True)
        End Sub

        Private Function RunWithTimeout(Of T)(work As Func(Of T), timeout As TimeSpan?) As T
            If Not timeout.HasValue Then Return work()

            Dim job As Task(Of T) = Task.Run(work)
            Try
                If Not job.Wait(timeout.Value) Then
                    Throw New TimeoutException($"The workbook was not read or written within {timeout.Value}.")
                End If
            Catch ex As AggregateException
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
            Return job.Result
        End Function

    End Module

End Namespace
