''' <summary>
''' The header traces of the current file as the exports use them, and opening a written file.
''' The traces of a file are FileTraces(ListIndex) for Q-DAS and Quindos files and PcdTraces for
''' the PC-DMIS routine; a design's header trace field picks a trace by name. For Quindos the names
''' must match exactly, for the other imports case is ignored (as in HeaderReport).
''' </summary>
Module Mdl_Traces

    ''' <summary>
    ''' Fills AsciiTraces of the current file with one trace per header trace field of the ASCII
    ''' design, in the design's order: the field's name, the value of the file's trace of that
    ''' name (empty when the file has none) and the field's description, which the ASCII export
    ''' writes as the label of the line.
    ''' </summary>
    Public Sub GetAsciiTraces()
        Try
            If AllDimensions Is Nothing OrElse ListIndex < 0 OrElse ListIndex >= AllDimensions.Count Then Exit Sub
            Dim traces As List(Of ClsTrace) = CurrentTraces()
            Dim asciiTraces As New List(Of ClsTrace)

            If AsciiReport?.HeaderTraceFields?.eg IsNot Nothing Then
                For Each field As Asc_Header In AsciiReport.HeaderTraceFields.eg
                    If String.IsNullOrWhiteSpace(field.Name) Then Continue For
                    Dim trace As ClsTrace = FindTrace(traces, field.Name)
                    asciiTraces.Add(New ClsTrace With {
                        .Name = field.Name,
                        .Value = If(trace?.Value, String.Empty),
                        .Descr = field.Description,
                        .TraceID = trace?.TraceID})
                Next
            End If

            ' A new list, because Q-DAS series of one file start out sharing the list object.
            AllDimensions(ListIndex).AsciiTraces = asciiTraces
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(GetAsciiTraces), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Fills ExcelTraces of the current file with the file's traces named by a header trace field
    ''' of the Excel design, under the field's name so that HeaderReport finds them. Fields the file
    ''' has no trace for are left out, so no empty value is written over the template.
    ''' </summary>
    Public Sub GetExcelTraces()
        Try
            If AllDimensions Is Nothing OrElse ListIndex < 0 OrElse ListIndex >= AllDimensions.Count Then Exit Sub
            Dim traces As List(Of ClsTrace) = CurrentTraces()
            Dim excelTraces As New List(Of ClsTrace)

            If ExcelReport?.TraceFields?.HeaderTraceFields IsNot Nothing Then
                For Each field As XlHeaderTraceField In ExcelReport.TraceFields.HeaderTraceFields
                    If String.IsNullOrWhiteSpace(field.Name) Then Continue For
                    Dim trace As ClsTrace = FindTrace(traces, field.Name)
                    If trace Is Nothing Then Continue For
                    excelTraces.Add(New ClsTrace With {
                        .Name = field.Name,
                        .Value = If(trace.Value, String.Empty),
                        .Descr = trace.Descr,
                        .TraceID = trace.TraceID})
                Next
            End If

            AllDimensions(ListIndex).ExcelTraces = excelTraces
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(GetExcelTraces), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The traces of the current file: the PC-DMIS traces for a PC-DMIS import, otherwise the
    ''' file's entry of FileTraces. An empty list when there are none.
    ''' </summary>
    Friend Function CurrentTraces() As List(Of ClsTrace)
        If AppSettings IsNot Nothing AndAlso AppSettings.Import = ImportType.PCD Then
            If PcdTraces IsNot Nothing Then Return PcdTraces.ToList
        ElseIf FileTraces IsNot Nothing AndAlso ListIndex > -1 AndAlso ListIndex < FileTraces.Count Then
            If FileTraces(ListIndex) IsNot Nothing Then Return FileTraces(ListIndex)
        End If
        Return New List(Of ClsTrace)
    End Function

    ''' <summary>
    ''' The first trace called name; Nothing when there is none.
    ''' </summary>
    Friend Function FindTrace(traces As List(Of ClsTrace), name As String) As ClsTrace
        Dim comparison As StringComparison = If(AppSettings IsNot Nothing AndAlso AppSettings.Import = ImportType.QUINDOS,
                                                StringComparison.Ordinal,
                                                StringComparison.OrdinalIgnoreCase)
        Return traces?.FirstOrDefault(Function(t) String.Equals(t?.Name, name, comparison))
    End Function

    ''' <summary>
    ''' Opens file with the application the system associates with its type (through OpenAFile,
    ''' which reports a missing file and leaves a file in use alone).
    ''' </summary>
    Public Sub OpenFileWithDefaultApp(file As String)
        Try
            OpenAFile(file, False)
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(OpenFileWithDefaultApp), MessageBoxIcon.Error)
        End Try
    End Sub

End Module
