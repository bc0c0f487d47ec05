Public Class ClsCharacteristics
    Public Property ID As String
    Public Property DisplayID As String
    Public Property FullID As String
    ''' <summary>
    ''' Created with each instance, so KField is never Nothing on a new characteristic unless it is
    ''' reassigned.
    ''' </summary>
    Public Property KField() As New KFields

    Public Property AxLetter As String
    Public Property AxLetterEx As String
    Public Property DimType As String
    Public Property DimNumber As Integer
    Public Property DimItemCounter As Integer

    Public Property MMC As String
    Public Property Feat1 As String
    Public Property Feat2 As String
    Public Property Feat3 As String
    Public Property Datum1 As String
    Public Property Datum2 As String
    Public Property Datum3 As String
    Public Property OutType As String
    Public Property Unit As String

    ''' <summary>
    ''' Starts as an empty list, not Nothing.
    ''' </summary>
    Public Property Comments() As New List(Of String)
    Public Property Comm As String

    Public Property UniqueID As String

    Public Property Marked As Boolean
    Public Property Skipped As Boolean
    Public Property IsFcfCommand As Boolean
    Public Property IsGeoTolCommand As Boolean
    Public Property IsLegacyCommand As Boolean

    Public Property IsTruePosition As Boolean

    ' Values:
    Public Property NOM As Double
    Public Property MEAS As Double
    Public Property UTOL As Double
    Public Property LTOL As Double
    Public Property DEV As Double
    Public Property OOT As Double
    Public Property MIN As Double
    Public Property MAX As Double
    Public Property BONUS As Double

    Public Property Quantity As Integer
    Public Property Selected As Boolean

    Public Property StrDate As String
    Public Property StrTime As String

    ''' <summary>
    ''' Interpolation turns a Nothing FullID or DimType into an empty string, so an unset item shows
    ''' as " - ".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{ FullID } - { DimType }"
    End Function
End Class

Public Class Characteristics

    ''' <summary>
    ''' BindingList raises list-change events, so bound controls refresh when characteristics are
    ''' added or removed.
    ''' </summary>
    Public ca As New System.ComponentModel.BindingList(Of ClsCharacteristics)

    ' Extracted directly from QDS file
    Public DFileName As String = ""
    Public DPartDescript As String = ""
    Public DPartAmendment As String = ""
    Public DPartNumber As String = ""

    ' Extracted from Non-QDS file
    Public DatumList As New Dictionary(Of String, String)
    Public InvalidFeat As New Dictionary(Of String, String)

    ' Exist in Non-QDS file only
    Public Property AsciiTraces() As New List(Of ClsTrace)
    Public Property ExcelTraces() As New List(Of ClsTrace)

End Class

Public Class KFields
    ''' <summary>
    ''' Defaults are zero and empty strings, so unset K fields never read as Nothing.
    ''' </summary>
    Public Property K0002 As Integer = 0
    Public Property K2001 As String = ""
    Public Property K2002 As String = ""
    Public Property K2003 As String = ""
End Class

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
