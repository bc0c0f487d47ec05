Namespace Progress

    ''' <summary>
    ''' The first and last row numbers of a span.
    ''' </summary>
    Public Class ExcelRows
        Public Property StartRow As Integer
        Public Property EndRow As Integer
    End Class

    ''' <summary>
    ''' The first and last column numbers of a span.
    ''' </summary>
    Public Class ExcelColumns
        Public Property StartColumn As Integer
        Public Property EndColumn As Integer
    End Class

End Namespace
