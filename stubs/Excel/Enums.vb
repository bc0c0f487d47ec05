' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel), not Excel: the enum
' values the program uses, with Excel's own numbers.

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>File formats that Workbook.SaveAs accepts.</summary>
    Public Enum XlFileFormat
        xlOpenXMLWorkbook = 51
        xlOpenXMLWorkbookMacroEnabled = 52
        xlExcel8 = 56
    End Enum

    ''' <summary>Directions for Range.End.</summary>
    Public Enum XlDirection
        xlDown = -4121
        xlToLeft = -4159
        xlToRight = -4161
        xlUp = -4162
    End Enum

End Namespace

' Imported by the program but nothing from it is used.
Namespace Microsoft.Office.Core
End Namespace
