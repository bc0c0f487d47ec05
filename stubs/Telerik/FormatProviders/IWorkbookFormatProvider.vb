' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' the two ways a format provider reads and writes a workbook, through a stream or a byte array.
Imports System.IO
Imports Telerik.Windows.Documents.Spreadsheet.Model

Namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders

    Public Interface IWorkbookFormatProvider
        ''' <summary>Reads a workbook; throws TimeoutException when it takes longer than timeout.</summary>
        Function Import(input As Stream, timeout As TimeSpan?) As Workbook
        ''' <summary>Writes the workbook to output, which stays open; throws TimeoutException after timeout.</summary>
        Sub Export(workbook As Workbook, output As Stream, timeout As TimeSpan?)
    End Interface

    Public Interface IBinaryWorkbookFormatProvider
        Inherits IWorkbookFormatProvider
        Overloads Function Import(input As Byte()) As Workbook
        Overloads Function Export(workbook As Workbook) As Byte()
    End Interface

End Namespace
