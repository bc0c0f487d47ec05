''' <summary>
''' Holds one number change: the start row and column, the current and requested numbers, and the
''' offsets.
''' </summary>
Public Class ClsMeasNum
    Public Property ColType As Boolean
    Public Property Item As Integer
    Public Property SRow As Integer
    Public Property SCol As Integer
    Public Property CurNum As Integer
    Public Property NewNum As Integer
    Public Property Offset As Integer
    Public Property Offs0 As Integer
End Class
