Imports System.ComponentModel

Namespace XlGlobal

    ''' <summary>
    ''' Holds export settings, an error text and a success flag, plus helpers that load the report
    ''' ranges for a design and check that they can be written.
    ''' </summary>
    Public Class XlExport

        Public Property File As String
        Public Property SecondFile As String
        Public Property Copy As String
        Public Property MasterSheet As String
        Public Property UsedSheet As String
        Public Property [Error] As String

        Public Property Number As Integer
        Public Property IsSecond As Boolean
        Public Property Success As Boolean

        ''' <summary>
        ''' Returns Nothing for a missing design; otherwise the UseExcelInterop flag picks the
        ''' interop reader or the ExcelPro reader, and each builds the range list its own way.
        ''' </summary>
        Public Function XlReportRange(xlDesign As ExcelDesign) As BindingList(Of ReportRange)
            If xlDesign Is Nothing Then Return Nothing

            If xlDesign.UseExcelInterop Then
                Return VelviLin.Interop.Mdl_XlGeneral.GetReportRange(xlDesign)
            Else
                Dim Pro As New VelviLin.Progress.ExcelPro
                Return Pro.GetReportRangePro(xlDesign)
            End If
        End Function

        Public Function XlReportCell(report As BindingList(Of ReportRange)) As ReportRange
            ' Only entries 11, 12 and 13 are candidates, so the list must hold at least 14
            ' entries, and each candidate with a Cells list needs one cell there. Candidates
            ' without Cells are dropped, and the rest are ordered by the length and then the text
            ' of their first ColLetter, so "B" comes before "AA". Nothing is returned when
            ' no candidate is left.
            Return New ReportRange() {report(11), report(12), report(13)}.Where(Function(x) x IsNot Nothing AndAlso x.Cells IsNot Nothing).OrderBy(Function(l) If(l.Cells.Item(0).ColLetter, String.Empty).Length).ThenBy(Function(l) l.Cells.Item(0).ColLetter).FirstOrDefault
        End Function

        Public Function EvaluateErrorString(report As BindingList(Of ReportRange)) As String
            Const B1 As String = "EvaluateErrorString"
            Try
                ' The checks run in a fixed order and the first one that fails decides the
                ' message. First, no important output property may lack cells everywhere; then
                ' entry 7 must have cells; then the list must not be empty.
                Dim condA As Boolean = Not Mdl_Functions.ImportantOutputProperties(report).Any(Function(x) x.Cells IsNot Nothing AndAlso x.Cells.Count > 0)
                If condA Then Return LangString("Status_ExcelImportantPropsMissing", False)
                Dim condB As Boolean = report(7) Is Nothing OrElse report(7).Cells Is Nothing OrElse report(7).Cells.Count <= 0
                If condB Then Return LangString("Status_ExcelCharCellsZero", False)
                Dim condE As Boolean = Not report.Count > 0
                If condE Then Return LangString("Status_ExcelNullOutput", False)
            Catch ex As Exception
                ' The exception is reported and the method falls through, so Nothing means either
                ' that no problem was found or that an error was already shown.
                ex.WriteErrorMessage(True, B1, MessageBoxIcon.Hand)
            End Try
            Return Nothing
        End Function

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' A plain row and column pair with no default values set.
    ''' </summary>
    Public Class XlCellAddress

        Public Property Row As Integer
        Public Property Col As Integer

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' A named report property together with the cells it is written to; ToString is used for
    ''' display.
    ''' </summary>
    Public Class ReportRange
        Public Property Name As XlPropName
        Public Property Description As String
        Public Property Cells As BindingList(Of ReportCell)

        Public Overrides Function ToString() As String
            Return $"{Name} {Description}"
        End Function

        Public Sub New()

        End Sub

    End Class

    Public Class ReportCell
        ''' <summary>
        ''' Unset coordinates are 0 in interop mode and -1 otherwise, and the mode is read when the
        ''' object is created. Combine_DateTime counts a coordinate as set only when it is above
        ''' this same value.
        ''' </summary>
        Public Property Row As Integer = If(ExcelReport.UseExcelInterop, 0, -1)
        Public Property Column As Integer = If(ExcelReport.UseExcelInterop, 0, -1)
        Public Property ColLetter As String

        Public Overrides Function ToString() As String
            Return $"Row={Row}; Column={Column}; Letter={ColLetter}"
        End Function

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' Combine is worked out once in the constructor and is not updated if the report changes
    ''' later.
    ''' </summary>
    Public Class CombineDateAndTime
        Public Property Combine As Boolean

        Public Sub New(report As BindingList(Of ReportRange), Optional checkBoth As Boolean = False)
            Combine = Combine_DateTime(report, checkBoth)
        End Sub
        Public Sub New()

        End Sub

        Private Function Combine_DateTime(report As BindingList(Of ReportRange), Optional checkBoth As Boolean = False) As Boolean
            Const B1 As String = "Combine_DateTime"
            Dim resultAsBoolean = False
            Try
                ' Only the first cell of entries 5 and 6 is compared.
                Dim firstRange As ReportRange = report(5), secondRange As ReportRange = report(6)
                If firstRange.Cells Is Nothing OrElse secondRange.Cells Is Nothing Then Return resultAsBoolean
                Dim firstCell As ReportCell = firstRange.Cells.Item(0), secondCell As ReportCell = secondRange.Cells.Item(0)
                Dim nullValue = If(ExcelReport.UseExcelInterop, 0, -1)

                ' In Column format, (Row 3, Col 2) and (Row 5, Col 2) combine when checkBoth is
                ' False. They do not combine when it is True, because the rows must then also be
                ' set and equal.
                Select Case ExcelReport.ReportFormat
                    Case XlDirection.Column
                        If Not (firstCell.Column > nullValue AndAlso secondCell.Column > nullValue) Then Return resultAsBoolean
                        If checkBoth Then
                            If firstCell.Column = secondCell.Column AndAlso firstCell.Row > nullValue AndAlso secondCell.Row > nullValue AndAlso firstCell.Row = secondCell.Row Then resultAsBoolean = True
                        Else
                            If firstCell.Column = secondCell.Column Then resultAsBoolean = True
                        End If
                    Case Else
                        ' In other formats only the rows matter, so (Row 4, Col 1) and (Row 4, Col
                        ' 7) combine.
                        If firstCell.Row > nullValue AndAlso secondCell.Row > nullValue AndAlso firstCell.Row = secondCell.Row Then resultAsBoolean = True
                End Select

            Catch ex As Exception
                ' A short list or an empty Cells list ends up here, and the result stays False.
                ex.WriteErrorMessage(True, B1, MessageBoxIcon.Hand)
            End Try
            Return resultAsBoolean
        End Function

    End Class

End Namespace
