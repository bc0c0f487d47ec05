Imports System.IO
Imports System.ComponentModel
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders.OpenXml.Xlsx
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders.OpenXml.Xlsm
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders.Xls
Imports Telerik.Windows.Documents.Spreadsheet.Formatting.FormatStrings
Imports Telerik.Windows.Documents.Spreadsheet.Model
Imports Telerik.Windows.Documents.Spreadsheet.Utilities

Namespace Progress
''' <summary>
''' Keeps one current workbook and worksheet in its properties. Most methods read or replace these
''' rather than passing them around, so the order of calls decides which book and sheet a later cell
''' write lands in. Errors are caught in each method and passed to WriteErrorMessage. Failures come
''' back as Nothing, False or an empty collection, not as exceptions.
''' </summary>
Public Class ExcelPro

#Region "Public Properties"

    ''' <summary>
    ''' The workbook that CreateExcelBook, CopyExcelBook and SaveSecondXlFile replace, and that
    ''' SaveExcelBook exports on its stream path.
    ''' </summary>
    Public Property Book As Workbook
    ''' <summary>
    ''' Target worksheet for HeaderReport and NewCellSelection, and the source of the last column
    ''' when a column range ends in "*".
    ''' </summary>
    Public Property Sheet As Worksheet
    ''' <summary>
    ''' Set by SaveSecondXlFile to the used range of the sheet it clears.
    ''' </summary>
    Public Property CellSelection As CellSelection
    Public Property MasterSheet As String
    ''' <summary>
    ''' Set by SaveSecondXlFile to the sheet name it prepared.
    ''' </summary>
    Public Property UsedSheet As String
    Public Property ReportNum As Integer
    Public Property PageNum As Integer
    Public Property Pages As List(Of String)
    Public Property Rows As ExcelRows
    Public Property Columns As ExcelColumns
    Public Property Report As BindingList(Of XlGlobal.ReportRange)

#End Region

#Region "New"

    ''' <summary>
    ''' Leaves Rows, Columns and Report as Nothing, so callers using this constructor must assign
    ''' them before use.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only a True argument creates the Rows, Columns and Report containers; False behaves like the
    ''' parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal xd1 As Boolean)
        If xd1 Then
            Rows = New ExcelRows : Columns = New ExcelColumns
            Report = New BindingList(Of XlGlobal.ReportRange)
        End If
    End Sub

#End Region

