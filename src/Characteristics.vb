Public Class ClsDimList
    ''' <summary>
    ''' Not initialized, so Item is Nothing until a dictionary is assigned.
    ''' </summary>
    Public Property Item As Dictionary(Of String, Integer)
    Public Property LoopCount As Integer
    Public Property LoopType As String
    Public Property InLoop As Boolean
    Public Property LoopEnd As Boolean

    Public Overrides Function ToString() As String
        Return $"LOOP - {LoopType}"
    End Function
End Class

Public Class ClsDimTmpList
    Public Property ItemID As String
    Public Property ItemCount As Integer

    Public Overrides Function ToString() As String
        Return $"{ItemID} - {ItemCount}"
    End Function
End Class

'Excel class
Public Class ExcelDesign

    ''' <summary>
    ''' These are public fields, not properties, so property-based data binding does not see them.
    ''' </summary>
    Public ConfigType As String = ""
    Public DesignType As String = "Default"
    Public FeatureFilter As Integer = 2
    Public SkippedChar As String = " "    ' Space is default value
    Public ReportFormat As String = "Row"

    ' General and Header Trace fields
    Public TraceFields As New XlTraceFields

    ' Trace fields
    Public Report As New System.ComponentModel.BindingList(Of Excel_Report)

End Class

' New class to memorize Excel general trace fields settings in Table Edit
Public Class XlTraceFields
    Public GeneralTraceFields As New GenTraceFields
    ''' <summary>
    ''' BindingList raises list-change events for any bound control.
    ''' </summary>
    Public HeaderTraceFields As New System.ComponentModel.BindingList(Of XlHeaderTraceField)
End Class

Public Class GenTraceFields

    Public Property BookName As String
    Public Property SheetName As String
    Public Property MeasNumber As String

End Class

' New class to memorize Excel report settings in Table Edit
Public Class Excel_Report
    Public Property Description As String
    Public Property Column As String
    Public Property Row As String
    Public Property Use As Boolean
    Public Overrides Function ToString() As String
        Return $"{Description}"
    End Function
End Class

' New class to memorize Excel Header Trace field values in Table Edit
Public Class XlHeaderTraceField

    ''' <summary>
    ''' Empty strings rather than Nothing for new header rows.
    ''' </summary>
    Public Property Name As String = ""
    Public Property XlColumn As String = ""
    Public Property XlRow As String = ""
    Public Property Use As Boolean
    Public Overrides Function ToString() As String
        Return $"{Name}"
    End Function
End Class
