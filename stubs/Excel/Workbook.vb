' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel), not Excel: a workbook
' and its sheet collections. The workbook's content is an NPOI workbook (XSSF for .xlsx/.xlsm, HSSF
' for .xls) held in memory; Save and SaveAs write it to the file.

Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>The workbook interface the program casts to for Close.</summary>
    Public Interface _Workbook
        Sub Close(Optional SaveChanges As Object = Nothing)
    End Interface

    Public Class Workbook
        Implements _Workbook

        Private ReadOnly app As Application
        ''' <summary>The NPOI workbook holding the content; replaced when SaveAs changes the format.</summary>
        Friend Book As IWorkbook
        ''' <summary>Full path of the file, Nothing until the workbook is first saved.</summary>
        Private filePath As String
        ''' <summary>Name of a workbook never saved (Book1, ...).</summary>
        Private ReadOnly newName As String
        ''' <summary>The sheet that is active: Sheets.Add inserts before it.</summary>
        Friend ActiveSheet As ISheet
        Private ReadOnly sheetObjects As New Dictionary(Of ISheet, Worksheet)
        Private ReadOnly styleCache As New Dictionary(Of String, ICellStyle)

        Friend Sub New(owner As Application, content As IWorkbook, fullPath As String, name As String)
            app = owner
            Book = content
            filePath = fullPath
            newName = name
            Dim active As Integer = content.ActiveSheetIndex
            If active < 0 OrElse active >= content.NumberOfSheets Then active = 0
            ActiveSheet = content.GetSheetAt(active)
        End Sub

        ''' <summary>File name with extension, or Book1 etc. for a workbook never saved.</summary>
        Public ReadOnly Property Name As String
            Get
                Return If(filePath Is Nothing, newName, Path.GetFileName(filePath))
            End Get
        End Property

        ''' <summary>Full path of the file, or the Name of a workbook never saved.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return If(filePath, newName)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Worksheets(Me)
            End Get
        End Property

        ''' <summary>Nothing to bring forward: the stand-in has no window.</summary>
        Public Sub Activate()
        End Sub

        ''' <summary>Writes the workbook to its file, in the format it has.</summary>
        Public Sub Save()
            If filePath Is Nothing Then Throw ExcelError($"'{newName}' has no file yet: save it with SaveAs first.")
            WriteFile(filePath)
        End Sub

        ''' <summary>
        ''' Writes the workbook to Filename, which becomes its file. FileFormat picks .xls (xlExcel8),
        ''' .xlsx (xlOpenXMLWorkbook) or .xlsm (xlOpenXMLWorkbookMacroEnabled); left out, the workbook
        ''' keeps the format it has, as in Excel. An existing file is overwritten.
        ''' </summary>
        Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing)
            Dim fullPath As String = Path.GetFullPath(CStr(Filename))
            If Given(FileFormat) Then
                Select Case CType(CInt(FileFormat), XlFileFormat)
                    Case XlFileFormat.xlExcel8
                        If Not TypeOf Book Is HSSFWorkbook Then ChangeFormat(New HSSFWorkbook())
                    Case XlFileFormat.xlOpenXMLWorkbook, XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                        Dim kind As XSSFWorkbookType = If(CInt(FileFormat) = XlFileFormat.xlOpenXMLWorkbookMacroEnabled, XSSFWorkbookType.XLSM, XSSFWorkbookType.XLSX)
                        If TypeOf Book Is XSSFWorkbook Then
                            DirectCast(Book, XSSFWorkbook).WorkbookType = kind
                        Else
                            ChangeFormat(New XSSFWorkbook(kind))
                        End If
                    Case Else
                        Throw ExcelError($"File format {FileFormat} is not served by this stand-in.")
                End Select
            End If
            WriteFile(fullPath)
            filePath = fullPath
        End Sub

        ''' <summary>
        ''' Closes the workbook. SaveChanges True saves it first; False or left out closes it without
        ''' saving (Excel would ask when alerts are on; the stand-in never asks).
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing) Implements _Workbook.Close
            If Given(SaveChanges) AndAlso CBool(SaveChanges) Then Save()
            app.Workbooks.Remove(Me)
        End Sub