#Region "Excel Functions"

    ''' <summary>
    ''' Returns a workbook loaded from sFile, or Nothing if the file is locked or anything fails. A
    ''' missing file is first created through CreateExcelBook, which also replaces Book and Sheet as
    ''' a side effect. The returned workbook is not stored in Book; callers assign it themselves.
    ''' </summary>
    Public Function OpenExcelBook(ByVal sFile As String, ByVal sheetName As String, Optional ByVal loadFromByteArray As Boolean = False) As Workbook

        Try
            If File.Exists(sFile) Then
                ' A locked file is reported to the user in a topmost message box and not read, so
                ' no partial import happens.
                If FileInUse(sFile, False) Then
                    Dim msg = LangString("Msg_FileInUse", False)
                    ShowOnTop(msg.Replace("{0}", sFile),
                                    FormTitle(True),
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return Nothing
                End If
            Else
                ' Creating the file here lets the import below run on the new empty workbook
                ' instead of failing on a missing path.
                If Not CreateExcelBook(sFile, sheetName) Then
                    Return Nothing
                End If
            End If

            ExcelProHelpers.SetProcessDpiAwareness(ExcelProHelpers.Process_DPI_Awareness.Process_DPI_Unaware)

            Dim wb As Workbook
            ' The byte-array path reads the whole file into memory; the stream path reads
            ' sequentially with a 32 KB buffer and allows other readers. Both pick the provider
            ' from the file extension.
            If loadFromByteArray Then
                Dim provider As IBinaryWorkbookFormatProvider = GetBinaryFormatProvider(sFile)
                Dim rawData() As Byte = File.ReadAllBytes(sFile)
                wb = provider.Import(rawData)
            Else
                Dim provider As IWorkbookFormatProvider = GetFormatProvider(sFile)
                Using input = New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.Read, 32768, FileOptions.SequentialScan)
                    ' The import is given a 30-second timeout.
                    wb = provider.Import(input, TimeSpan.FromSeconds(30))
                End Using
            End If

            ' The name carries the full path, so later saves and messages can tell which file the
            ' book came from.
            wb.Name = sFile
            Return wb
        Catch ex As UnauthorizedAccessException
            WriteErrorMessage(ex, True, NameOf(OpenExcelBook), MessageBoxIcon.Hand)
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(OpenExcelBook), MessageBoxIcon.Hand)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a workbook with a single sheet, makes it the current Book and Sheet, and writes it to
    ''' xFile. The result is True only when the saved file exists afterwards.
    ''' </summary>
    Public Function CreateExcelBook(ByVal xFile As String, Optional ByVal sheetName As String = Nothing) As Boolean

        Try
            ExcelProHelpers.SetProcessDpiAwareness(ExcelProHelpers.Process_DPI_Awareness.Process_DPI_Unaware)

            Book = New Workbook With {.Name = xFile}
            Sheet = Book.Worksheets.Add
            ' Only a Nothing name falls back to the default; an empty string is used as given.
            Sheet.Name = If(sheetName, "UC-Sheet1")

            Return SaveExcelBook(xFile)
        Catch ex As UnauthorizedAccessException
            WriteErrorMessage(ex, True, NameOf(CreateExcelBook), MessageBoxIcon.Hand)
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(CreateExcelBook), MessageBoxIcon.Hand)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Chooses the reader or writer by extension, ignoring case. ".xls" and ".xlsm" get their own
    ''' providers. Any other extension, or none, gets the xlsx provider, and so does a path whose
    ''' extension cannot be read.
    ''' </summary>
    Private Function GetFormatProvider(ByVal xFile As String) As IWorkbookFormatProvider
        Try
            Select Case Path.GetExtension(xFile).ToUpper
                Case ".XLS"
                    Return New XlsFormatProvider()
                Case ".XLSM"
                    Return New XlsmFormatProvider()
                Case Else 'ClsWbFormat.XLSX
                    Return New XlsxFormatProvider()
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(GetFormatProvider), MessageBoxIcon.Hand)
        End Try

        Return New XlsxFormatProvider()
    End Function

    ''' <summary>
    ''' Same extension rules as GetFormatProvider, but returns the byte-array interface used by the
    ''' byte-based open and save paths.
    ''' </summary>
    Public Function GetBinaryFormatProvider(ByVal xFile As String) As IBinaryWorkbookFormatProvider
        Try
            Select Case Path.GetExtension(xFile).ToUpper
                Case ".XLS"
                    Return New XlsFormatProvider()
                Case ".XLSM"
                    Return New XlsmFormatProvider()
                Case Else 'ClsWbFormat.XLSX
                    Return New XlsxFormatProvider()
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(GetBinaryFormatProvider), MessageBoxIcon.Hand)
        End Try

        Return New XlsxFormatProvider()
    End Function

    ''' <summary>
    ''' Writes a new file that holds at most one sheet of wb: the one named by sheetName, copied
    ''' with its name. Without a sheet name the new file contains one empty default sheet. The new
    ''' workbook replaces Book before saving, so later calls work on the copy, not on wb.
    ''' </summary>
    Public Function CopyExcelBook(ByVal wb As Workbook, ByVal newFileName As String, Optional ByVal sheetName As String = Nothing) As Boolean
        Try
            ExcelProHelpers.SetProcessDpiAwareness(ExcelProHelpers.Process_DPI_Awareness.Process_DPI_Unaware)

            Dim ŵd As New Workbook With {.Name = newFileName}
            Dim ŵs = ŵd.Worksheets.Add

            If Not String.IsNullOrEmpty(sheetName) Then
                ŵs.CopyFrom(wb.Worksheets(sheetName))
                ŵs.Name = sheetName
            End If

            Book = ŵd
            Return SaveExcelBook(newFileName)
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(CopyExcelBook), MessageBoxIcon.Hand)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' The byte-array path runs only when saveAsByteArray is True and wb is given, and then exports
    ''' wb. Otherwise the wb argument is ignored and the Book property is exported. FileMode.Create
    ''' overwrites an existing file.
    ''' </summary>
    Public Function SaveExcelBook(ByVal sFile As String, Optional ByVal saveAsByteArray As Boolean = False, Optional wb As Workbook = Nothing) As Boolean
        Try
            If saveAsByteArray AndAlso wb IsNot Nothing Then
                Dim provider As IBinaryWorkbookFormatProvider = GetBinaryFormatProvider(sFile)
                Dim wBook() As Byte = provider.Export(wb)

                File.WriteAllBytes(sFile, wBook)
            Else
                Dim provider As IWorkbookFormatProvider = GetFormatProvider(sFile)
                Using output = New FileStream(sFile, FileMode.Create)
                    provider.Export(Book, output, TimeSpan.FromSeconds(30))
                End Using
            End If

            ' Reports success by checking that the file is present after writing.
            Return File.Exists(sFile)

        Catch ex As UnauthorizedAccessException
            WriteErrorMessage(ex, True, NameOf(SaveExcelBook), MessageBoxIcon.Hand)
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(SaveExcelBook), MessageBoxIcon.Hand)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Prepares the secondary output workbook and leaves it open as Book and Sheet. The workbook is
    ''' not saved here; a later SaveExcelBook call writes it. export is passed ByRef so the caller
    ''' sees export.File changed to the new path. An empty SecondFile makes this return False
    ''' without doing anything.
    ''' </summary>
    Public Function SaveSecondXlFile(ByRef export As XlGlobal.XlExport, ByVal sheet As String, Optional ByVal clearContent As Boolean = False) As Boolean

        Try
            If Not String.IsNullOrEmpty(export.SecondFile) Then
                ' The output folder is chosen in this order: the start parameter OutputPath, then
                ' the report's OutputFile path, else the folder of SecondFile. Only the file name
                ' of the generated name is kept.
                Dim dir As String = Path.GetDirectoryName(export.SecondFile)

                With AppStartParameter
                    Dim fName As String = NewExcelBookName(export.SecondFile, True)

                    If Not String.IsNullOrWhiteSpace(.OutputPath) Then
                        dir = .OutputPath
                    ElseIf ExcelReport.OutputFile IsNot Nothing AndAlso
                        Not String.IsNullOrWhiteSpace(ExcelReport.OutputFile.Path) Then
                        dir = ExcelReport.OutputFile.Path
                    End If

                    fName = Path.Combine(dir, Path.GetFileName(fName))

                    ' The new file's content is seeded from SecondFile if it exists, otherwise
                    ' from export.File, otherwise from a fresh one-sheet book. File.Copy does not
                    ' overwrite, so an existing target raises an error, which is logged, and the
                    ' method returns False.
                    If File.Exists(export.SecondFile) Then
                        File.Copy(export.SecondFile, fName)
                    ElseIf File.Exists(export.File) Then
                        File.Copy(export.File, fName)
                    ElseIf Not CreateExcelBook(fName, sheet) Then
                        Return False
                    End If

                    Book = OpenExcelBook(fName, sheet)

                    ' If the sheet already exists, its used cells are cleared when clearContent is
                    ' set or the file name starts with "Second_NameLess". A missing sheet is added
                    ' empty instead.
                    If ExcelSheetExists(Book, sheet) Then
                        Me.Sheet = Book.Worksheets.Item(sheet)

                        Dim fiName As String = Path.GetFileName(fName)

                        If clearContent OrElse fiName.StartsWith(String.Format("Second_{0}", "NameLess")) Then
                            CellSelection = Me.Sheet.Cells.Item(Me.Sheet.UsedCellRange)
                            CellSelection.Clear(ClearType.All)
                        End If
                    Else
                        Me.Sheet = Book.Worksheets.Add
                        Me.Sheet.Name = sheet
                    End If

                    UsedSheet = sheet
                    export.File = fName
                    Return True
                End With
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(SaveSecondXlFile), MessageBoxIcon.Hand)
        End Try

        Return False
    End Function

