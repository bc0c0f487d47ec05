''' <summary>
''' Wraps the whole settings tree in one VelviLin property, so the JSON written from a Root has
''' that single top-level key holding every section.
''' </summary>
Public Class Root

    Public Property VelviLin() As ApplicationSettings

    ''' <summary>
    ''' Leaves VelviLin as Nothing. Newtonsoft.Json uses this public parameterless constructor
    ''' when reading, then fills only the properties present in the JSON.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(clsAppSettings As ApplicationSettings)
        Me.VelviLin = clsAppSettings
    End Sub

End Class

Public Class ApplicationSettings

    Public Property General() As General
    Public Property QDAS() As UcQDAS
    Public Property PCDMIS() As UcPCDMIS
    Public Property Advanced() As Advanced
    Public Property ASCII() As UcASCII

    Public Property EXCEL() As UcEXCEL

    ''' <summary>
    ''' Import, Export, AutoExit and CloseInLoop are never written to or read from the JSON, so
    ''' they hold their type defaults after every load until code sets them.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    Public Property Import() As ImportType
    <Newtonsoft.Json.JsonIgnore>
    Public Property Export() As ExportType

    <Newtonsoft.Json.JsonIgnore>
    Public Property AutoExit As Boolean
    <Newtonsoft.Json.JsonIgnore>
    Public Property CloseInLoop As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Assigns all six persisted sections; the four JSON-ignored properties keep their
    ''' defaults.
    ''' </summary>
    Public Sub New(general As General, qdas As UcQDAS, pcd As UcPCDMIS, advanced As Advanced, ascii As UcASCII, excel As UcEXCEL)
        Me.General = general
        Me.QDAS = qdas
        Me.PCDMIS = pcd
        Me.Advanced = advanced
        Me.EXCEL = excel
        Me.ASCII = ascii
    End Sub

End Class

Public Class General

    Public Property ThemeLight As Boolean
    ''' <summary>
    ''' Initializers run on construction, so a key missing from the JSON keeps these defaults
    ''' instead of becoming Nothing or zero.
    ''' </summary>
    Public Property Language As String = "English"
    Public Property DateFormat As String = "yyyy-MM-dd"
    Public Property HeaderType As Short = 0
    Public Property QuantityIndex As Integer = 0
    Public Property AlwaysAllCharacteristics As Boolean = True
    ''' <summary>
    ''' The window's size and position, written with General when the program closes and read at
    ''' the next start.
    ''' </summary>
    Public Property AppWindow As Window

    Public Sub New()

    End Sub

    Public Sub New(appWindow As Window)

        Me.AppWindow = appWindow

    End Sub

End Class

Public Class UcQDAS

    ''' <summary>
    ''' Has no initializer, so it stays Nothing unless assigned or present in the JSON; check it
    ''' before iterating.
    ''' </summary>
    Public Property QdasIdFrom As List(Of String)
    Public Property IdSeparator As String = "."

    Public Sub New()

    End Sub

End Class

Public Class UcPCDMIS

    Public Property OutputTPAxisOnly As Boolean = False

    Public Property InternalPositiveReporting As Boolean

    Public Property MultiLineComments As Boolean = True

    Public Property MinimizeToTray As Boolean

    Public Property PcdCmdMode As Integer

    ''' <summary>
    ''' PcdOnline is runtime-only and resets to False whenever settings are reloaded.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore>
    Public Property PcdOnline As Boolean

    Public Sub New()

    End Sub

End Class

Public Class Advanced

    Public Property SkriPri As Boolean
    Public Property ShowProgress As Boolean
    Public Property UseAxisLetter As Boolean = True
    Public Property AxLetterExtended As Boolean
    Public Property DecimalPlaces As Integer = 3
    ''' <summary>
    ''' Kept as text, not a number, so consumers must parse it themselves.
    ''' </summary>
    Public Property ActionLimit As String = "100"

    Public Sub New()

    End Sub

End Class

Public Class UcASCII
    Public Property AsciiConfigFile As String = "..."

    Public Sub New()

    End Sub

End Class

Public Class UcEXCEL
    Public Property ExcelColumnFormat As Boolean
    Public Property ExcelConfigFile As String = "..."

    Public Sub New()

    End Sub

End Class

Public Class Window

    Public Property Height As Integer = 600
    Public Property Width As Integer = 1000
    Public Property LocX As Integer = 0
    Public Property LocY As Integer = 0

    Public Sub New()

    End Sub

End Class

Public Class AsciiDesign

    Public Property ConfigType As ConfigType
    Public Property FeatureFilter As Integer = 2
    Public Property Separator As String = ";"
    Public Property SkippedChar As String = ""
    ''' <summary>
    ''' These three sub-objects are created eagerly, so a new AsciiDesign never holds Nothing
    ''' here, though JSON with an explicit null can still overwrite them.
    ''' </summary>
    Public Property OutputFile As OutFile = New OutFile
    Public Property OutputValues As AscValues = New AscValues
    Public Property HeaderTraceFields As TraceFields = New TraceFields

    Public Sub New()

    End Sub

End Class

Public Class OutFile

    ''' <summary>
    ''' Every setter path ends with this field non-empty and starting with a dot, which is why
    ''' the Equals call in the setter never runs on Nothing.
    ''' </summary>
    Private _FileExtension As String = ".csv"
    Public Property Path As String
    Public Property Name As List(Of String)

    ''' <summary>
    ''' Normalizes each assignment. For example, "txt" becomes ".txt", ".xls" stays unchanged,
    ''' and Nothing or "" falls back to ".csv".
    ''' </summary>
    Public Property FileExtension As String
        Get
            Return Me._FileExtension
        End Get
        Set(value As String)
            If Not Me._FileExtension.Equals(value) Then
                Me._FileExtension = value
            End If
            If String.IsNullOrEmpty(Me._FileExtension) Then
                Me._FileExtension = ".csv"
            End If
            If Not Me._FileExtension.StartsWith(".") Then
                Me._FileExtension = $".{Me._FileExtension}"
            End If
        End Set
    End Property

    Public Property Separator As String = "_"

    Public Property UseCounter As Boolean

    ''' <summary>
    ''' Joins the name parts with commas, so {"Part","Op"} gives "Part,Op"; an unset Name gives
    ''' an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{String.Join(",", If(Name, New List(Of String)))}"
    End Function

End Class

''' <summary>
''' Pairs a column ID with its number. ToString shows ID "X" with Num 3 as "X - 3".
''' </summary>
Public Class Asc_Values

    Public Property Num As Integer
    Public Property ID As String = ""

    Public Sub New()
    End Sub

    Public Overrides Function ToString() As String
        Return $"{Me.ID} - {Me.Num}"
    End Function

End Class

Public Class AscValues

    ''' <summary>
    ''' A public field rather than a property, which Newtonsoft.Json still serializes by
    ''' default. BindingList raises ListChanged, so bound controls update on add or remove.
    ''' </summary>
    Public AscValue As New System.ComponentModel.BindingList(Of Asc_Values)

    Public Sub New()
    End Sub

End Class

Public Class Asc_Header

    Public Property Name As String = ""
    Public Property Description As String = ""

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Name "Part" with Description "Nr" displays as "Part; Nr".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{Me.Name}; {Me.Description}"
    End Function

End Class

Public Class TraceFields
    ''' <summary>
    ''' Header fields are held in a BindingList field, serialized the same way as AscValue.
    ''' </summary>
    Public eg As New System.ComponentModel.BindingList(Of Asc_Header)
    Public Sub New()
    End Sub

End Class
