' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' what kind of values a number format string is for, as NPOI's date-format test tells.
Imports NPOI.SS.UserModel

Namespace Telerik.Windows.Documents.Spreadsheet.Formatting.FormatStrings

    Public Enum FormatStringType
        Number = 0
        DateTime = 1
        Text = 2
    End Enum

    Public Class FormatStringInfo

        Friend Sub New(formatString As String)
            If formatString.Trim() = "@" Then
                FormatType = FormatStringType.Text
            ElseIf DateUtil.IsADateFormat(0, formatString) Then
                FormatType = FormatStringType.DateTime
            Else
                FormatType = FormatStringType.Number
            End If
        End Sub

        Public ReadOnly Property FormatType As FormatStringType

    End Class

End Namespace
