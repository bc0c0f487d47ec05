' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' the .xls, .xlsx and .xlsm format providers.
Imports System.IO
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders
Imports Telerik.Windows.Documents.Spreadsheet.Model

Namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders.Xls

    ''' <summary>Excel 97-2003 workbooks (.xls), through NPOI's HSSF.</summary>
    Public Class XlsFormatProvider
        Implements IBinaryWorkbookFormatProvider

        Public Function Import(input As Stream, timeout As TimeSpan?) As Workbook Implements IWorkbookFormatProvider.Import
            Return WorkbookIO.Import(WorkbookFormat.Xls, input, timeout)
        End Function

        Public Sub Export(workbook As Workbook, output As Stream, timeout As TimeSpan?) Implements IWorkbookFormatProvider.Export
            WorkbookIO.Export(WorkbookFormat.Xls, workbook, output, timeout)
        End Sub

        Public Function Import(input As Byte()) As Workbook Implements IBinaryWorkbookFormatProvider.Import
            Return WorkbookIO.Import(WorkbookFormat.Xls, input)
        End Function

        Public Function Export(workbook As Workbook) As Byte() Implements IBinaryWorkbookFormatProvider.Export
            Return WorkbookIO.Export(WorkbookFormat.Xls, workbook)
        End Function

    End Class

End Namespace

Namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders.OpenXml.Xlsx

    ''' <summary>Excel workbooks (.xlsx), through NPOI's XSSF.</summary>
    Public Class XlsxFormatProvider
        Implements IBinaryWorkbookFormatProvider

        Public Function Import(input As Stream, timeout As TimeSpan?) As Workbook Implements IWorkbookFormatProvider.Import
            Return WorkbookIO.Import(WorkbookFormat.Xlsx, input, timeout)
        End Function

        Public Sub Export(workbook As Workbook, output As Stream, timeout As TimeSpan?) Implements IWorkbookFormatProvider.Export
            WorkbookIO.Export(WorkbookFormat.Xlsx, workbook, output, timeout)
        End Sub

        Public Function Import(input As Byte()) As Workbook Implements IBinaryWorkbookFormatProvider.Import
            Return WorkbookIO.Import(WorkbookFormat.Xlsx, input)
        End Function

        Public Function Export(workbook As Workbook) As Byte() Implements IBinaryWorkbookFormatProvider.Export
            Return WorkbookIO.Export(WorkbookFormat.Xlsx, workbook)
        End Function

    End Class

End Namespace

Namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders.OpenXml.Xlsm

    ''' <summary>Macro-enabled Excel workbooks (.xlsm), through NPOI's XSSF; a macro project read in is kept.</summary>
    Public Class XlsmFormatProvider
        Implements IBinaryWorkbookFormatProvider

        Public Function Import(input As Stream, timeout As TimeSpan?) As Workbook Implements IWorkbookFormatProvider.Import
            Return WorkbookIO.Import(WorkbookFormat.Xlsm, input, timeout)
        End Function

        Public Sub Export(workbook As Workbook, output As Stream, timeout As TimeSpan?) Implements IWorkbookFormatProvider.Export
            WorkbookIO.Export(WorkbookFormat.Xlsm, workbook, output, timeout)
        End Sub

        Public Function Import(input As Byte()) As Workbook Implements IBinaryWorkbookFormatProvider.Import
            Return WorkbookIO.Import(WorkbookFormat.Xlsm, input)
        End Function

        Public Function Export(workbook As Workbook) As Byte() Implements IBinaryWorkbookFormatProvider.Export
            Return WorkbookIO.Export(WorkbookFormat.Xlsm, workbook)
        End Function

    End Class

End Namespace
