Imports System.IO
Imports System.Linq
Imports System.Windows.Forms

Public Class AsciiExport
    ''' <summary>
    ''' The form controls the export reads from and reports to. The combo box is stepped through in
    ''' multi export, tlp is passed to AsciiFileName, strip hosts the progress bar and tssl shows
    ''' the status text.
    ''' </summary>
    Private ReadOnly cb As ComboBox
    Private ReadOnly strip As StatusStrip
    Private ReadOnly tssl As ToolStripStatusLabel
    Private ReadOnly tlp As TableLayoutPanel
    Private ReadOnly multiExport As Boolean
    ''' <summary>
    ''' Holds one AscExport per export attempt, appended in order. ExportAsciiFile always writes its
    ''' outcome into the last entry.
    ''' </summary>
    Private _ExportResults As List(Of AscExport)
    Public Property ExportResults As List(Of AscExport)
        Set(ByVal Value As List(Of AscExport))
            _ExportResults = Value
        End Set

        Get
            Return _ExportResults
        End Get
    End Property

    ''' <summary>
    ''' Outcome of one export: the target file, the status text shown to the user and whether the
    ''' file was written.
    ''' </summary>
    Public Class AscExport
        Public Property File As String
        Public Property Message As String
        Public Property Success As Boolean
    End Class

    ''' <summary>
    ''' Leaves every field unset. Only the five-argument constructor creates ExportResults.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal cb As ComboBox,
                   ByVal strip As StatusStrip,
                   ByVal tssl As ToolStripStatusLabel,
                   ByVal tlp As TableLayoutPanel,
                   ByVal multiExport As Boolean)
        Me.cb = cb
        Me.strip = strip
        Me.tssl = tssl
        Me.tlp = tlp
        Me.multiExport = multiExport
        ExportResults = New List(Of AscExport)
    End Sub

    ''' <summary>
    ''' Exports either every item in cb or only the item at ListIndex. It adds a result entry before
    ''' each export so that ExportAsciiFile finds its target in ExportResults.Last.
    ''' </summary>
    Public Sub FireAsciiExport()
        Try
            Dim _status_msg As String = Nothing
            Dim myFile As String = Nothing

            If multiExport Then

                For d As Integer = 0 To cb.Items.Count - 1
                    ' The index is selected before AsciiFileName is called, so each name is taken
                    ' while item d is selected. UsedDimensions(d) is used alongside combo item d.
                    cb.SelectedIndex = d
                    myFile = AsciiFileName(tlp)
                    ' The entry must be added before ExportAsciiFile runs, because that method
                    ' reads the file name from ExportResults.Last.
                    ExportResults.Add(New AscExport With {.File = myFile})

                    ' Only dimensions with at least one selected characteristic are exported. The
                    ' others get the not-selected message and an error-style status.
                    If UsedDimensions(d).Characteristics.ToList.Where(Function(x) x.Selected).ToArray.Length > 0 Then
                        ExportAsciiFile(UsedDimensions(d))
                        ' ExportResults(d) is the entry added in this iteration only while the
                        ' list started empty, as the constructor leaves it.
                        UpdateStatusLabel(ExportResults(d).Message, tssl, False)
                    Else
                        _status_msg = LangString("Status_NotSelected", False)
                        ExportResults(d).Message = _status_msg
                        UpdateStatusLabel(_status_msg, tssl, True)
                    End If
                Next

            Else

                myFile = AsciiFileName(tlp)
                ExportResults.Add(New AscExport With {.File = myFile})

                If UsedDimensions(ListIndex).Characteristics.ToList.Where(Function(y) y.Selected).ToArray.Length > 0 Then
                    ExportAsciiFile(UsedDimensions(ListIndex))
                    UpdateStatusLabel(ExportResults.Last.Message, tssl, False)
                Else
                    _status_msg = LangString("Status_NotSelected", False)
                    ExportResults.Last.Message = _status_msg
                    UpdateStatusLabel(_status_msg, tssl, True)
                End If

            End If

            ' Only the final entry is checked here. In multi export, earlier entries keep their
            ' own messages, and the status bar ends with the last outcome. A failure message gets
            ' the file appended, as in "message: <part.txt>".
            If Not ExportResults.Last.Success Then
                ExportResults.Last.Message = String.Join(": ", {ExportResults.Last.Message, String.Format("<{0}>", ExportResults.Last.File)})
                UpdateStatusLabel(ExportResults.Last.Message, tssl, True)
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "FireAsciiExport", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one delimited file: trace lines first, then a header row of output IDs, then one row
    ''' per output characteristic with the columns those IDs select. Returns True only when lines
    ''' were written. When nothing is written the result is False, and the reason is in the last
    ''' entry or the status label.
    ''' </summary>
    Private Function ExportAsciiFile(ByVal charList As CharacteristicsList) As Boolean
        Dim halt As Boolean = False
        Dim _myFile As String = Nothing

        Try
            Dim _status_msg As String = Nothing

            _myFile = ExportResults.Last.File
            StartProgressBar(strip)

            ' A Nothing file name or a path that CanWriteFile rejects skips all the work and
            ' returns False without setting a message.
            If Not _myFile Is Nothing AndAlso CanWriteFile(_myFile) Then

                ' A file that is in use raises IOException. The matching handler below turns it
                ' into a status message that includes the file name.
                If FileInUse(_myFile, True) Then
                    Throw New IOException
                End If

                AppSettings.General.HeaderType = HeaderSelect.Classic
                Dim AscData As New List(Of String)
                Dim _setSeparator = AsciiReport.Separator
                ' In Visual Basic a Nothing string also equals String.Empty, so both an empty and
                ' a missing separator fall back to a semicolon.
                If _setSeparator = String.Empty Then _setSeparator = ";"

                'build traces
                With charList
                    ' GetAsciiTraces runs when AsciiTraces is Nothing or an empty list.
                    If .AsciiTraces Is Nothing OrElse .AsciiTraces.Count = 0 Then
                        GetAsciiTraces()
                    End If
                End With

                If charList.AsciiTraces?.Count > 0 Then

                    For Each t As ClsTrace In charList.AsciiTraces
                        ' Each trace becomes "label;value", using the description as the label, or
                        ' the name when the description is blank.
                        If Not String.IsNullOrWhiteSpace(t.Descr) Then
                            AscData.Add(String.Format("{0}{1}{2}",
                                            t.Descr,
                                            _setSeparator,
                                            t.Value))
                        Else
                            AscData.Add(String.Format("{0}{1}{2}",
                                                t.Name,
                                                _setSeparator,
                                                t.Value))
                        End If
                    Next
                End If

                Dim OutputListData As New List(Of String)

                'GETTING DATA TO BUILD OUTPUT LIST
                If AsciiReport?.OutputValues?.AscValue IsNot Nothing Then
                    For Each Itm In AsciiReport.OutputValues.AscValue
                        OutputListData.Add(Itm.ID)
                    Next
                End If

                If OutputListData.Count > 0 Then
                    'Joining the output list records in a single row, divided by the separator
                    AscData.Add(String.Join(_setSeparator, OutputListData))
                End If

                ' Records each output ID under its position j among the report design values, and
                ' that position picks the column in the Select Case below. An ID that matches no
                ' design value gets no column. An ID listed twice makes Add throw on the repeated
                ' key, which the general handler reports.
                Dim AscOutLst As New Dictionary(Of Integer, String)
                Dim tranlate = DescriptAscReportDesign()

                For Each _event As String In OutputListData
                    For j As Integer = 0 To tranlate.Count - 1
                        Dim kk = tranlate.Values(j)
                        If _event = kk Then
                            AscOutLst.Add(j, _event)
                        End If
                    Next
                Next

                ' The rows come from OutputList(UsedCharList). charList supplies only the traces.
                Dim outChars = OutputList(UsedCharList)

                ' With no characteristic to output, the method returns before writing anything.
                ' Finally still stops the progress bar.
                If outChars.Count <= 0 Then
                    _status_msg = LangString("Status_NotSelected", False)
                    ExportResults.Last.Message = _status_msg
                    Return False
                Else

                    With AppSettings.Advanced
                        Dim decimalRounding As Integer = .DecimalPlaces

                        If AscOutLst.Count > 0 Then

                            For Each c As Characteristic In outChars

                                Dim OutListData = New List(Of String)

                                For Each _event As KeyValuePair(Of Integer, String) In AscOutLst
                                    ' Keys without a Case, including 0 and anything above 23, add
                                    ' no cell. Such a row can therefore hold fewer cells than the
                                    ' header row.
                                    Select Case _event.Key
                                        Case 1 : OutListData.Add(c.DisplayID) 'Id
                                        Case 2 'Ax letter
                                            ' AxLetterEx is written only when axis letters and the
                                            ' extended form are both on and AxLetterEx is not
                                            ' Nothing. Every other case writes AxLetter.
                                            If .UseAxisLetter Then
                                                If .AxLetterExtended AndAlso Not c.AxLetterEx Is Nothing Then
                                                    OutListData.Add(c.AxLetterEx)
                                                Else
                                                    OutListData.Add(c.AxLetter)
                                                End If
                                            Else
                                                OutListData.Add(c.AxLetter)
                                            End If
                                        ' Nominal and tolerance values are formatted even for
                                        ' skipped characteristics. Measured values go through
                                        ' AscOutputValue, which substitutes the skipped marker.
                                        ' With DecimalPlaces 3, 10.12345 becomes "10.123".
                                        Case 3 : OutListData.Add(FormatNumber(c.NOM, decimalRounding).ToString)  'Not rounded value
                                        Case 4 : OutListData.Add(FormatNumber(c.UTOL, decimalRounding).ToString) 'Not rounded value
                                        Case 5 : OutListData.Add(FormatNumber(c.LTOL, decimalRounding).ToString) 'Not rounded value
                                        Case 6 : OutListData.Add(AscOutputValue(c, c.MEAS).ToString)
                                        Case 7 : OutListData.Add(AscOutputValue(c, c.DEV).ToString)
                                        Case 8 : OutListData.Add(AscOutputValue(c, c.OOT).ToString)
                                        Case 9 : OutListData.Add(AscOutputValue(c, c.MIN).ToString)
                                        Case 10 : OutListData.Add(AscOutputValue(c, c.MAX).ToString)
                                        Case 11 : OutListData.Add(AscOutputValue(c, c.BONUS).ToString)
                                        Case 12 : OutListData.Add(c.MMC)
                                        Case 13 : OutListData.Add(c.Feat1)
                                        Case 14 : OutListData.Add(c.Feat2)
                                        Case 15 : OutListData.Add(c.Feat3)
                                        Case 16 : OutListData.Add(c.Datum1)
                                        Case 17 : OutListData.Add(c.Datum2)
                                        Case 18 : OutListData.Add(c.Datum3)
                                        Case 19 : OutListData.Add(c.DimType)
                                        Case 20 : OutListData.Add(c.Marked.ToString)
                                        Case 21 : OutListData.Add(c.Unit)
                                        Case 22 : OutListData.Add(c.OutType)
                                        Case 23 : OutListData.Add(c.Comm)
                                    End Select
                                Next

                                If OutListData.Count > 0 Then
                                    AscData.Add(String.Join(_setSeparator, OutListData))
                                End If
                            Next
                        End If
                    End With
                End If

                If AscData.Count > 0 Then
                    ' The file is written as ISO-8859-1, and the encoding's default fallback
                    ' replaces characters outside that set with "?".
                    File.WriteAllLines(_myFile, AscData, System.Text.Encoding.GetEncoding("iso-8859-1"))

                    If File.Exists(_myFile) Then
                        _status_msg = LangString("Status_AsciiFileExported", False)
                        ExportResults.Last.Success = True
                        ' The success text gets the path in place of its {0} placeholder.
                        ExportResults.Last.Message = _status_msg.Replace("{0}", _myFile)
                    End If

                    ' halt carries success to the caller. It stays False on every early exit and
                    ' on every exception.
                    halt = True
                Else
                    halt = False
                    _status_msg = LangString("Msg_CantExportAscii", False)
                    ExportResults.Last.Message = _status_msg
                End If
            End If
        Catch ex As FileNotFoundException
            ' FileNotFoundException derives from IOException, so it must be caught first to get
            ' its own handling. Line breaks in the message become "; " so it fits the one-line
            ' status label.
            Dim reason As String = String.Concat(ex.Message, "").Replace(vbCrLf, "; ")
            UpdateStatusLabel(reason, tssl, True)
            ex.ShowErrorMessage(reason, False)
        Catch ex As IOException
            ExportResults.Last.Message = String.Concat(ex.Message, "").Replace(vbCrLf, "; ")
            UpdateStatusLabel(String.Concat(ex.Message, " <", _myFile, ">").Replace(vbCrLf, "; "), tssl, True)
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ExportAsciiFile", MessageBoxIcon.Hand)
        Finally
            ' Runs on every path, including the early Return False, so the progress bar is always
            ' stopped.
            StopProgressBar(strip)
        End Try

        Return halt
    End Function

    ''' <summary>
    ''' Returns the report's skipped marker for skipped characteristics, and otherwise p rounded to
    ''' DecimalPlaces. On an exception it logs the error and returns Nothing.
    ''' </summary>
    Private Function AscOutputValue(ByVal myChar As Characteristic, ByVal p As Double) As String
        Try
            Dim _decimals As Integer = AppSettings.Advanced.DecimalPlaces

            Select Case myChar.Skipped
                Case True : Return AsciiReport.SkippedChar
                Case Else : Return FormatNumber(p, _decimals).ToString
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, "AscOutputValue", MessageBoxIcon.Hand)
        End Try

        Return Nothing
    End Function
End Class
