''' <summary>
''' Holds every setting for building an Excel report. ExcelDesign is the root: it carries the config
''' and design types, the sheet name, the direction, the flags for styling out-of-tolerance values,
''' an XlOutFile with the naming rules, the trace fields and a bindable list of Excel_Report
''' entries. XlTraceFields splits trace data into one GenTraceFields record and a bindable list of
''' header cells addressed by column and row strings. IdSheetRng keeps a bindable list of
''' Characteristic items.
''' </summary>
Public Class ExcelDesign
    ''' <summary>
    ''' richiede che la prima dimensione con tolleranza senza modificatori sia individuata e dichiarata nelle REPORT OPTIONS
    ''' '''' TOLERANCES ZONE
    ''' +; -; /; " , ( )
    ''' IDSHEET
    ''' </summary>
    Public Property ConfigType() As ConfigType
    Public Property DesignType As XlDesignType
    Public Property FeatureFilter As Integer = 2
    Public Property SheetName As String


    ''' <summary>
    ''' Starts as a single space, so the Equals call in the setter always has a non-null receiver.
    ''' </summary>
    Private _SkippedChar As String = " "
    Public Property SkippedChar As String
        Get
            Return Me._SkippedChar
        End Get
        Set(ByVal value As String)
            If Not Me._SkippedChar.Equals(value) Then
                Me._SkippedChar = value
            End If
            ' Setting "" or Nothing first stores that value and then replaces it with " ", so the
            ' getter never returns an empty string or Nothing.
            If String.IsNullOrEmpty(Me._SkippedChar) Then
                ' When the TextBox is empty, the char NULL is converted into the char SPACE
                Me._SkippedChar = " "
            End If
        End Set
    End Property

    Public Property ReportFormat As XlDirection
    Public Property RecolorOOTValues As Boolean = True
    Public Property UnderlineOOTValues As Boolean = True
    Public Property UseExcelInterop As Boolean = True
    Public Property AutoOpenTargetFile As Boolean
    Public Property OutputFile As XlOutFile
    ''' <summary>
    ''' fields names and positions in the main trace file (excel ii parte del nome)
    ''' not in report file
    ''' </summary>
    Public Property TraceFields() As New XlTraceFields
    ''' <summary>
    ''' BindingList raises list-change events, which lets Windows Forms controls bound to it
    ''' refresh.
    ''' </summary>
    Public Property Report() As New System.ComponentModel.BindingList(Of Excel_Report)
End Class

Public Class XlOutFile
    Public Property Path As String
    Public Property Name As List(Of String)
    Public Property TempTargetName As String
    Public Property Separator As String = "_"
    Public Property UseCounter As Boolean

    Public Overrides Function ToString() As String
        ' Joins with commas rather than Separator; an unset Name gives an empty string.
        Return $"{String.Join(",", If(Name, New List(Of String)))}"
    End Function

End Class

Public Class GenTraceFields
    Public Property BookName As String
    Public Property SheetName As String
    Public Property MeasNumber As String
End Class

Public Class Excel_Report
    Public Property Name As XlPropName
    Public Property Description As String = ""
    ''' <summary>
    ''' Column and Row are kept as text and default to empty strings.
    ''' </summary>
    Public Property Column As String = ""
    Public Property Row As String = ""
    Public Property Use As Boolean

    Public Overrides Function ToString() As String
        Return $"{Name}; {Description}"
    End Function
End Class

Public Class XlTraceFields
    ''' <summary>
    ''' Public fields created on construction, not properties.
    ''' </summary>
    Public GeneralTraceFields As New GenTraceFields
    Public HeaderTraceFields As New System.ComponentModel.BindingList(Of XlHeaderTraceField)
End Class

Public Class XlHeaderTraceField
    Public Property Name As String = ""
    Public Property XlColumn As String = ""
    Public Property XlRow As String = ""
    Public Property Use As Boolean

    Public Overrides Function ToString() As String
        Return $"{Name}"
    End Function
End Class

Public Class IdSheetRng
    Public Xrng As New System.ComponentModel.BindingList(Of Characteristic)
End Class
