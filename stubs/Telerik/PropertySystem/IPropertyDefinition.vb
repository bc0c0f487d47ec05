' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' the marker for a cell property, as Worksheet.GetUsedCellRange takes it.
Namespace Telerik.Windows.Documents.Spreadsheet.PropertySystem

    Public Interface IPropertyDefinition
    End Interface

End Namespace
