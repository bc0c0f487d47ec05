''' <summary>
''' Wraps the settings so the saved JSON has a single top-level VelviLin object.
''' </summary>
Public Class Root
    ''' <summary>
    ''' The empty constructor leaves VelviLin as Nothing. The other constructor wraps an existing
    ''' settings instance under this single property.
    ''' </summary>
    Public Property VelviLin As ApplicationSettings
    Public Sub New()

    End Sub

    Public Sub New(clsAppSettings As ApplicationSettings)
        VelviLin = clsAppSettings
    End Sub
End Class

Public Class ApplicationSettings
    Public Property General As General
    Public Property ASCII As ASCII
    Public Property ExcelReportSetup As ExcelReportSetup
    ''' <summary>
    ''' With this constructor, General, ASCII and ExcelReportSetup all stay Nothing until assigned,
    ''' so callers reading a section should check for Nothing first.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(general As General, ascii As ASCII, excelReportSetup As ExcelReportSetup)
        Me.General = general
        Me.ExcelReportSetup = excelReportSetup
        Me.ASCII = ascii
    End Sub
End Class

Public Class General
    Public Property Language As String = "English"
    Public Property DateFormat As String = "yyyy-MM-dd"
    Public Property ThemeLight As Boolean
    Public Property MinimizeToTray As Boolean
    Public Property PcdCmdMode As Short = 0
    Public Property ShowProgress As Boolean
    Public Property MultiLineComments As Boolean = True
    Public Property UseAxisLetter As Boolean = True
    Public Property AxLetterExtended As Boolean
    Public Property DecimalPlaces As Integer = 3
    Public Property ActionLimit As String = ""
    Public Property HeaderType As Short = 0
    Public Property QuantityIndex As Integer = 0
    ''' <summary>
    ''' QdasIdFrom has no initializer, so it is Nothing, not an empty list, until something assigns
    ''' it.
    ''' </summary>
    Public Property QdasIdFrom As List(Of String)
    Public Property IdSeparator As String = "."
    Public Property AlwaysAllCharacteristics As Boolean = True
    Public Property OutputTPAxisOnly As Boolean = False
    ''' <summary>
    ''' Only New(appWindow) sets AppWindow. With the empty constructor it stays Nothing, even though
    ''' Window has usable defaults.
    ''' </summary>
    Public Property AppWindow As Window

    Public Sub New()

    End Sub

    Public Sub New(appWindow As Window)
        Me.AppWindow = appWindow
    End Sub
End Class

Public Class Window
    ''' <summary>
    ''' The defaults give a 1000 by 600 window at position 0,0.
    ''' </summary>
    Public Property Height As Integer = 600
    Public Property Width As Integer = 1000
    Public Property LocX As Integer = 0
    Public Property LocY As Integer = 0
End Class

Public Class ExcelReportSetup
    Public Property ExcelColumnFormat As Boolean
    Public Property ExcelConfigFile As String = "..."
End Class

Public Class ASCII
    Public Property AsciiConfigFile As String = "..."
End Class

''' <summary>
''' These are public fields rather than properties. The three nested objects are created with the
''' instance, so a new AsciiDesign never has them as Nothing.
''' </summary>
Public Class AsciiDesign
    Public ConfigType As String = ""
    Public FeatureFilter As Integer = 2
    Public Separator As String = ";"
    Public SkippedChar As String = ""

    Public OutputFile As New OutFile
    Public OutputValues As New AscValues
    Public HeaderTraceFields As New TraceFields
End Class

Public Class OutFile
    Public Property Path As String = "..."
    ''' <summary>
    ''' Name starts as Nothing, unlike the other members here, which all have defaults.
    ''' </summary>
    Public Property Name As List(Of String)
    Public Property FileExtension As String = ".csv"
    Public Property Separator As String = ""
    Public Property UseCounter As Boolean
End Class

Public Class Asc_Values
    Public Property Num As Integer
    Public Property ID As String = ""
    ''' <summary>
    ''' Joins ID and Num with " - ", so ID "A1" with Num 5 shows as "A1 - 5".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{ID} - {Num}"
    End Function
End Class

Public Class AscValues
    ''' <summary>
    ''' BindingList raises ListChanged on adds and removes, so controls bound to it update without a
    ''' manual refresh.
    ''' </summary>
    Public AscValue As New ComponentModel.BindingList(Of Asc_Values)
End Class

Public Class Asc_Header
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Overrides Function ToString() As String
        ' Name "X" with Description "Y" shows as "X - Y".
        Return $"{Name} - {Description}"
    End Function
End Class

Public Class TraceFields
    Public bz As New ComponentModel.BindingList(Of Asc_Header)
End Class
