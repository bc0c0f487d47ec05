' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' selections of cells, columns and rows, which read and write the NPOI cells, rows and column styles.
Imports System.Globalization
Imports NPOI.SS.UserModel

Namespace Telerik.Windows.Documents.Spreadsheet.Model

    ''' <summary>
    ''' A rectangle of cells on one sheet. Reads look at its top-left cell; writes go to every cell in it.
    ''' </summary>
    Public Class CellSelection

        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _range As CellRange

        Friend Sub New(sheet As Worksheet, range As CellRange)
            _sheet = sheet
            _range = range
        End Sub

        Public Function GetValue() As RangePropertyValue(Of ICellValue)
            Dim cell As ICell = _sheet.FindCell(_range.FromIndex.RowIndex, _range.FromIndex.ColumnIndex)
            Return New RangePropertyValue(Of ICellValue)(CellContent.Read(cell))
        End Function

        ''' <summary>
        ''' Takes the text as typed into a cell: a formula when it starts with "=", else a number, TRUE/FALSE, a
        ''' date or time in the current culture's short patterns (or ISO), else text. A cell in text format ("@")
        ''' keeps any text as text. Nothing or "" empties the cell.
        ''' </summary>
        Public Sub SetValue(value As String)
            ForEachCell(Sub(cell) WriteTyped(cell, value))
        End Sub

        Public Sub SetValue(value As Double)
            ForEachCell(Sub(cell)
                            PrepareForValue(cell)
                            cell.SetCellValue(value)
                        End Sub)
        End Sub

        ''' <summary>Stores the date as its serial number; a cell in General format gets a date format.</summary>
        Public Sub SetValue(value As Date)
            ForEachCell(Sub(cell)
                            PrepareForValue(cell)
                            cell.SetCellValue(value)
                            If IsGeneral(cell.CellStyle) Then
                                SetCellFormat(cell, If(value.TimeOfDay = TimeSpan.Zero, DateFormat, DateTimeFormat))
                            End If
                        End Sub)
        End Sub

        Public Sub SetValueAsText(value As String)
            ForEachCell(Sub(cell)
                            PrepareForValue(cell)
                            If String.IsNullOrEmpty(value) Then
                                cell.SetBlank()
                            Else
                                cell.SetCellValue(value)
                            End If
                        End Sub)
        End Sub

        Public Function GetFormat() As RangePropertyValue(Of CellValueFormat)
            Dim style As ICellStyle = _sheet.GetStyle(_range.FromIndex.RowIndex, _range.FromIndex.ColumnIndex)
            Return New RangePropertyValue(Of CellValueFormat)(New CellValueFormat(style.GetDataFormatString()))
        End Function

        Public Sub SetFormat(format As CellValueFormat)
            ForEachCell(Sub(cell) SetCellFormat(cell, format.FormatString))
        End Sub

        Public Sub SetFontFamily(fontFamily As ThemableFontFamily)
            Dim styles As StyleDeriver = _sheet.Workbook.Styles
            ForEachCell(Sub(cell) cell.CellStyle = styles.WithFontName(cell.CellStyle, fontFamily.FamilyName))
        End Sub

        Public Sub SetForeColor(color As ThemableColor)
            Dim styles As StyleDeriver = _sheet.Workbook.Styles
            ForEachCell(Sub(cell) cell.CellStyle = styles.WithFontColor(cell.CellStyle, color))
        End Sub

        Public Sub SetUnderline(underline As UnderlineType)
            Dim styles As StyleDeriver = _sheet.Workbook.Styles
            ForEachCell(Sub(cell) cell.CellStyle = styles.WithUnderline(cell.CellStyle, FontUnderlineType.Single))
        End Sub

        ''' <summary>ClearType.All removes the cells, values and formats alike.</summary>
        Public Sub Clear(type As ClearType)
            For r As Integer = _range.FromIndex.RowIndex To _range.ToIndex.RowIndex
                Dim row As IRow = _sheet.Npoi.GetRow(r)
                If row Is Nothing Then Continue For

                For Each cell As ICell In row.Cells.ToList()
                    If cell.ColumnIndex >= _range.FromIndex.ColumnIndex AndAlso cell.ColumnIndex <= _range.ToIndex.ColumnIndex Then
                        row.RemoveCell(cell)
                    End If
                Next
            Next
        End Sub

