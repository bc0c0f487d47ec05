' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' copying a sheet into another NPOI workbook, of the same format or the other one (.xls and .xlsx), for
' Worksheet.CopyFrom across workbooks and for saving a workbook in the other format.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace Telerik.Windows.Documents.Spreadsheet.Model

    Friend Module SheetCopier

        ''' <summary>Fills target, a new workbook of the other format, with copies of all sheets of source.</summary>
        Friend Function Convert(source As IWorkbook, target As IWorkbook) As IWorkbook
            Dim styles As New StyleMap(source, target)

            ' All sheets first, so that formulas can refer to any of them.
            For i As Integer = 0 To source.NumberOfSheets - 1
                target.CreateSheet(source.GetSheetName(i))
            Next
            For i As Integer = 0 To source.NumberOfSheets - 1
                CopySheet(source.GetSheetAt(i), target.GetSheetAt(i), styles)
                If source.IsSheetHidden(i) Then target.SetSheetHidden(i, SheetState.Hidden)
            Next
            If target.NumberOfSheets > 0 Then target.SetActiveSheet(source.ActiveSheetIndex)

            Return target
        End Function

        ''' <summary>
        ''' Copies cells (values, formulas, styles), row heights, column widths and formats, merged cells, frozen
        ''' panes and page setup of source into the empty sheet target of another workbook.
        ''' </summary>
        Friend Sub CopySheet(source As ISheet, target As ISheet, styles As StyleMap)
            target.DefaultColumnWidth = source.DefaultColumnWidth
            target.DefaultRowHeight = source.DefaultRowHeight

            ' Columns before cells: NPOI's XSSF gives a column style to every cell already in the column.
            Dim lastColumn As Integer = 0
            Dim rowEnum As IEnumerator = source.GetRowEnumerator()
            While rowEnum.MoveNext()
                lastColumn = Math.Max(lastColumn, DirectCast(rowEnum.Current, IRow).LastCellNum - 1)
            End While

            Dim columnLimit As Integer = Math.Min(Math.Max(lastColumn, 255), target.Workbook.SpreadsheetVersion.MaxColumns - 1)
            For c As Integer = 0 To columnLimit
                Dim width As Double = source.GetColumnWidth(c)
                If width <> source.DefaultColumnWidth * 256 Then target.SetColumnWidth(c, width)
                If source.IsColumnHidden(c) Then target.SetColumnHidden(c, True)
                Dim columnStyle As ICellStyle = source.GetColumnStyle(c)
                If columnStyle IsNot Nothing Then target.SetDefaultColumnStyle(c, styles.Map(columnStyle))
            Next

            rowEnum = source.GetRowEnumerator()
            While rowEnum.MoveNext()
                Dim row As IRow = DirectCast(rowEnum.Current, IRow)
                Dim newRow As IRow = target.CreateRow(row.RowNum)

                If row.Height <> source.DefaultRowHeight Then newRow.Height = row.Height
                If row.ZeroHeight Then newRow.ZeroHeight = True
                If row.IsFormatted Then newRow.RowStyle = styles.Map(row.RowStyle)

                For Each cell As ICell In row.Cells
                    Dim newCell As ICell = newRow.CreateCell(cell.ColumnIndex)
                    newCell.CellStyle = styles.Map(cell.CellStyle)
                    CopyValue(cell, newCell)
                Next
            End While

            For i As Integer = 0 To source.NumMergedRegions - 1
                target.AddMergedRegion(source.GetMergedRegion(i).Copy())
            Next

            Dim pane As NPOI.SS.Util.PaneInformation = source.PaneInformation
            If pane IsNot Nothing AndAlso pane.IsFreezePane() Then
                target.CreateFreezePane(pane.VerticalSplitPosition, pane.HorizontalSplitPosition,
                                        pane.VerticalSplitLeftColumn, pane.HorizontalSplitTopRow)
            End If

            target.DisplayGridlines = source.DisplayGridlines
            target.FitToPage = source.FitToPage
            For Each margin As MarginType In {MarginType.LeftMargin, MarginType.RightMargin, MarginType.TopMargin, MarginType.BottomMargin}
                target.SetMargin(margin, source.GetMargin(margin))
            Next
            With target.PrintSetup
                .Landscape = source.PrintSetup.Landscape
                .PaperSize = source.PrintSetup.PaperSize
                .Scale = source.PrintSetup.Scale
                .FitWidth = source.PrintSetup.FitWidth
                .FitHeight = source.PrintSetup.FitHeight
            End With
        End Sub

        Private Sub CopyValue(cell As ICell, target As ICell)
            If cell.CellType = CellType.Formula Then
                Try
                    target.SetCellFormula(cell.CellFormula)
                    target.Sheet.ForceFormulaRecalculation = True
                    Return
                Catch ex As Exception
                    ' A formula the target cannot hold keeps its last result.
                    target.SetBlank()
                    CopyPlainValue(cell.CachedFormulaResultType, cell, target)
                    Return
                End Try
            End If

            CopyPlainValue(cell.CellType, cell, target)
        End Sub

        Private Sub CopyPlainValue(type As CellType, cell As ICell, target As ICell)
            Select Case type
                Case CellType.Numeric : target.SetCellValue(cell.NumericCellValue)
                Case CellType.String : target.SetCellValue(cell.StringCellValue)
                Case CellType.Boolean : target.SetCellValue(cell.BooleanCellValue)
                Case CellType.Error : target.SetCellErrorValue(cell.ErrorCellValue)
            End Select
        End Sub

    End Module

    ''' <summary>
    ''' The styles and fonts of one workbook made again in another, each once. Between workbooks of one format
    ''' NPOI clones the style and the font; between .xls and .xlsx their parts are copied one by one, RGB
    ''' colours going to the nearest colour of the .xls palette.
    ''' </summary>
    Friend NotInheritable Class StyleMap

        Private ReadOnly _source As IWorkbook
        Private ReadOnly _target As IWorkbook
        Private ReadOnly _styles As New Dictionary(Of Short, ICellStyle)
        Private ReadOnly _fonts As New Dictionary(Of Short, IFont)

        Friend Sub New(source As IWorkbook, target As IWorkbook)
            _source = source
            _target = target
        End Sub

        Private ReadOnly Property SameFormat As Boolean
            Get
                Return _source.GetType() Is _target.GetType()
            End Get
        End Property

        Friend Function Map(style As ICellStyle) As ICellStyle
            If style Is Nothing Then Return Nothing

            Dim result As ICellStyle = Nothing
            If Not _styles.TryGetValue(style.Index, result) Then
                result = _target.CreateCellStyle()
                If SameFormat Then
                    result.CloneStyleFrom(style)
                Else
                    CopyAcross(style, result)
                End If
                ' NPOI's clone between two workbooks does not bring the font along.
                result.SetFont(MapFont(style.GetFont(_source)))
                _styles(style.Index) = result
            End If

            Return result
        End Function

        Private Sub CopyAcross(source As ICellStyle, target As ICellStyle)
            target.DataFormat = _target.CreateDataFormat().GetFormat(source.GetDataFormatString())
            target.Alignment = source.Alignment
            target.VerticalAlignment = source.VerticalAlignment
            target.WrapText = source.WrapText
            target.Indention = source.Indention
            target.ShrinkToFit = source.ShrinkToFit
            target.IsLocked = source.IsLocked
            target.IsHidden = source.IsHidden
            target.BorderLeft = source.BorderLeft
            target.BorderRight = source.BorderRight
            target.BorderTop = source.BorderTop
            target.BorderBottom = source.BorderBottom
            target.LeftBorderColor = source.LeftBorderColor
            target.RightBorderColor = source.RightBorderColor
            target.TopBorderColor = source.TopBorderColor
            target.BottomBorderColor = source.BottomBorderColor
            target.FillPattern = source.FillPattern
            If source.FillPattern <> FillPattern.NoFill Then
                target.FillForegroundColor = ColorIndex(source.FillForegroundColorColor, source.FillForegroundColor)
                target.FillBackgroundColor = ColorIndex(source.FillBackgroundColorColor, source.FillBackgroundColor)
            End If
        End Sub

        Private Function MapFont(source As IFont) As IFont
            Dim result As IFont = Nothing
            If Not _fonts.TryGetValue(source.Index, result) Then
                result = _target.CreateFont()
                If SameFormat Then
                    StyleDeriver.CopyFont(source, result)
                    _fonts(source.Index) = result
                    Return result
                End If
                result.FontName = source.FontName
                result.FontHeight = source.FontHeight
                result.IsBold = source.IsBold
                result.IsItalic = source.IsItalic
                result.IsStrikeout = source.IsStrikeout
                result.Underline = source.Underline
                result.TypeOffset = source.TypeOffset
                result.Color = ColorIndex(TryCast(source, XSSFFont)?.GetXSSFColor(), source.Color)
                _fonts(source.Index) = result
            End If
            Return result
        End Function

        ''' <summary>The palette index for a colour: the nearest .xls palette colour of an RGB colour, else index.</summary>
        Private Function ColorIndex(color As IColor, index As Short) As Short
            Dim rgb As Byte() = TryCast(color, XSSFColor)?.RGB
            Dim book As HSSFWorkbook = TryCast(_target, HSSFWorkbook)
            If book Is Nothing OrElse rgb Is Nothing Then Return index
            Return book.GetCustomPalette().FindSimilarColor(rgb(0), rgb(1), rgb(2)).Indexed
        End Function

    End Class

End Namespace
