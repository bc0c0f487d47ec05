' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' column letters and 0-based column indexes, through NPOI's CellReference.
Imports NPOI.SS.Util

Namespace Telerik.Windows.Documents.Spreadsheet.Utilities

    Public NotInheritable Class NameConverter

        Private Sub New()
        End Sub

        ''' <summary>0 gives "A", 26 gives "AA".</summary>
        Public Shared Function ConvertColumnIndexToName(columnIndex As Integer) As String
            If columnIndex < 0 Then Throw New ArgumentOutOfRangeException(NameOf(columnIndex))
            Return CellReference.ConvertNumToColString(columnIndex)
        End Function

        ''' <summary>"A" (or "a") gives 0, "AA" gives 26; anything but letters is refused.</summary>
        Public Shared Function ConvertColumnNameToIndex(columnName As String) As Integer
            If String.IsNullOrEmpty(columnName) OrElse
                Not columnName.All(Function(ch) (ch >= "A"c AndAlso ch <= "Z"c) OrElse (ch >= "a"c AndAlso ch <= "z"c)) Then
                Throw New ArgumentException("Not a column name: " & columnName, NameOf(columnName))
            End If
            Return CellReference.ConvertColStringToIndex(columnName.ToUpperInvariant())
        End Function

    End Class

End Namespace