#Region "Sheets and styles, for the other classes"

        ''' <summary>The one Worksheet object for an NPOI sheet, so a sheet keeps its identity.</summary>
        Friend Function SheetObject(sheet As ISheet) As Worksheet
            Dim ws As Worksheet = Nothing
            If Not sheetObjects.TryGetValue(sheet, ws) Then
                ws = New Worksheet(Me, sheet)
                sheetObjects.Add(sheet, ws)
            End If
            Return ws
        End Function

        Friend Sub ForgetSheet(sheet As ISheet)
            sheetObjects.Remove(sheet)
        End Sub

        ''' <summary>
        ''' A cell style like the cell's present one with one attribute changed: "NumberFormat",
        ''' "FontName", "Bold", "Underline" or "Color". Styles are cached, so formatting many cells
        ''' alike adds one style, not one per cell.
        ''' </summary>
        Friend Function StyleWith(baseStyle As ICellStyle, attribute As String, value As Object) As ICellStyle
            Dim key As String = $"{baseStyle.Index}|{attribute}|{value}"
            Dim style As ICellStyle = Nothing
            If styleCache.TryGetValue(key, style) Then Return style
            style = Book.CreateCellStyle()
            style.CloneStyleFrom(baseStyle)
            If attribute = "NumberFormat" Then
                style.DataFormat = Book.CreateDataFormat().GetFormat(CStr(value))
            Else
                Dim font As IFont = Book.CreateFont()
                font.CloneStyleFrom(baseStyle.GetFont(Book))
                Select Case attribute
                    Case "FontName" : font.FontName = CStr(value)
                    Case "Bold" : font.IsBold = CBool(value)
                    Case "Underline" : font.Underline = UnderlineType(value)
                    Case "Color" : SetFontColor(font, CInt(value))
                End Select
                style.SetFont(font)
            End If
            styleCache.Add(key, style)
            Return style
        End Function

        ''' <summary>Excel's Underline values (True, xlUnderlineStyle...) as NPOI's underline types.</summary>
        Private Shared Function UnderlineType(value As Object) As FontUnderlineType
            If TypeOf value Is Boolean Then Return If(CBool(value), FontUnderlineType.Single, FontUnderlineType.None)
            Select Case CInt(value)
                Case 2 : Return FontUnderlineType.Single
                Case -4119 : Return FontUnderlineType.Double
                Case 4 : Return FontUnderlineType.SingleAccounting
                Case 5 : Return FontUnderlineType.DoubleAccounting
                Case -4142 : Return FontUnderlineType.None
                Case Else : Throw ExcelError($"Underline value {value} is not an Excel underline style.")
            End Select
        End Function

        ''' <summary>NPOI's underline types back as Excel's values.</summary>
        Friend Shared Function ExcelUnderline(type As FontUnderlineType) As Integer
            Select Case type
                Case FontUnderlineType.Single : Return 2
                Case FontUnderlineType.Double : Return -4119
                Case FontUnderlineType.SingleAccounting : Return 4
                Case FontUnderlineType.DoubleAccounting : Return 5
                Case Else : Return -4142
            End Select
        End Function

        ''' <summary>Sets a font's colour from an OLE colour (&amp;HBBGGRR), as Excel's Font.Color takes it.</summary>
        Private Sub SetFontColor(font As IFont, oleColor As Integer)
            Dim r As Byte = CByte(oleColor And &HFF)
            Dim g As Byte = CByte((oleColor >> 8) And &HFF)
            Dim b As Byte = CByte((oleColor >> 16) And &HFF)
            If TypeOf font Is XSSFFont Then
                Dim color As New XSSFColor()
                color.SetRgb(New Byte() {r, g, b})
                DirectCast(font, XSSFFont).SetColor(color)
            Else
                ' .xls files hold colours in a palette of 56; the nearest one is taken.
                font.Color = DirectCast(Book, HSSFWorkbook).GetCustomPalette().FindSimilarColor(r, g, b).Indexed
            End If
        End Sub

        ''' <summary>A font's colour as an OLE colour (&amp;HBBGGRR).</summary>
        Friend Function FontColor(font As IFont) As Integer
            Dim rgb As Byte() = Nothing
            If TypeOf font Is XSSFFont Then
                Dim color As XSSFColor = DirectCast(font, XSSFFont).GetXSSFColor()
                If color IsNot Nothing Then rgb = color.RGB
            Else
                Dim color = DirectCast(Book, HSSFWorkbook).GetCustomPalette().GetColor(font.Color)
                If color IsNot Nothing Then rgb = color.RGB
            End If
            If rgb Is Nothing OrElse rgb.Length < 3 Then Return 0
            Return rgb(0) Or (CInt(rgb(1)) << 8) Or (CInt(rgb(2)) << 16)
        End Function

