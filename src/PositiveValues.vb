''' <summary>
''' Groups seven Double values, NOM, MEAS, UTOL, LTOL, DEV, MIN and MAX, each zero until set.
''' </summary>
Public Class PositiveValues
    Public Property [NOM] As Double
    Public Property [MEAS] As Double
    Public Property [UTOL] As Double
    Public Property [LTOL] As Double
    Public Property [DEV] As Double
    Public Property [MIN] As Double
    Public Property [MAX] As Double
End Class
