''' <summary>
''' Where the characteristics come from.
''' </summary>
Public Enum ImportType
    Null
    PCD
    QDAS
    QUINDOS
End Enum

''' <summary>
''' What the characteristics are written to.
''' </summary>
Public Enum ExportType
    Null
    ASCII
    EXCEL
End Enum

''' <summary>
''' Which Q-DAS values a start parameter asks for.
''' </summary>
Public Enum FilterType
    Null
    BOTH
    REPORT
    STAT
End Enum

''' <summary>
''' The kind of a design file. Zero marks a file that does not say.
''' </summary>
Public Enum ConfigType
    ASCII = 1
    EXCEL = 2
End Enum

Public Enum LoopType
    [Default]
    DoUntil
    [While]
End Enum

''' <summary>
''' The value is the index of the design's caption, CbExcelDesignType{n}.
''' </summary>
Public Enum XlDesignType
    [Default]
    XlDesign1
    XlDesign2
End Enum

''' <summary>
''' How an Excel report runs: Row puts the characteristics side by side, Column one below the other.
''' </summary>
Public Enum XlDirection
    Row
    Column
End Enum

''' <summary>
''' The rows of an Excel design, in the order of their captions DgvReportDataLabel{n}.
''' </summary>
Public Enum XlPropName
    Number
    ID
    Axis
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
    BON
    Comment
    Feature
    Datums
    DPartDescription
    DPartAmendment
    DPartNumber
    PageNumber
    PageOfPages
End Enum

''' <summary>
''' The columns of an ASCII design, in the order of their captions DgvAsciiCb{n}.
''' </summary>
Public Enum AscPropName
    None
    ID
    AxLetter
    NOM
    UTOL
    LTOL
    MEAS
    DEV
    OOT
    MIN
    MAX
    BONUS
    MMC
    Feat1
    Feat2
    Feat3
    Datum1
    Datum2
    Datum3
    DimType
    Marked
    Unit
    OutType
    Comm
End Enum

''' <summary>
''' The header grid in use (General.HeaderType): the text header or the spreadsheet header.
''' </summary>
Public Enum TemplateCol
    ASCII
    EXCEL
End Enum

Public Enum HeaderSelect
    Classic
End Enum
