' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' the small value types of the model (ranges, indexes, cell values, formats, fonts, colours, enums).
Imports System.Globalization
Imports NPOI.SS.UserModel
Imports Telerik.Windows.Documents.Spreadsheet.Formatting.FormatStrings
Imports Telerik.Windows.Documents.Spreadsheet.PropertySystem

Namespace Telerik.Windows.Documents.Spreadsheet.Model

    ''' <summary>A rectangle of cells, by 0-based indexes.</summary>
    Public Class CellRange

        ''' <summary>
        ''' The constructor is Friend here, whereas Telerik's CellRange constructor is public, so
        ''' only code inside the stub can build ranges.
        ''' </summary>
        Friend Sub New(fromRow As Integer, fromColumn As Integer, toRow As Integer, toColumn As Integer)
            FromIndex = New CellIndex(Math.Min(fromRow, toRow), Math.Min(fromColumn, toColumn))
            ToIndex = New CellIndex(Math.Max(fromRow, toRow), Math.Max(fromColumn, toColumn))
        End Sub

        ''' <summary>
        ''' FromIndex is Friend in this stub, while Telerik exposes it publicly.
        ''' </summary>
        Friend ReadOnly Property FromIndex As CellIndex

        Public ReadOnly Property ToIndex As CellIndex

        ''' <summary>The last row of the range, across the range's columns.</summary>
        Public Function GetLastRow() As CellRange
            Return New CellRange(ToIndex.RowIndex, FromIndex.ColumnIndex, ToIndex.RowIndex, ToIndex.ColumnIndex)
        End Function

    End Class

    Public Class CellIndex

        ''' <summary>
        ''' The constructor is Friend here, unlike Telerik's public CellIndex constructor.
        ''' </summary>
        Friend Sub New(rowIndex As Integer, columnIndex As Integer)
            If rowIndex < 0 Then Throw New ArgumentOutOfRangeException(NameOf(rowIndex))
            If columnIndex < 0 Then Throw New ArgumentOutOfRangeException(NameOf(columnIndex))
            Me.RowIndex = rowIndex
            Me.ColumnIndex = columnIndex
        End Sub

        Public ReadOnly Property RowIndex As Integer

        ''' <summary>
        ''' ColumnIndex is Friend in this stub, while Telerik's CellIndex exposes it publicly.
        ''' </summary>
        Friend ReadOnly Property ColumnIndex As Integer

    End Class

    Public Class RangePropertyValue(Of T)

        Friend Sub New(value As T)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As T

    End Class

    Public Interface ICellValue
        ''' <summary>The value as entered: a number in the current culture, the text, or "=" and the formula.</summary>
        ReadOnly Property RawValue As String
        ''' <summary>The kind of value, for a formula the kind of its result.</summary>
        ReadOnly Property ResultValueType As CellValueType
    End Interface

    Public Enum CellValueType
        Empty
        Number
        Text
        [Boolean]
        [Error]
    End Enum

    ''' <summary>The value read from one NPOI cell.</summary>
    Friend NotInheritable Class CellContent
        Implements ICellValue

        Private Shared ReadOnly Empty As New CellContent("", CellValueType.Empty)

        Private Sub New(rawValue As String, resultValueType As CellValueType)
            Me.RawValue = rawValue
            Me.ResultValueType = resultValueType
        End Sub

        Public ReadOnly Property RawValue As String Implements ICellValue.RawValue

        Public ReadOnly Property ResultValueType As CellValueType Implements ICellValue.ResultValueType

        Friend Shared Function Read(cell As ICell) As CellContent
            If cell Is Nothing Then Return Empty

            Select Case cell.CellType
                Case CellType.Numeric
                    Return New CellContent(cell.NumericCellValue.ToString(CultureInfo.CurrentCulture), CellValueType.Number)
                Case CellType.String
                    Dim text As String = cell.StringCellValue
                    Return If(String.IsNullOrEmpty(text), Empty, New CellContent(text, CellValueType.Text))
                Case CellType.Boolean
                    Return New CellContent(If(cell.BooleanCellValue, "TRUE", "FALSE"), CellValueType.Boolean)
                Case CellType.Error
                    Return New CellContent(FormulaError.ForInt(cell.ErrorCellValue).String, CellValueType.Error)
                Case CellType.Formula
                    Return New CellContent("=" & cell.CellFormula, FormulaResultType(cell))
                Case Else
                    Return Empty
            End Select
        End Function

        ''' <summary>Evaluates the formula with NPOI; where NPOI cannot, the result type stored in the file.</summary>
        Private Shared Function FormulaResultType(cell As ICell) As CellValueType
            Dim resultType As CellType
            Try
                Dim evaluator As IFormulaEvaluator = cell.Sheet.Workbook.GetCreationHelper().CreateFormulaEvaluator()
                Dim result As NPOI.SS.UserModel.CellValue = evaluator.Evaluate(cell)
                resultType = If(result Is Nothing, CellType.Blank, result.CellType)
            Catch ex As Exception
                resultType = cell.CachedFormulaResultType
            End Try

            Select Case resultType
                Case CellType.Numeric : Return CellValueType.Number
                Case CellType.String : Return CellValueType.Text
                Case CellType.Boolean : Return CellValueType.Boolean
                Case CellType.Error : Return CellValueType.Error
                Case Else : Return CellValueType.Empty
            End Select
        End Function

    End Class

    ''' <summary>An Excel number format string.</summary>
    Public Class CellValueFormat

        Public Sub New(formatString As String)
            Me.FormatString = If(String.IsNullOrEmpty(formatString), "General", formatString)
            FormatStringInfo = New FormatStringInfo(Me.FormatString)
        End Sub

        Friend ReadOnly Property FormatString As String

        Public ReadOnly Property FormatStringInfo As FormatStringInfo

    End Class

    Public Class ThemableFontFamily

        Public Sub New(familyName As String)
            Me.FamilyName = familyName
        End Sub

        Friend ReadOnly Property FamilyName As String

    End Class

    Public Class ThemableColor

        Private Sub New(a As Byte, r As Byte, g As Byte, b As Byte)
            Me.A = a
            Me.R = r
            Me.G = g
            Me.B = b
        End Sub

        Friend ReadOnly Property A As Byte
        Friend ReadOnly Property R As Byte
        Friend ReadOnly Property G As Byte
        Friend ReadOnly Property B As Byte

        Public Shared Function FromArgb(alpha As Byte, red As Byte, green As Byte, blue As Byte) As ThemableColor
            Return New ThemableColor(alpha, red, green, blue)
        End Function

    End Class

    ''' <summary>
    ''' Only Single is defined here; Telerik's UnderlineType also has None, Double and the
    ''' accounting kinds.
    ''' </summary>
    Public Enum UnderlineType
        [Single] = 1
    End Enum

    Public Enum ClearType
        All
    End Enum

    ''' <summary>
    ''' Only ValueProperty exists in this stub; Telerik's CellPropertyDefinitions also defines
    ''' format, font, fill and other cell properties.
    ''' </summary>
    Public NotInheritable Class CellPropertyDefinitions

        Private Sub New()
        End Sub

        ''' <summary>The cell value, for Worksheet.GetUsedCellRange.</summary>
        Public Shared ReadOnly ValueProperty As IPropertyDefinition = New ValuePropertyDefinition()

        Private NotInheritable Class ValuePropertyDefinition
            Implements IPropertyDefinition
        End Class

    End Class

End Namespace
