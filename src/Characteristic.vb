''' <summary>
''' Holds the data of one import: each Characteristic carries the identifiers, axis, feature and
''' datum texts, flags and values of one row, and CharacteristicsList gathers them in a BindingList
''' together with the part header texts, two dictionaries and two trace lists. KFields, Clone and
''' OriginalValues are holders that a Characteristic refers to. The classes only store values; apart
''' from the ToString text, nothing here computes or checks anything.
''' </summary>
Public Class Characteristic
    Public Property ID As String
    Public Property DisplayID As String
    Public Property FullID As String
    Public Property PcdDisplayID As String
    ''' <summary>
    ''' Created with each Characteristic, so KField is not Nothing after construction; its integer
    ''' starts at 0 and its strings as empty text.
    ''' </summary>
    Public Property KField() As New KFields

    Public Property AxLetter As String
    Public Property AxLetterEx As String
    Public Property DimType As String
    Public Property DimNumber As Integer
    Public Property DimItemCounter As Integer
    Public Property LoopIndex As Integer

    Public Property MMC As String
    Public Property Feat1 As String
    Public Property Feat2 As String
    Public Property Feat3 As String
    Public Property Datum1 As String
    Public Property Datum2 As String
    Public Property Datum3 As String
    Public Property OutType As String
    Public Property Unit As String
    Public Property Symbol As String
    Public Property SymbolShort As String

    ''' <summary>
    ''' Starts as an empty list, so lines can be added without a null check.
    ''' </summary>
    Public Property Comments() As New List(Of String)
    Public Property Comm As String

    Public Property UniqueID As String

    Public Property Marked As Boolean
    Public Property Skipped As Boolean
    Public Property IsFcfCommand As Boolean
    Public Property IsGeoTolCommand As Boolean
    Public Property IsLegacyCommand As Boolean
    Public Property IsSizeCommand As Boolean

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
    ''' Not created with the Characteristic: it stays Nothing until a caller assigns one, so readers
    ''' must check it first.
    ''' </summary>
    Public Property Clone As Clone

    Public Overrides Function ToString() As String
        ' For FullID "A1" and DimType "X" this gives "A1 - X"; a Nothing part shows as empty text,
        ' so the result always contains " - ".
        Return $"{ FullID } - { DimType }"
    End Function
End Class

Public Class CharacteristicsList

    ''' <summary>
    ''' A BindingList raises ListChanged when items are added or removed, so a grid bound to this
    ''' list follows those changes.
    ''' </summary>
    Public Property Characteristics As New System.ComponentModel.BindingList(Of Characteristic)

    ' Extracted directly from QDS file
    Public Property DFileName As String = ""
    Public Property DPartDescript As String = ""
    Public Property DPartAmendment As String = ""
    Public Property DPartNumber As String = ""

    ' Extracted from Non-QDS file
    Public DatumList As New Dictionary(Of String, String)
    Public InvalidFeat As New Dictionary(Of String, String)

    ' Exist in Non-QDS file only
    Public Property AsciiTraces() As New List(Of ClsTrace)
    Public Property ExcelTraces() As New List(Of ClsTrace)

End Class

Public Class KFields
    Public Property K0002 As Integer = 0
    Public Property K2001 As String = ""
    Public Property K2002 As String = ""
    Public Property K2003 As String = ""
    Public Property K2009 As String = ""
End Class

''' <summary>
''' The values of a characteristic as read, and the same values mirrored to a positive nominal,
''' so that the positive reporting setting can be switched back and forth.
''' </summary>
Public Class Clone
    ''' <summary>
    ''' Neither is created with the Clone; both stay Nothing until a caller assigns them.
    ''' </summary>
    Public Property Original As OriginalValues
    Public Property Positive As PositiveValues
End Class

Public Class OriginalValues
    Public Property [NOM] As Double
    Public Property [MEAS] As Double
    Public Property [UTOL] As Double
    Public Property [LTOL] As Double
    Public Property [DEV] As Double
    Public Property [MIN] As Double
    Public Property [MAX] As Double
End Class
