' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' NPOI shares cell styles and fonts between cells, so a change of format or font on some cells makes a new
' style (and font) derived from the old one. Derived styles are kept per workbook and reused, so a report
' that marks many cells red makes one red style per original style, not one per cell.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace Telerik.Windows.Documents.Spreadsheet.Model

    Friend NotInheritable Class StyleDeriver

        Private ReadOnly _book As IWorkbook
        Private ReadOnly _styles As New Dictionary(Of String, ICellStyle)
        Private ReadOnly _fonts As New Dictionary(Of String, IFont)

        Friend Sub New(book As IWorkbook)
            _book = book
        End Sub

        ''' <summary>
        ''' The format of a cell that has none of its own. HSSF keeps 15 style records ahead of the first cell
        ''' format; XSSF starts with it.
        ''' </summary>
        Friend ReadOnly Property DefaultStyle As ICellStyle
            Get
                Return _book.GetCellStyleAt(If(TypeOf _book Is HSSFWorkbook, 15S, 0S))
            End Get
        End Property

        Friend Function WithFormat(style As ICellStyle, formatString As String) As ICellStyle
            Return Derive(style, "format:" & formatString,
                          Sub(s) s.DataFormat = _book.CreateDataFormat().GetFormat(formatString))
        End Function

        Friend Function WithBold(style As ICellStyle, value As Boolean) As ICellStyle
            Return DeriveFont(style, "bold:" & value, Sub(f) f.IsBold = value)
        End Function

        Friend Function WithUnderline(style As ICellStyle, underline As FontUnderlineType) As ICellStyle
            Return DeriveFont(style, "underline:" & underline, Sub(f) f.Underline = underline)
        End Function

        Friend Function WithFontName(style As ICellStyle, name As String) As ICellStyle
            Return DeriveFont(style, "name:" & name,
                              Sub(f)
                                  f.FontName = name
                                  ' A theme font (scheme minor/major) would show the theme's face whatever the name.
                                  TryCast(f, XSSFFont)?.SetScheme(FontScheme.NONE)
                              End Sub)
        End Function

        Friend Function WithFontColor(style As ICellStyle, color As ThemableColor) As ICellStyle
            Return DeriveFont(style, $"color:{color.R},{color.G},{color.B}",
                              Sub(f)
                                  Dim xssfFont As XSSFFont = TryCast(f, XSSFFont)
                                  If xssfFont IsNot Nothing Then
                                      SetRgbColor(xssfFont, New Byte() {color.R, color.G, color.B})
                                  Else
                                      ' .xls has a palette of 56 colours; the nearest one is taken.
                                      Dim palette As HSSFPalette = DirectCast(_book, HSSFWorkbook).GetCustomPalette()
                                      f.Color = palette.FindSimilarColor(color.R, color.G, color.B).Indexed
                                  End If
                              End Sub)
        End Function

        Private Function Derive(style As ICellStyle, key As String, change As Action(Of ICellStyle)) As ICellStyle
            Dim source As ICellStyle = If(style, DefaultStyle)
            Dim cacheKey As String = source.Index & "|" & key
            Dim result As ICellStyle = Nothing

            If Not _styles.TryGetValue(cacheKey, result) Then
                result = _book.CreateCellStyle()
                result.CloneStyleFrom(source)
                change(result)
                _styles(cacheKey) = result
            End If

            Return result
        End Function

        Private Function DeriveFont(style As ICellStyle, key As String, change As Action(Of IFont)) As ICellStyle
            Return Derive(style, "font:" & key,
                          Sub(s)
                              Dim baseFont As IFont = s.GetFont(_book)
                              Dim fontKey As String = baseFont.Index & "|" & key
                              Dim font As IFont = Nothing

                              If Not _fonts.TryGetValue(fontKey, font) Then
                                  font = _book.CreateFont()
                                  CopyFont(baseFont, font)
                                  change(font)
                                  _fonts(fontKey) = font
                              End If

                              s.SetFont(font)
                          End Sub)
        End Function

        ''' <summary>Makes target, a new font of a workbook of the same format, like source.</summary>
        Friend Shared Sub CopyFont(source As IFont, target As IFont)
            target.CloneStyleFrom(source)

            ' NPOI's XSSF clone loses RGB, theme and (between workbooks) indexed colours, and the font scheme.
            Dim xssfSource As XSSFFont = TryCast(source, XSSFFont)
            If xssfSource Is Nothing Then Return
            Dim xssfTarget As XSSFFont = DirectCast(target, XSSFFont)
            Dim color As XSSFColor = xssfSource.GetXSSFColor()
            If color IsNot Nothing AndAlso color.IsRGB Then
                SetRgbColor(xssfTarget, color.RGB)
            ElseIf color IsNot Nothing AndAlso color.IsThemed Then
                xssfTarget.SetThemeColor(CShort(color.Theme))
            ElseIf color IsNot Nothing AndAlso color.IsIndexed Then
                xssfTarget.Color = color.Indexed
            End If
            xssfTarget.SetScheme(xssfSource.GetScheme())
        End Sub

        ''' <summary>Gives the font an RGB colour, written as Excel writes it, opaque ARGB (NPOI would write RGB).</summary>
        Private Shared Sub SetRgbColor(font As XSSFFont, rgb As Byte())
            font.SetColor(New XSSFColor(rgb))
            font.GetCTFont().GetColorArray(0).SetRgb(New Byte() {255, rgb(0), rgb(1), rgb(2)})
        End Sub

    End Class

End Namespace