#End Region

#Region "Files"

        ''' <summary>Reads a workbook file whole into an NPOI workbook; the file is not held open.</summary>
        Friend Shared Function ReadFile(fullPath As String) As IWorkbook
            Using stream As New MemoryStream(File.ReadAllBytes(fullPath))
                Return WorkbookFactory.Create(stream)
            End Using
        End Function

        Private Sub WriteFile(fullPath As String)
            Dim active As Integer = Math.Max(0, Book.GetSheetIndex(ActiveSheet))
            Book.SetActiveSheet(active)
            For i As Integer = 0 To Book.NumberOfSheets - 1
                Book.GetSheetAt(i).IsSelected = (i = active)
            Next
            Using stream As New FileStream(fullPath, FileMode.Create, FileAccess.Write)
                Book.Write(stream, False)
            End Using
        End Sub

        ''' <summary>
        ''' Moves the content into a workbook of another format (.xls to .xlsx or back) for SaveAs:
        ''' sheets, cell values and formulas, number formats, fonts (name, size, bold, italic,
        ''' underline) and column widths. Cells beyond the new format's limits are dropped.
        ''' </summary>
        Private Sub ChangeFormat(target As IWorkbook)
            Dim styles As New Dictionary(Of Short, ICellStyle)
            Dim maxRows As Integer = target.SpreadsheetVersion.MaxRows
            Dim maxColumns As Integer = target.SpreadsheetVersion.MaxColumns
            Dim newSheets As New Dictionary(Of ISheet, ISheet)
            For i As Integer = 0 To Book.NumberOfSheets - 1
                Dim source As ISheet = Book.GetSheetAt(i)
                Dim copy As ISheet = target.CreateSheet(source.SheetName)
                newSheets.Add(source, copy)
                Dim lastColumn As Integer = -1
                For Each row As IRow In source
                    If row.RowNum >= maxRows Then Continue For
                    Dim newRow As IRow = copy.CreateRow(row.RowNum)
                    For Each cell As ICell In row.Cells
                        If cell.ColumnIndex >= maxColumns Then Continue For
                        lastColumn = Math.Max(lastColumn, cell.ColumnIndex)
                        Dim newCell As ICell = newRow.CreateCell(cell.ColumnIndex)
                        CopyCellValue(cell, newCell)
                        If cell.CellStyle.Index <> 0 Then newCell.CellStyle = CopyStyle(cell.CellStyle, target, styles)
                    Next
                Next
                For c As Integer = 0 To lastColumn
                    copy.SetColumnWidth(c, source.GetColumnWidth(c))
                Next
            Next
            For Each ws As Worksheet In sheetObjects.Values
                ws.Sheet = newSheets(ws.Sheet)
            Next
            Dim keep As New Dictionary(Of ISheet, Worksheet)(sheetObjects)
            sheetObjects.Clear()
            For Each pair In keep
                sheetObjects.Add(newSheets(pair.Key), pair.Value)
            Next
            ActiveSheet = newSheets(ActiveSheet)
            styleCache.Clear()
            Book = target
        End Sub

        Private Shared Sub CopyCellValue(source As ICell, target As ICell)
            Select Case source.CellType
                Case CellType.Numeric : target.SetCellValue(source.NumericCellValue)
                Case CellType.String : target.SetCellValue(source.StringCellValue)
                Case CellType.Boolean : target.SetCellValue(source.BooleanCellValue)
                Case CellType.Error : target.SetCellErrorValue(source.ErrorCellValue)
                Case CellType.Formula
                    Try
                        target.SetCellFormula(source.CellFormula)
                    Catch ex As Exception
                        ' A formula the other format cannot hold keeps its last result.
                        Select Case source.CachedFormulaResultType
                            Case CellType.Numeric : target.SetCellValue(source.NumericCellValue)
                            Case CellType.String : target.SetCellValue(source.StringCellValue)
                            Case CellType.Boolean : target.SetCellValue(source.BooleanCellValue)
                        End Select
                    End Try
            End Select
        End Sub

        Private Function CopyStyle(source As ICellStyle, target As IWorkbook, styles As Dictionary(Of Short, ICellStyle)) As ICellStyle
            Dim style As ICellStyle = Nothing
            If styles.TryGetValue(source.Index, style) Then Return style
            style = target.CreateCellStyle()
            style.DataFormat = target.CreateDataFormat().GetFormat(source.GetDataFormatString())
            Dim sourceFont As IFont = source.GetFont(Book)
            Dim font As IFont = target.CreateFont()
            font.FontName = sourceFont.FontName
            font.FontHeight = sourceFont.FontHeight
            font.IsBold = sourceFont.IsBold
            font.IsItalic = sourceFont.IsItalic
            font.Underline = sourceFont.Underline
            style.SetFont(font)
            styles.Add(source.Index, style)
            Return style
        End Function

#End Region

    End Class

    ''' <summary>
    ''' The sheets of a workbook in their order, as Workbook.Sheets and Workbook.Worksheets give them.
    ''' </summary>
    Public Class Sheets
        Implements IEnumerable

        Friend ReadOnly Owner As Workbook

        Friend Sub New(wb As Workbook)
            Owner = wb
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Owner.Book.NumberOfSheets
            End Get
        End Property

        ''' <summary>A sheet by 1-based position or by name (case ignored, as in Excel).</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Dim book As IWorkbook = Owner.Book
                If TypeOf Index Is String Then
                    For i As Integer = 0 To book.NumberOfSheets - 1
                        If String.Equals(book.GetSheetName(i), CStr(Index), StringComparison.OrdinalIgnoreCase) Then
                            Return Owner.SheetObject(book.GetSheetAt(i))
                        End If
                    Next
                    Throw BadIndex(Index)
                End If
                Dim pos As Integer = CInt(Index)
                If pos < 1 OrElse pos > book.NumberOfSheets Then Throw BadIndex(Index)
                Return Owner.SheetObject(book.GetSheetAt(pos - 1))
            End Get
        End Property

        ''' <summary>
        ''' Adds a new sheet named Sheet&lt;n&gt; (the first number not taken) before Before, after
        ''' After, or, with neither, before the active sheet; the new sheet becomes the active one.
        ''' </summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Object
            Dim book As IWorkbook = Owner.Book
            Dim position As Integer
            If Given(Before) Then
                position = DirectCast(Before, Worksheet).Position
            ElseIf Given(After) Then
                position = DirectCast(After, Worksheet).Position + 1
            Else
                position = Math.Max(0, book.GetSheetIndex(Owner.ActiveSheet))
            End If
            Dim n As Integer = 1
            While book.GetSheetIndex("Sheet" & n) >= 0
                n += 1
            End While
            Dim sheet As ISheet = book.CreateSheet("Sheet" & n)
            book.SetSheetOrder(sheet.SheetName, position)
            Owner.ActiveSheet = sheet
            Return Owner.SheetObject(sheet)
        End Function

        ''' <summary>Enumerates the sheets as they are now, so deleting a sheet in the loop is safe.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New List(Of Worksheet)
            For i As Integer = 0 To Owner.Book.NumberOfSheets - 1
                list.Add(Owner.SheetObject(Owner.Book.GetSheetAt(i)))
            Next
            Return list.GetEnumerator()
        End Function

    End Class

    ''' <summary>The worksheets of a workbook; all sheets the stand-in holds are worksheets.</summary>
    Public Class Worksheets
        Inherits Sheets

        Friend Sub New(wb As Workbook)
            MyBase.New(wb)
        End Sub

    End Class

End Namespace