#Region "Cell writing"

        Private Const TextFormat As String = "@"
        Private Const DateFormat As String = "m/d/yy"          ' Excel's built-in 14, shown in the reader's locale
        Private Const DateTimeFormat As String = "m/d/yy h:mm" ' built-in 22
        Private Const TimeFormat As String = "h:mm:ss"         ' built-in 21
        Private Const ShortTimeFormat As String = "h:mm"       ' built-in 20

        Private Sub ForEachCell(action As Action(Of ICell))
            For r As Integer = _range.FromIndex.RowIndex To _range.ToIndex.RowIndex
                For c As Integer = _range.FromIndex.ColumnIndex To _range.ToIndex.ColumnIndex
                    action(_sheet.GetOrCreateCell(r, c))
                Next
            Next
        End Sub

        ''' <summary>A formula cell given a plain value loses its formula (NPOI would keep it and cache the value).</summary>
        Private Shared Sub PrepareForValue(cell As ICell)
            If cell.CellType = CellType.Formula Then cell.SetBlank()
        End Sub

        Private Sub SetCellFormat(cell As ICell, formatString As String)
            cell.CellStyle = _sheet.Workbook.Styles.WithFormat(cell.CellStyle, formatString)
        End Sub

        Private Shared Function IsGeneral(style As ICellStyle) As Boolean
            Return style.DataFormat = 0 OrElse String.Equals(style.GetDataFormatString(), "General", StringComparison.OrdinalIgnoreCase)
        End Function

        Private Sub WriteTyped(cell As ICell, value As String)
            PrepareForValue(cell)

            If String.IsNullOrEmpty(value) Then
                cell.SetBlank()
                Return
            End If

            If cell.CellStyle.GetDataFormatString() = TextFormat Then
                cell.SetCellValue(value)
                Return
            End If

            If value.Length > 1 AndAlso value.StartsWith("=") Then
                Try
                    cell.SetCellFormula(value.Substring(1))
                    _sheet.Npoi.ForceFormulaRecalculation = True
                Catch ex As NPOI.SS.Formula.FormulaParseException
                    ' Not a formula Excel could read: kept as the text that was given.
                    cell.SetBlank()
                    cell.SetCellValue(value)
                End Try
                Return
            End If

            Dim culture As CultureInfo = CultureInfo.CurrentCulture
            Dim number As Double
            If Double.TryParse(value, NumberStyles.Float, culture, number) AndAlso
                Not Double.IsNaN(number) AndAlso Not Double.IsInfinity(number) Then
                cell.SetCellValue(number)
                Return
            End If

            If String.Equals(value.Trim(), "TRUE", StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(value.Trim(), "FALSE", StringComparison.OrdinalIgnoreCase) Then
                cell.SetCellValue(String.Equals(value.Trim(), "TRUE", StringComparison.OrdinalIgnoreCase))
                Return
            End If

            If WriteDateOrTime(cell, value.Trim(), culture) Then Return

            cell.SetCellValue(value)
        End Sub

        ''' <summary>
        ''' Writes value as a date, a date and time, or a time of day when it matches one of the culture's short
        ''' patterns (or ISO 8601); a cell in General format gets the matching format.
        ''' </summary>
        Private Function WriteDateOrTime(cell As ICell, value As String, culture As CultureInfo) As Boolean
            Dim dtf As DateTimeFormatInfo = culture.DateTimeFormat
            Dim datePatterns As String() = {dtf.ShortDatePattern, "yyyy-MM-dd"}
            Dim timePatterns As String() = {dtf.LongTimePattern, dtf.ShortTimePattern, "HH:mm:ss", "HH:mm"}
            Dim dateTimePatterns As String() = (From d In datePatterns From t In timePatterns Select d & " " & t).ToArray()
            Dim styles As DateTimeStyles = DateTimeStyles.AllowWhiteSpaces
            Dim parsed As Date
            Dim format As String

            If Date.TryParseExact(value, datePatterns, culture, styles, parsed) Then
                cell.SetCellValue(parsed)
                format = DateFormat
            ElseIf Date.TryParseExact(value, dateTimePatterns, culture, styles, parsed) Then
                cell.SetCellValue(parsed)
                format = DateTimeFormat
            ElseIf Date.TryParseExact(value, timePatterns, culture, styles, parsed) Then
                cell.SetCellValue(parsed.TimeOfDay.TotalDays)
                Dim secondsPatterns As String() = timePatterns.Where(Function(p) p.Contains("s")).ToArray()
                format = If(Date.TryParseExact(value, secondsPatterns, culture, styles, parsed), TimeFormat, ShortTimeFormat)
            Else
                Return False
            End If

            If IsGeneral(cell.CellStyle) Then SetCellFormat(cell, format)
            Return True
        End Function

#End Region

    End Class

    ''' <summary>Whole columns: their default format and width.</summary>
    Public Class ColumnSelection

        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _first As Integer
        Private ReadOnly _last As Integer

        Friend Sub New(sheet As Worksheet, first As Integer, last As Integer)
            _sheet = sheet
            _first = first
            _last = last
        End Sub

        ''' <summary>Sets the format of the columns and of every cell already in them.</summary>
        Public Sub SetFormat(format As CellValueFormat)
            Dim styles As StyleDeriver = _sheet.Workbook.Styles
            Dim sheet As ISheet = _sheet.Npoi

            ' NPOI's XSSF gives the column style to every cell already in the column, so the cells' own
            ' styles are taken first.
            Dim cells As New List(Of KeyValuePair(Of ICell, ICellStyle))
            Dim rowEnum As IEnumerator = sheet.GetRowEnumerator()
            While rowEnum.MoveNext()
                For Each cell As ICell In DirectCast(rowEnum.Current, IRow).Cells
                    If cell.ColumnIndex >= _first AndAlso cell.ColumnIndex <= _last Then
                        cells.Add(New KeyValuePair(Of ICell, ICellStyle)(cell, cell.CellStyle))
                    End If
                Next
            End While

            For c As Integer = _first To _last
                sheet.SetDefaultColumnStyle(c, styles.WithFormat(sheet.GetColumnStyle(c), format.FormatString))
            Next

            For Each entry As KeyValuePair(Of ICell, ICellStyle) In cells
                entry.Key.CellStyle = styles.WithFormat(entry.Value, format.FormatString)
            Next
        End Sub

        ''' <summary>
        ''' Fits each column to its widest cell. NPOI measures the text with the cell fonts; where no such font
        ''' can be measured the width is estimated from the longest text.
        ''' </summary>
        Public Sub AutoFitWidth()
            Dim sheet As ISheet = _sheet.Npoi

            For c As Integer = _first To _last
                Try
                    sheet.AutoSizeColumn(c)
                Catch ex As Exception
                    Dim longest As Integer = 0
                    Dim formatter As New DataFormatter(CultureInfo.CurrentCulture)
                    Dim rowEnum As IEnumerator = sheet.GetRowEnumerator()
                    While rowEnum.MoveNext()
                        Dim cell As ICell = DirectCast(rowEnum.Current, IRow).GetCell(c)
                        If cell IsNot Nothing Then longest = Math.Max(longest, formatter.FormatCellValue(cell).Length)
                    End While
                    If longest > 0 Then sheet.SetColumnWidth(c, Math.Min(255, longest + 2) * 256)
                End Try
            Next
        End Sub

    End Class

    ''' <summary>Whole rows: their font weight.</summary>
    Public Class RowSelection

        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _first As Integer
        Private ReadOnly _last As Integer

        Friend Sub New(sheet As Worksheet, first As Integer, last As Integer)
            _sheet = sheet
            _first = first
            _last = last
        End Sub

        ''' <summary>Makes the rows bold or not, the cells already in them as well as cells made later.</summary>
        Public Sub SetIsBold(value As Boolean)
            Dim styles As StyleDeriver = _sheet.Workbook.Styles

            For r As Integer = _first To _last
                Dim row As IRow = If(_sheet.Npoi.GetRow(r), _sheet.Npoi.CreateRow(r))
                ' Taken before the row style is set, which NPOI's XSSF gives to the row's cells as well.
                Dim cellStyles As List(Of ICellStyle) = row.Cells.Select(Function(cell) cell.CellStyle).ToList()

                row.RowStyle = styles.WithBold(If(row.IsFormatted, row.RowStyle, Nothing), value)
                For i As Integer = 0 To cellStyles.Count - 1
                    row.Cells(i).CellStyle = styles.WithBold(cellStyles(i), value)
                Next
            Next
        End Sub

    End Class

End Namespace
