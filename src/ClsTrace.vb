''' <summary>
''' Holds one trace's name, value, description and ID, displayed as name, value and description.
''' </summary>
Public Class ClsTrace
    Public Property Name As String
    Public Property Value As String
    Public Property Descr As String
    Public Property TraceID As String

    Public Overrides Function ToString() As String
        ' Nothing parts interpolate as empty strings, giving " -  - ".
        Return $"{ Name } - { Value } - { Descr }"
    End Function
End Class
