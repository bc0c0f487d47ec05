' Stand-in for Telerik's spreadsheet library (Telerik.Windows.Documents.Spreadsheet), handing on to NPOI:
' the .xls, .xlsx and .xlsm format providers.
Imports System.IO
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders
Imports Telerik.Windows.Documents.Spreadsheet.Model

Namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders

    ''' <summary>What the three providers share: each reads and writes its one format through WorkbookIO.</summary>
    Public MustInherit Class NpoiFormatProvider
        Implements IBinaryWorkbookFormatProvider

        Private ReadOnly _format As WorkbookFormat

        Friend Sub New(format As WorkbookFormat)
            _format = format
        End Sub

        Public Function Import(input As Stream, timeout As TimeSpan?) As Workbook Implements IWorkbookFormatProvider.Import
            Return WorkbookIO.Import(_format, input, timeout)
        End Function

        Public Sub Export(workbook As Workbook, output As Stream, timeout As TimeSpan?) Implements IWorkbookFormatProvider.Export
            WorkbookIO.Export(_format, workbook, output, timeout)
        End Sub

        Public Function Import(input As Byte()) As Workbook Implements IBinaryWorkbookFormatProvider.Import
            Return WorkbookIO.Import(_format, input)
        End Function

        Public Function Export(workbook As Workbook) As Byte() Implements IBinaryWorkbookFormatProvider.Export
            Return WorkbookIO.Export(_format, workbook)
        End Function

    End Class

End Namespace

Namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders.Xls

    ''' <summary>Excel 97-2003 workbooks (.xls), through NPOI's HSSF.</summary>
    Public Class XlsFormatProvider
        Inherits NpoiFormatProvider

        Public Sub New()
            MyBase.New(WorkbookFormat.Xls)
        End Sub

    End Class

End Namespace

Namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders.OpenXml.Xlsx

    ''' <summary>Excel workbooks (.xlsx), through NPOI's XSSF.</summary>
    Public Class XlsxFormatProvider
        Inherits NpoiFormatProvider

        Public Sub New()
            MyBase.New(WorkbookFormat.Xlsx)
        End Sub

    End Class

End Namespace

Namespace Telerik.Windows.Documents.Spreadsheet.FormatProviders.OpenXml.Xlsm

    ''' <summary>Macro-enabled Excel workbooks (.xlsm), through NPOI's XSSF; a macro project read in is kept.</summary>
    Public Class XlsmFormatProvider
        Inherits NpoiFormatProvider

        Public Sub New()
            MyBase.New(WorkbookFormat.Xlsm)
        End Sub

    End Class

End Namespace