#End Region

#Region "Excel worksheetfunction"

    ''' <summary>
    ''' Compares names with invariant culture, ignoring case, so "Data" matches "DATA". An empty or
    ''' Nothing name gives False without looking at the workbook.
    ''' </summary>
    Public Function ExcelSheetExists(ByVal wb As Workbook, ByVal wsName As String) As Boolean
        Try
            If Not String.IsNullOrEmpty(wsName) Then
                Return wb.Worksheets.Any(Function(x) x.Name.Equals(wsName, StringComparison.InvariantCultureIgnoreCase))
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(ExcelSheetExists), MessageBoxIcon.Hand)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns True both when the sheet was added and when it already existed. In the second case
    ''' Sheet is left unchanged and no move takes place. A new sheet becomes the current Sheet, and
    ''' only a new sheet is moved to toPos.
    ''' </summary>
    Public Function AddExcelSheet(ByVal wb As Workbook, ByVal wsName As String, Optional ByVal wsMove As Boolean = False, Optional ByVal toPos As Integer = -1) As Boolean
        Try
            If Not ExcelSheetExists(wb, wsName) Then
                Sheet = wb.Worksheets.Add
                Sheet.Name = wsName

                If wsMove Then
                    MoveExcelSheet(Sheet, toPos)
                End If
            End If

            Return True
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(AddExcelSheet), MessageBoxIcon.Hand)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Finds the sheet's index by reference, not by name, and moves that one sheet to toPos.
    ''' Nothing happens if the sheet is not in its own workbook's list.
    ''' </summary>
    Public Sub MoveExcelSheet(ByVal ws As Worksheet, ByVal toPos As Integer)
        Try
            Dim wb = ws.Workbook
            For i As Integer = 0 To wb.Worksheets.Count - 1
                If wb.Worksheets.Item(i) Is ws Then
                    wb.Sheets.Move(i, 1, toPos)
                    Exit For
                End If
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(MoveExcelSheet), MessageBoxIcon.Hand)
        End Try
    End Sub

#End Region

#Region "Report worksheetfunctions"

    ''' <summary>
    ''' Turns a 1-based row spec into 0-based row indices as strings. For example, "1,3-5" gives
    ''' "0","2","3","4", and "8-*" gives "7" through "19999", because "*" is replaced by 20000. A
    ''' range is skipped whole if either end is not an integer, and a reversed range such as "5-3"
    ''' adds nothing.
    ''' </summary>
    Private Function GetExcelRowList(ByVal searchStr As String) As List(Of String)
        Try
            If Not String.IsNullOrEmpty(searchStr) Then
                Dim list As New List(Of String)
                Dim ret As New List(Of String)

                If String.IsNullOrEmpty(searchStr) Then Return ret

                list = searchStr.Split(",").ToList

                For Each Str As String In list
                    If Str.Contains("-") Then
                        Dim num1 As String = Str.Substring(0, Str.IndexOf("-"))
                        Dim num2 As String = Str.Substring(Str.IndexOf("-") + 1)
                        Dim Num As Integer

                        If num2.Equals("*") Then
                            Num = 20000
                            num2 = Num.ToString
                        End If

                        ' Num only receives the parse results; the loop bounds are converted again
                        ' from the strings.
                        If Integer.TryParse(num1, Num) AndAlso Integer.TryParse(num2, Num) Then
                            For i As Integer = CInt(num1) - 1 To CInt(num2) - 1
                                ret.Add(i.ToString)
                            Next
                        End If
                    Else
                        ' A single entry goes through Val, so "12abc" yields 11. Text with no
                        ' leading digits gives -1 and is dropped.
                        Dim Num = CInt(Val(Str)) - 1
                        If Num > -1 Then ret.Add(Num.ToString)
                    End If
                Next

                Return ret
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(GetExcelRowList), MessageBoxIcon.Hand)
        End Try

        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Returns a one-entry dictionary that maps a column letter to its 0-based index. Both "3" and
    ''' "C" give {"C", 2}. For "0" or a negative number the name stays Nothing, which a Dictionary
    ''' rejects, so the error is logged without a message box and an empty dictionary is returned.
    ''' </summary>
    Public Function GetColumnDictionary(ByVal column As String) As Dictionary(Of String, Integer)
        Try
            If Not String.IsNullOrEmpty(column) Then
                Dim colName As String = Nothing
                Dim colIndex As Integer = -1

                If Integer.TryParse(column, Nothing) Then
                    colIndex = Integer.Parse(column) - 1

                    If colIndex > -1 Then
                        colName = NameConverter.ConvertColumnIndexToName(colIndex)
                    End If
                Else
                    colName = column
                    colIndex = NameConverter.ConvertColumnNameToIndex(colName)
                End If

                Return New Dictionary(Of String, Integer) From {{colName, colIndex}}
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, False, NameOf(GetColumnDictionary), MessageBoxIcon.Hand)
        End Try

        Return New Dictionary(Of String, Integer)
    End Function

    ''' <summary>
    ''' Expands a comma-separated column spec into single-entry dictionaries of letter and 0-based
    ''' index. Numbers and letters can be mixed, and ranges include both ends: "B-D" gives
    ''' {B,1},{C,2},{D,3}, and "2-C" gives the same as "B-C".
    ''' </summary>
    Private Function GetColumnListDictionary(ByVal search As String) As List(Of Dictionary(Of String, Integer))
        Try
            If Not String.IsNullOrEmpty(search) Then
                Dim list As New List(Of String)
                Dim ret As New List(Of Dictionary(Of String, Integer))

                list = search.Split(",").ToList

                For Each Str As String In list
                    If Str.Contains("-") Then
                        Dim num1, num2 As Integer
                        Dim StrN1 As String = Str.Substring(0, Str.IndexOf("-"))
                        Dim StrN2 As String = Str.Substring(Str.IndexOf("-") + 1)

                        If StrN2.Equals("*") Then
                            ' "*" as the end of a range stands for the last column of the current
                            ' Sheet, so Sheet must be set before this method is called.
                            StrN2 = NameConverter.ConvertColumnIndexToName(Sheet?.Columns?.Count - 1)
                        End If

                        If IsNumeric(StrN1) Then
                            num1 = CInt(StrN1) - 1
                        Else
                            num1 = NameConverter.ConvertColumnNameToIndex(StrN1)
                        End If

                        If IsNumeric(StrN2) Then
                            num2 = CInt(StrN2) - 1
                        Else
                            num2 = NameConverter.ConvertColumnNameToIndex(StrN2)
                        End If

                        For i As Integer = num1 To num2
                            ret.Add(New Dictionary(Of String, Integer) From {{NameConverter.ConvertColumnIndexToName(i), i}})
                        Next
                    Else
                        If IsNumeric(Str) Then
                            ret.Add(New Dictionary(Of String, Integer) From {{NameConverter.ConvertColumnIndexToName(CInt(Str) - 1), CInt(Str) - 1}})
                        Else
                            ret.Add(New Dictionary(Of String, Integer) From {{Str, NameConverter.ConvertColumnNameToIndex(Str)}})
                        End If
                    End If
                Next

                Return ret
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(GetColumnListDictionary), MessageBoxIcon.Hand)
        End Try

        Return New List(Of Dictionary(Of String, Integer))
    End Function

    ''' <summary>
    ''' Builds one ReportRange per design entry, named by the entry's position. Entries with Use
    ''' False are still added but have no Cells, which keeps list positions aligned with the design.
    ''' A row list longer than the column list gives one cell per row in a single column, for
    ''' example Row "3-5", Column "B" gives rows 2, 3 and 4 in column 1. A longer column list gives
    ''' one cell per column, and equal counts give only the first pair.
    ''' </summary>
    Public Function GetReportRangePro(ByVal xlDesign As ExcelDesign) As BindingList(Of XlGlobal.ReportRange)
        Try
            Dim ret As New BindingList(Of XlGlobal.ReportRange)

            For Each r As Excel_Report In xlDesign?.Report
                Dim idx As Integer = xlDesign.Report.IndexOf(r)
                Dim repr As New XlGlobal.ReportRange With {.Name = idx, .Description = r.Description}
                Dim rows As List(Of String) = GetExcelRowList(r.Row)
                Dim cols As List(Of Dictionary(Of String, Integer)) = GetColumnListDictionary(r.Column)

                If r.Use Then
                    If rows?.Count > 0 OrElse cols?.Count > 0 Then
                        If rows IsNot Nothing AndAlso cols IsNot Nothing Then
                            If rows.Count > cols.Count Then
                                repr.Cells = New BindingList(Of XlGlobal.ReportCell)

                                For j As Integer = 0 To rows.Count - 1
                                    ' The column comes from the raw Column text through
                                    ' ColumnIndexPro, not from the parsed column list.
                                    repr.Cells.Add(New XlGlobal.ReportCell With {.Row = CInt(rows(j)),
                                                   .Column = ColumnIndexPro(r.Column)})
                                Next
                            ElseIf cols.Count > rows.Count Then
                                repr.Cells = New BindingList(Of XlGlobal.ReportCell)

                                For j As Integer = 0 To cols.Count - 1
                                    repr.Cells.Add(New XlGlobal.ReportCell With {.Row = If(rows.Count > 0, CInt(rows(0)), -1),
                                                   .Column = cols(j).Values(0),
                                                   .ColLetter = cols(j).Keys(0)})
                                Next
                            ElseIf cols.Count = rows.Count Then
                                ' With equal counts only the first row and first column are used,
                                ' so a spec such as Row "5", Column "C" yields the single cell at
                                ' row 4, column 2.
                                repr.Cells = New BindingList(Of XlGlobal.ReportCell) From {
                                    New XlGlobal.ReportCell With {.Row = CInt(rows(0)),
                                                                  .Column = cols(0).Values(0),
                                                                  .ColLetter = cols(0).Keys(0)}}
                            End If
                        ElseIf rows IsNot Nothing Then
                            repr.Cells = New BindingList(Of XlGlobal.ReportCell)

                            For Each ro In rows
                                repr.Cells.Add(New XlGlobal.ReportCell With {.Row = CInt(ro)})
                            Next
                        ElseIf cols IsNot Nothing Then
                            repr.Cells = New BindingList(Of XlGlobal.ReportCell)

                            For j As Integer = 0 To cols.Count - 1
                                repr.Cells.Add(New XlGlobal.ReportCell With {.Column = cols(j).Values(0),
                                                                             .ColLetter = cols(j).Keys(0)})
                            Next
                        End If
                    End If
                End If

                ret.Add(repr)
            Next

            Return ret
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(GetReportRangePro), MessageBoxIcon.Hand)
        End Try

        Return New BindingList(Of XlGlobal.ReportRange)
    End Function

    ''' <summary>
    ''' Converts one column spec to a 0-based index. A number goes through Val, so "3" gives 2. A
    ''' letter name is converted by NameConverter, so "C" gives 2 even though Val first produced -1.
    ''' An empty string gives -1.
    ''' </summary>
    Private Function ColumnIndexPro(ByVal col As String) As Integer
        Try
            Dim colIndex As Integer = CInt(Val(col)) - 1
            If Not String.IsNullOrEmpty(col) AndAlso Not IsNumeric(col) Then
                colIndex = NameConverter.ConvertColumnNameToIndex(col)
            End If
            Return colIndex
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(ColumnIndexPro), MessageBoxIcon.Hand)
        End Try

        Return -1
    End Function

    ''' <summary>
    ''' Checks the resulting value type, so the test reflects what the cell evaluates to, not only
    ''' whether text was typed into it.
    ''' </summary>
    Public Function IsEmpty(ByVal cs As CellSelection) As Boolean
        Return cs.GetValue.Value.ResultValueType = CellValueType.Empty
    End Function

    ''' <summary>
    ''' Writes the current dimension's trace values into the header cells of the enabled header
    ''' trace fields whose names match. Names are compared exactly for QUINDOS imports and
    ''' case-insensitively otherwise. Only empty cells are written, so template text is kept. The
    ''' result is True unless an exception occurs, even when nothing was written.
    ''' </summary>
    Public Function HeaderReport(ByVal isColumn As Boolean, ByVal index As Integer) As Boolean
        Try
            If AllDimensions(ListIndex).ExcelTraces?.Count > 0 Then
                For Each xTra In AllDimensions(ListIndex).ExcelTraces
                    For Each xHead As XlHeaderTraceField In ExcelReport.TraceFields.HeaderTraceFields
                        If xHead.Use Then
                            Dim xtraName As String
                            Dim headName As String

                            If AppSettings.Import = ImportType.QUINDOS Then
                                xtraName = xTra.Name : headName = xHead.Name
                            Else
                                xtraName = xTra.Name.ToUpper : headName = xHead.Name.ToUpper
                            End If

                            If xtraName = headName Then
                                Dim rw As Integer, col As Integer

                                ' In column mode a row of "*" takes index and the column is fixed.
                                ' Otherwise a column of "*" takes index and the row is fixed. For
                                ' example, isColumn True, XlRow "*", XlColumn "B", index 4 writes
                                ' to cell (4, 1). Configured rows are 1-based and are reduced by
                                ' one.
                                If isColumn Then
                                    If xHead.XlRow.Equals("*") Then
                                        rw = index
                                    ElseIf Integer.TryParse(xHead.XlRow, rw) Then
                                        rw = Integer.Parse(xHead.XlRow) - 1
                                    Else
                                        rw = -1
                                    End If

                                    col = GetColumnDictionary(xHead.XlColumn).Values(0)
                                Else
                                    If Integer.TryParse(xHead.XlRow, rw) Then
                                        rw = Integer.Parse(xHead.XlRow) - 1
                                    Else
                                        rw = -1
                                    End If

                                    If xHead.XlColumn.Equals("*") Then
                                        col = index
                                    Else
                                        col = GetColumnDictionary(xHead.XlColumn).Values(0)
                                    End If
                                End If

                                If rw > -1 AndAlso col > -1 Then
                                    Dim cell As CellSelection = Sheet.Cells(rw, col)

                                    If IsEmpty(cell) Then
                                        ' The parsed ValidDateTime is handed to WriteDateTime, so
                                        ' a date-like value is parsed once and written as a date.
                                        ' Anything else is stored as text.
                                        Dim vdt As New ValidDateTime(xTra.Value, Nothing)
                                        If vdt.Valid Then
                                            WriteDateTime(cell, xTra.Value, vdt)
                                        Else
                                            cell.SetValue(xTra.Value)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End If

            Return True
        Catch ex As Exception
            WriteErrorMessage(ex, False, NameOf(HeaderReport), MessageBoxIcon.Hand)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Picks a cell on the current Sheet. A row or column of -1 means the value stored in the
    ''' ReportCell is used, and an explicit value overrides it: for a cell at (3,2), calling with
    ''' (-1, 5) selects (3,5). Nothing is returned when the ReportCell is Nothing, a resolved index
    ''' is negative, or the cell already has a value and overwrite is False.
    ''' </summary>
    Public Function NewCellSelection(ByVal cell As XlGlobal.ReportCell, ByVal row As Integer, ByVal column As Integer, Optional ByVal overwrite As Boolean = False) As CellSelection
        Try
            If cell IsNot Nothing Then
                If row = -1 Then
                    row = cell.Row
                    If row <= -1 Then Return Nothing
                End If

                If column = -1 Then
                    column = cell.Column
                    If column <= -1 Then Return Nothing
                End If

                Dim cs As CellSelection = Sheet.Cells(row, column)

                If overwrite Then
                    Return cs
                Else
                    If cs.GetValue.Value.ResultValueType = CellValueType.Empty Then
                        Return cs
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(NewCellSelection), MessageBoxIcon.Hand)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Marks a measured value as out of tolerance by red text and/or single underline, depending on
    ''' the two report switches. In-tolerance cells are not touched, so they keep their existing
    ''' font. Characteristics with no tolerance, where the absolute UTOL and LTOL add up to zero,
    ''' are never marked.
    ''' </summary>
    Public Sub CellFontPro(ByVal cs As CellSelection, ByVal curChar As Characteristic)
        Try
            If ExcelReport.RecolorOOTValues OrElse ExcelReport.UnderlineOOTValues Then
                If (Math.Abs(curChar.UTOL) + Math.Abs(curChar.LTOL)) > 0 Then
                    Dim diff As Double = curChar.MEAS - curChar.NOM

                    ' The bonus widens only the upper limit, and LTOL is compared as a signed
                    ' offset, so a lower limit below nominal must be negative. With NOM 10, MEAS
                    ' 10.12, UTOL 0.1, LTOL -0.1: diff 0.12 exceeds 0.1 and the cell is marked.
                    ' With BONUS 0.05 the limit becomes 0.15 and the cell is not marked.
                    If diff > (curChar.UTOL + curChar.BONUS) Or diff < curChar.LTOL Then
                        If ExcelReport.RecolorOOTValues Then
                            cs.SetForeColor(ThemableColor.FromArgb(255, 255, 0, 0))
                        End If

                        If ExcelReport.UnderlineOOTValues Then
                            cs.SetUnderline(UnderlineType.Single)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(CellFontPro), MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Writes s as a date or time when it parses, and as plain text otherwise. A ValidDateTime
    ''' already built by the caller can be passed in to skip parsing again. A Nothing selection is
    ''' ignored.
    ''' </summary>
    Public Sub WriteDateTime(ByVal cs As CellSelection, ByVal s As String, Optional validDT As ValidDateTime = Nothing)
        Try
            If cs IsNot Nothing Then
                If validDT Is Nothing Then validDT = New ValidDateTime(s, Nothing)

                If validDT.Valid Then
                    ' Time-only values are stored as the original string; full dates are stored as
                    ' DateTime values.
                    If validDT.TimeOnly Then
                        cs.SetValue(s)
                    Else
                        cs.SetValue(validDT.DateTime)
                    End If

                    Dim xf = cs.GetFormat.Value

                    ' The parsed format replaces the cell's format only when the cell already has
                    ' a date/time format. Cells whose template format is of another kind keep it.
                    If xf.FormatStringInfo.FormatType.Equals(FormatStringType.DateTime) Then
                        xf = New CellValueFormat(validDT.Format)
                        cs.SetFormat(xf)
                    End If
                Else
                    cs.SetValue(s)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, False, NameOf(WriteDateTime), MessageBoxIcon.Hand)
        End Try
    End Sub

#End Region

End Class
End Namespace
