''' <summary>
''' Row indexes of an Excel design and the small offsets the Excel report code counts with.
''' </summary>
Module Excel_BaseDefinitions

    Public Const CustInt0 As Integer = 0
    Public Const CustInt1 As Integer = 1
    Public Const CustInt2 As Integer = 2
    Public Const CustInt3 As Integer = 3

    ''' <summary>
    ''' The same order as XlPropName: the value is the index of the design row.
    ''' </summary>
    Public Enum ReportProperty
        Number
        ID
        DimType
        Symbol
        Unit
        [Date]
        Time
        Skipped
        NOM
        UTOL
        LTOL
        Actual
        DEV
        OOT
        Tolbon
        Comment
        Feature
        Datums
        DPartDescription
        DPartAmendment
        DPartNumber
        PageNumber
        PageOfPages
    End Enum

End Module
