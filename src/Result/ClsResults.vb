Namespace Result
''' <summary>
''' Keeps integer counters of bad, critical, ok, invalid and all results.
''' </summary>
Public Class ClsResults
    Public Property Bad As Integer
    Public Property Crit As Integer
    Public Property Ok As Integer
    Public Property Inv As Integer
    Public Property All As Integer
End Class
End Namespace
