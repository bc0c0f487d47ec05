Imports System.ComponentModel

Imports Telerik.Windows.Documents.Spreadsheet.Model
Imports Telerik.Windows.Documents.Spreadsheet.Utilities

Namespace Progress
''' <summary>
''' Cell is a public field with no initializer, so it is Nothing until a list is assigned; a
''' BindingList raises ListChanged when cells are added or removed.
''' </summary>
Public Class ReportRange

    ''' <summary>
    ''' Description.
    ''' </summary>
    Public Description As String

    ''' <summary>
    ''' Liste des cellules à modifier.
    ''' </summary>
    Public Cell As BindingList(Of ReportCell)

    ''' <summary>
    ''' Shows the description in lists; an unset Description formats as an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}", Description)
    End Function

End Class

''' <summary>
''' Row and Column start at -1, meaning not yet set.
''' </summary>
Public Class ReportCell

    ''' <summary>
    ''' Row to modify.
    ''' </summary>
    Public Property Row As Integer = -1

    ''' <summary>
    ''' Colomn to modify.
    ''' </summary>
    Public Property Column As Integer = -1

    ''' <summary>
    ''' A cell at Row 3, Column 5 gives "Row=3; Column=5".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Row={0}; Column={1}", Row, Column)
    End Function

End Class
End Namespace
