''' <summary>
''' Reads the command line at start-up into StartParameter, a fixed set of named string values, and
''' into the flag fields of Mdl_Declarations. InitArgs first fills every key with an empty value. It
''' then picks one of two formats: if any argument contains '/', the whole raw command line goes to
''' the positional old-style parser; otherwise each "Name:Value" argument goes to the keyed parser.
''' HasStartParameter decides whether those values are enough to run from arguments and sets
''' UseStartArgs. Every key must exist before it is read, so ParamList has to run before either
''' parser.
''' </summary>
Module StartArgs

    Public StartParameter As Dictionary(Of String, String)

    ''' <summary>
    ''' Rebuilds the dictionary with all fifteen keys set to empty. Later code reads keys such as
    ''' "ExcelConfig" through the indexer, which throws for a missing key, so every key has to be
    ''' present here.
    ''' </summary>
    Private Sub ParamList()
        StartParameter = New Dictionary(Of String, String) _
            From {
                {"Import", ""},
                {"PcdCmdMode", ""},
                {"TPAxisOnly", ""},
                {"ExcelFile", ""},
                {"SecondExcelFile", ""},
                {"ExcelConfig", ""},
                {"AsciiConfig", ""},
                {"QuindosFile", ""},
                {"QdasFile", ""},
                {"QdasMeasNum", ""},
                {"ResultType", ""},
                {"SecondResultType", ""},
                {"Export", ""},
                {"OutputPath", ""},
                {"Filter", ""}
            }
    End Sub

    Public Sub InitArgs()
        Try
            ParamList()

            Dim sysArgs() As String = System.Environment.GetCommandLineArgs()
            ' Any argument with a '/' selects the old positional format, including a keyed
            ' argument whose value contains '/'.
            If sysArgs.Any(Function(x) x.Contains("/"c)) = True Then

                ' Command() is the raw text after the program name, so "/A /book.xlsx /conf.cfg
                ' /ALL /1" splits into "", "A ", "book.xlsx ", "conf.cfg ", "ALL ", "1"; piece 0
                ' is whatever precedes the first slash.
                Dim args As String() = Command().ToString().Split("/"c)
                ' A failed old-style parse clears all parameter values, but flags it already set
                ' stay set.
                If Not CalculateOldArgs(args) Then
                    ParamList()
                End If

                ' Returning here keeps the keyed parser from also reading the old-style arguments.
                Exit Sub

            End If

            ' Element 0 is the executable path, so this needs at least one real argument; the
            ' Boolean result is not used.
            If sysArgs.Length > 1 Then CalculateArgs(sysArgs)

        Catch ex As Exception

        End Try
    End Sub

    Private Function CalculateArgs(ByVal p() As String) As Boolean
        Try
            ' Starts at 1 to skip the executable path.
            For i As Int32 = 1 To p.Length - 1

                Dim param As String = String.Empty
                Dim value As String = String.Empty

                ' Splits at the first colon only, so "ExcelFile:C:\a.xlsx" gives param "ExcelFile"
                ' and value "C:\a.xlsx"; an argument without a colon leaves the value empty.
                If p(i).Contains(":"c) Then
                    param = p(i).Substring(0, p(i).IndexOf(":"c))
                    value = p(i).Substring(p(i).IndexOf(":"c) + 1)
                Else
                    param = p(i)
                End If

                ' Names are matched case-insensitively, and unknown names are ignored.
                Select Case param.ToUpper
                    Case "IMPORT"
                        StartParameter("Import") = value
                    Case "PCDCMDMODE"
                        StartParameter("PcdCmdMode") = value
                    Case "TPAXISONLY"
                        ' A bare "TPAxisOnly" switch counts as "1".
                        If value = String.Empty Then
                            StartParameter("TPAxisOnly") = "1"
                        Else
                            StartParameter("TPAxisOnly") = value
                        End If

                    Case "EXCELFILE"
                        StartParameter("ExcelFile") = value
                    Case "SECONDEXCELFILE"
                        StartParameter("SecondExcelFile") = value

                    Case "EXCELCONFIG", "CONFIGFILE"
                        StartParameter("ExcelConfig") = value
                    Case "ASCIICONFIG"
                        StartParameter("AsciiConfig") = value

                    Case "QDASFILE"
                        StartParameter("QdasFile") = value
                    Case "QDASMEASNUM"
                        StartParameter("QdasMeasNum") = value

                    Case "QUINDOSFILE"
                        StartParameter("QuindosFile") = value

                    Case "RESULTTYPE"
                        StartParameter("ResultType") = value
                    Case "SECONDRESULTTYPE"
                        StartParameter("SecondResultType") = value

                    Case "EXPORT"
                        StartParameter("Export") = value
                    Case "OUTPUTPATH"
                        StartParameter("OutputPath") = value

                    Case "FILTER"
                        StartParameter("Filter") = value

                    ' These switches take no value; any text after a colon is ignored and only the
                    ' module flag is set.
                    Case "LOG", "LOGGING"
                        DebugMode = True
                    Case "SHOWSETTINGS", "SETTINGS"
                        ShowSettingsPage = True

                    Case "AUTOEXIT", "AUTOCLOSE"
                        AutoExit = True
                    Case "ONLINE"
                        PcdOnline = True
                    Case "NOPCD"
                        NoPcDmis = True
                End Select
            Next

            ' Any exception inside the loop returns False and leaves the values assigned so far in
            ' place.
            Return HasStartParameter()

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' pp must already be upper-case, because only s is converted; "/excelfile:x" matches pp
    ''' "EXCELFILE".
    ''' </summary>
    Private Function ParFound(ByVal s As String, pp As String) As Boolean
        Return s.ToUpper.StartsWith(pp) OrElse s.ToUpper.StartsWith("/" & pp)
    End Function

    Public Function HasStartParameter() As Boolean
        ' Exit Function returns the default False when ParamList has not run.
        If StartParameter Is Nothing Then Exit Function

        ' Opening the settings page overrides any parameters and leaves UseStartArgs unchanged.
        If ShowSettingsPage = True Then Return False

        Dim res As Boolean = StartParameter.Any(Function(x) Not x.Value = String.Empty)

        ' With NoPcDmis set, UseStartArgs equals res. Otherwise it is True even when every value
        ' is empty, so that case still returns False.
        If NoPcDmis Then
            Dim l = (From kvp As KeyValuePair(Of String, String) In StartParameter Where Not kvp.Value = String.Empty).ToList
            UseStartArgs = l.Count > 0
        Else
            UseStartArgs = True
        End If

        Return res

    End Function

    ''' <summary>
    ''' Returns True at the first piece after index 0 whose text before any '/', upper-cased, is not
    ''' exactly one of the listed entries. For example "IMPORT:PCDMIS" is not listed, while "ONLINE"
    ''' is. It returns False if every piece matches or an exception occurs.
    ''' </summary>
    Private Function OldArgs(ByVal oldParam() As String) As Boolean
        Try
            Dim oldArgsList As New List(Of String) _
                From {
                    "IMPORT:",
                    "EXCELFILE:",
                    "SECONDEXCELFILE:",
                    "EXCELCONFIG:",
                    "QDASFILE:",
                    "RESULTTYPE:",
                    "SECONDRESULTTYPE:",
                    "EXPORT:",
                    "OUTPUTPATH:",
                    "FILTER:",
                    "ONLINE"
                }

            For i As Int32 = 1 To oldParam.Length - 1

                Dim ss As String = String.Empty
                Dim parNo As Int32 = 0

                If oldParam(i).StartsWith("/") Then
                    ss = oldParam(i).Split("/"c)(parNo)
                Else
                    ss = oldParam(i).Split("/"c)(parNo)
                End If

                If Not oldArgsList.Contains(ss.ToUpper) Then Return True
            Next i
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Positional format: piece 1 is the mode letter, 2 the Excel file, 3 the config, 4 the result
    ''' selection and 5 or 6 the filter. With fewer than four pieces, indexing throws, the catch
    ''' returns False and InitArgs clears the parameters.
    ''' </summary>
    Private Function CalculateOldArgs(ByVal ArgFeld() As String) As Boolean
        Try

            ' Import defaults to PCDMIS, so an unrecognised mode letter still imports from it.
            StartParameter("Import") = "PCDMIS" '"PCDMIS" oder "QDAS"

            ' Piece 1 is trimmed and prefixed with '/' before matching, so " a " matches "/A".
            Select Case "/" & ArgFeld(1).Trim.ToUpper
                Case "/A"
                    AutoExit = True
                    StartParameter("Import") = "PCDMIS"
                    StartParameter("ResultType") = ""
                Case "/O"
                    AutoExit = True
                    PcdOnline = True
                Case "/M"
                    AutoExit = True
                    StartParameter("Import") = "PCDMIS"
                Case "/Q"
                    StartParameter("Import") = "QDAS"
            End Select


            'Excel-Datei
            '---------------------------------------------------------------------
            If ArgFeld(2) IsNot Nothing AndAlso ArgFeld(3) IsNot Nothing Then

                ' Reaching this point selects Excel export; without Excel pieces the else branch
                ' selects ASCII.
                StartParameter("Export") = "EXCEL"
                ' Split pieces contain no '/', so IndexOf gives -1 and the whole piece is kept,
                ' including any trailing space.
                StartParameter("ExcelFile") = ArgFeld(2).Substring(ArgFeld(2).IndexOf("/"c) + 1)
                Dim ConfigName As String = ArgFeld(3).Substring(ArgFeld(3).IndexOf("/"c) + 1).Trim

                ' A .cfg config is converted to a .json file beside it unless that file already
                ' exists. A .json config is used only if it exists, and any other extension leaves
                ' ExcelConfig empty.
                Select Case System.IO.Path.GetExtension(ConfigName).ToUpper
                    Case ".CFG"
                        Dim jsonConfigName As String = IO.Path.ChangeExtension(ConfigName, ".json")
                        If Not IO.File.Exists(jsonConfigName) Then
                            ExcelReport = CfgToJson.Mdl_ConvertCfgToJson.Convert(ConfigName)

                            ' The converted JSON path is recorded only when conversion produced at
                            ' least one report entry.
                            If ExcelReport.Report IsNot Nothing AndAlso ExcelReport.Report.Count > 0 Then
                                StartParameter("ExcelConfig") = jsonConfigName
                            End If
                        Else
                            StartParameter("ExcelConfig") = jsonConfigName
                        End If

                        ' At this point ExcelConfig holds either the JSON path or an empty value;
                        ' either one is copied into the application settings.
                        AppSettings.ExcelReportSetup.ExcelConfigFile = StartParameter("ExcelConfig").Replace(".cfg", ".json")

                    Case ".JSON"
                        If IO.File.Exists(ConfigName) Then
                            StartParameter("ExcelConfig") = ConfigName
                        End If
                End Select
            Else
                StartParameter("Export") = "ASCII"
            End If
            '---------------------------------------------------------------------

            'QDAS-Datei
            '---------------------------------------------------------------------
            If ArgFeld.Length > 4 AndAlso ArgFeld(4) IsNot Nothing Then

                ' startIndex is the piece position where the filter value is read.
                Dim startIndex As Int32 = 0
                Select Case ArgFeld(4).Substring(ArgFeld(4).IndexOf("/"c) + 1).Trim.ToUpper
                    Case "ALL"
                        StartParameter("ResultType") = ""
                        startIndex = 5

                    Case "ALO"
                        ' ALO keeps the first result type and adds a second one of "OOT,CRIT".
                        ' Because it reads piece 5 as a file path, a line ending at piece 4 throws
                        ' here and the whole parse fails.
                        StartParameter("SecondResultType") = "OOT,CRIT"
                        ' The second Excel file is taken untrimmed and only if it exists.
                        If Not String.IsNullOrEmpty(ArgFeld(5)) AndAlso System.IO.File.Exists(ArgFeld(5)) Then
                            StartParameter("SecondExcelFile") = ArgFeld(5)
                        End If
                        startIndex = 6

                    Case "OOT"
                        StartParameter("ResultType") = "OOT"
                        startIndex = 5

                    Case Else
                        StartParameter("ResultType") = ""
                        startIndex = 5
                End Select

                ' Filter defaults to "2" when no filter piece follows.
                StartParameter("Filter") = "2"

                If Not startIndex = 0 Then
                    ' Example: pieces ending "ALL ", "1" give startIndex 5, the trimmed value "1"
                    ' and a stored Filter of "2".
                    If ArgFeld.Length > startIndex Then StartParameter("Filter") = ChangeFilter(ArgFeld(startIndex).Substring(ArgFeld(startIndex).IndexOf("/"c) + 1).Trim)
                End If
            End If


            Return True
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Translates old filter numbers into the current ones: 1 and 2 swap, 3 becomes 0, and anything
    ''' else, including empty, becomes "2".
    ''' </summary>
    Private Function ChangeFilter(ByVal oldFilter As String) As String
        Try
            Select Case oldFilter
                Case "1"
                    Return "2"
                Case "2"
                    Return "1"
                Case "3"
                    Return "0"
                Case Else
                    Return "2"
            End Select
        Catch
            Return "2"
        End Try
    End Function

End Module
