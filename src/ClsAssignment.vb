''' <summary>
''' A variable assigned in the PC-DMIS routine, with its value.
''' </summary>
Public Class ClsAssignment
    Public Property Name As String
    Public Property Value As String
End Class
