' Imports a text file of K-keyed lines into myDimensions. A .dfq file holds descriptions and
' values together, while a .dfd description file is read first and its companion .dfx values file
' second, with module state carried between the two passes. ReadQdasFile filters and normalizes
' the lines, reserves DimCount characteristics from K0100, finds where each measurement series
' starts and then walks every line. It fills characteristic fields from K-key lines or, in row
' format, from Chr(15)-separated value lines through ReadMeasSerie. Several series each get their
' own Characteristics entry and file name through CreateFileName and NewMeasSerie, and every K
' line is also kept as a trace that is finally handed to FileTraces.
Imports System.IO
Imports System.Text.RegularExpressions

Module Mdl_Qdas
    ''' <summary>
    ''' Input lines after empty and K5 lines are dropped and commas turned into dots; every later
    ''' index i refers to this list.
    ''' </summary>
    Private SLines As List(Of String)
    ''' <summary>
    ''' Number of characteristics from the K0100 line; reset only in ImportQdasFile, so the .dfx
    ''' pass reuses the count found by the .dfd pass.
    ''' </summary>
    Private DimCount As Integer
    ''' <summary>
    ''' Current characteristic: 1-based from the key suffix on K lines, 0-based and advanced per
    ''' field in ReadMeasSerie.
    ''' </summary>
    Private DimIndex As Integer
    ''' <summary>
    ''' 1-based numbers of the series to import; when empty, every series is imported.
    ''' </summary>
    Private MeasList As New List(Of Integer)
    Private IsRowing As Boolean
    ''' <summary>
    ''' True only during the second, values pass of a .dfd/.dfx pair; it skips the header parse
    ''' there.
    ''' </summary>
    Private IsDfx As Boolean

    ''' <summary>
    ''' Traces of one series being assembled: description traces followed by that series' value
    ''' traces.
    ''' </summary>
    Private qdasTrace As List(Of ClsTrace)
    ''' <summary>
    ''' Traces for keys numbered 100 and above (descriptions), shared by every series.
    ''' </summary>
    Private dfdTrace As List(Of ClsTrace)
    ''' <summary>
    ''' Traces for keys below 100 (values) of the series currently being read.
    ''' </summary>
    Private dfxTrace As List(Of ClsTrace)
    ''' <summary>
    ''' Value traces of series already closed by NewMeasSerie; the open dfxTrace is appended at the
    ''' end of ReadQdasFile.
    ''' </summary>
    Private dfxList As List(Of List(Of ClsTrace))

    '''<summary>
    ''' Import QDAS factory data file from Zeiss or Mitutoyo CMMs.
    ''' </summary>
    Public Function ImportQdasFile(ByVal QFile As String, ByVal s_St As StatusStrip) As Boolean
        Dim fileExten As String
        Try
            ' All per-import state is reset here because ReadQdasFile may run twice for one import
            ' and relies on it surviving between those runs.
            DimCount = 0 'Count of dimensions
            IsDfx = False
            qdasTrace = New List(Of ClsTrace)
            dfdTrace = New List(Of ClsTrace)
            dfxTrace = New List(Of ClsTrace)
            dfxList = New List(Of List(Of ClsTrace))
            ' Upper-casing makes the extension match case-insensitive.
            fileExten = IO.Path.GetExtension(QFile).ToUpper
            Select Case fileExten
                Case ".DFQ"
                    Return ReadQdasFile(QFile, s_St)
                Case ".DFD" 'Mitutoyo
                    ' A .dfd file is imported only with a .dfx file of the same name beside it;
                    ' otherwise the function falls through and returns False, as it does for any
                    ' other extension.
                    If File.Exists(Path.ChangeExtension(QFile, ".dfx")) Then
                        ' The description pass runs with IsDfx False so it parses the header and
                        ' reserves characteristics. Both passes pass ".dfd" so derived series file
                        ' names keep that extension.
                        If ReadQdasFile(QFile, s_St, ".dfd") Then
                            IsDfx = True
                            Return ReadQdasFile(Path.ChangeExtension(QFile, ".dfx"), s_St, ".dfd")
                        End If
                    End If
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
    End Function

    Private Function ReadQdasFile(ByVal QdasFile As String, ByVal s_St As StatusStrip, Optional oriExten As String = ".dfq") As Boolean
        Try
            If String.IsNullOrEmpty(QdasFile) Then Return False
            Dim sID As String = "" 'ID part number in text file
            Dim sCount As Integer = 0
            Dim skipSerie As Boolean = False
            ' Template for series file names; its "0" is later replaced by a three-digit series
            ' number, giving e.g. "_(002)".
            Dim str As String = "_(0)" 'File name extension in case of multi-measurement file
            ' Full path without extension, the base for derived series file names.
            Dim fileName As String = Path.Combine(Path.GetDirectoryName(QdasFile), Path.GetFileNameWithoutExtension(QdasFile))
            DimIndex = 0 'Dimension count in a measurement serie
            ResultColorIndex = 1

            Dim lines As String() = File.ReadAllLines(QdasFile, System.Text.Encoding.Default)
            ' K5 lines and blank lines never reach the parser, in either pass.
            SLines = lines.Where(Function(t) Not String.IsNullOrEmpty(t) AndAlso Not t.ToUpper.StartsWith("K5")).ToList
            ' Decimal commas become dots so the InvariantCulture parses below work; text fields
            ' such as comments are changed the same way.
            SLines = SLines.Select(Function(s) s.Replace(",", ".")).ToList

            ' In the .dfx pass the characteristics already exist from the .dfd pass, so the header
            ' is not parsed again.
            If Not IsDfx Then
                'Count the number of dimensions
                Dim sMax As String = SLines.First(Function(x) x.StartsWith("K0100"))
                ' Text after the first space is the characteristic count; a non-numeric value
                ' makes the whole read return False.
                Dim sItem As String = sMax.Substring(sMax.IndexOf(" "c) + 1)
                Dim mk As Integer = 0
                If Integer.TryParse(sItem, mk) Then

                    'Count dimensions from K0100 index
                    DimCount = Convert.ToInt32(sMax.Substring(sMax.IndexOf(" "c) + 1))

                    'Create new characteristic
                    ListIndex += 1
                    ' The Add grows the list and the assignment then replaces that element, so
                    ' this relies on ListIndex pointing at the last element.
                    myDimensions.Add(New Characteristics)
                    myDimensions(ListIndex) = New Characteristics With {
                        .DFileName = QdasFile
                    }

                    'Reserve characteristic dimensions
                    For i = 0 To DimCount - 1
                        myDimensions(ListIndex).ca.Add(New ClsCharacteristics)
                    Next

                    'Part general info
                    With myDimensions(ListIndex)
                        Dim strDescript As String = SLines.FirstOrDefault(Function(s) s.StartsWith("K1001"))
                        Dim strAmend As String = SLines.FirstOrDefault(Function(s) s.StartsWith("K1002"))
                        Dim strPartN As String = SLines.FirstOrDefault(Function(s) s.StartsWith("K1004"))
                        ' A missing key leaves the property Nothing through the null-conditional;
                        ' a line without a space gives IndexOf -1 + 1 = 0, so the whole line is
                        ' used.
                        .DPartDescript = strDescript?.Substring(strDescript.IndexOf(" "c) + 1)
                        .DPartAmendment = strAmend?.Substring(strAmend.IndexOf(" "c) + 1)
                        .DPartNumber = strPartN?.Substring(strPartN.IndexOf(" "c) + 1)
                    End With

                Else
                    Return False
                End If
            End If

            'Check if Measurement are in row
            If FileTraces Is Nothing Then FileTraces = New List(Of List(Of ClsTrace))
            ' Each line whose key is exactly K0001/1, the value of the first characteristic, marks
            ' the start of one series; row holds its index in SLines.
            Dim FileDeterms = SLines.Select(Function(x, i) New With {.content = x.Split(" "c)(0), .row = i}).
                                        Where(Function(y) y.content.ToUpper = "K0001/1").ToList

            ' Without K0001/1 lines the file is taken as row format: every line ending in Chr(15)
            ' is one series of values.
            If Not FileDeterms.Count > 0 Then
                FileDeterms = SLines.Select(Function(x, i) New With {.content = x, .row = i}).
                                        Where(Function(y) y.content.EndsWith(Chr(15))).ToList
                IsRowing = True
            End If

            If FileDeterms.Count > 0 Then
                ' The QdasMeasNum start parameter selects series; the first letter in it stands
                ' for the last series. With 4 series, "2-n" becomes "2-4" and then 2, 3, 4.
                If Not String.IsNullOrEmpty(StartArgs.StartParameter("QdasMeasNum")) Then
                    Dim sMeas As String = StartArgs.StartParameter("QdasMeasNum")
                    Dim alpha As Char
                    If sMeas.Any(Function(x) Char.IsLetter(x)) Then
                        alpha = sMeas.Where(Function(x) Char.IsLetter(x)).First
                        sMeas = sMeas.Replace(alpha.ToString, FileDeterms.Count.ToString)
                        ' After the substitution all remaining letters and spaces are stripped
                        ' before parsing.
                        sMeas = Regex.Replace(sMeas, "[A-Za-z ]", "")
                    End If

                    MeasList = GetMeasurementList(sMeas)
                    ' Numbers beyond the series count are dropped; if none remain, the list is
                    ' empty and every series is imported.
                    MeasList = MeasList.Where(Function(x) x <= FileDeterms.Count).ToList
                End If
            End If

            'Read trace in text file
            For i = 0 To SLines.Count - 1
                If Not String.IsNullOrEmpty(SLines(i)) Then
                    ' Lines of five characters or fewer keep the previous sID.
                    If SLines(i).Length > 5 Then
                        sID = SLines(i).Substring(0, 5).ToUpper
                    End If

                    'Only when dimensions are reserved
                    If DimCount > 0 Then

                        ' Lines starting with K are key/value lines; any other line is treated as
                        ' a row of values.
                        If SLines(i).StartsWith("K") = True Then

                            'add the measurement place
                            Dim sMPLCount As String = SLines(i).Substring(0, SLines(i).IndexOf(" "))
                            Dim sReplace As String = SLines(i).Substring(SLines(i).IndexOf(" ") + 1)

                            ' Numeric part of the key, e.g. "K2101/3" gives 2101 and "K0001/1"
                            ' gives 1; it decides below whether the line is a value or a
                            ' description.
                            Dim New_ As Integer = CInt(sMPLCount.Substring(1, 4))

                            'Skip every line of an unselected measurement serie
                            If FileDeterms.Count > 1 AndAlso MeasList.Count > 0 Then
                                Dim iSerie As Integer = FileDeterms.FindIndex(Function(c) c.row = i)
                                If iSerie > -1 Then skipSerie = Not MeasList.Contains(iSerie + 1)
                            End If
                            If skipSerie Then Continue For

                            'Read measurement series
                            If SLines(i).Substring(5, 1) = "/" Then
                                'Start measurement serie at first index
                                If Not SLines(i).StartsWith("K5") Then
                                    DimIndex = CInt(SLines(i).Split(" "c)(0).Split("/"c)(1))

                                    'Create a file for each measurement serie
                                    If FileDeterms.Count > 1 Then
                                        Dim iRow As Integer = FileDeterms.FindIndex(Function(c) c.row = i)
                                        If iRow > -1 Then
                                            If MeasList.Count > 0 Then
                                                If Not MeasList.Contains(iRow + 1) Then
                                                    Continue For
                                                End If
                                            End If
                                            CreateFileName(fileName, str, oriExten, iRow)
                                        End If
                                    End If
                                End If
                            End If

                            'Verify the Qdas files, after a new serie has taken over the values trace
                            If New_ < 100 Then
                                AddDfxTrace(sMPLCount, sReplace)
                            Else
                                AddDfdTrace(sMPLCount, sReplace)
                            End If

                            ' Only indices 1 to DimCount are stored; ca is 0-based, so DimIndex 3
                            ' writes ca(2).
                            If DimIndex > 0 Then
                                If Not DimIndex > DimCount Then

                                    With myDimensions(ListIndex).ca(DimIndex - 1)
                                        Select Case sID
                                            Case "K0001"
                                                .MEAS = Double.Parse(sReplace, System.Globalization.CultureInfo.InvariantCulture)
                                            Case "K0002"
                                                ' A K0002 attribute of 0 or less marks the value and
                                                ' a positive one flags it as skipped.
                                                .KField.K0002 = CInt(sReplace)
                                                .Marked = .KField.K0002 <= 0
                                                .Skipped = .KField.K0002 > 0
                                            Case "K0004"
                                                Dim sFormat As String = sReplace
                                                ' K0004 holds date and time separated by the last
                                                ' "/". Without a "/", LastIndexOf gives -1,
                                                ' Substring throws and the read stops in the outer
                                                ' handler.
                                                .StrDate = sFormat.Substring(0,
                                                sFormat.LastIndexOf("/"))
                                                .StrTime = sFormat.Substring(sFormat.LastIndexOf("/") + 1)
                                            Case "K2001"
                                                .ID = sReplace
                                                .UniqueID = sReplace
                                                .KField.K2001 = sReplace
                                            Case "K2002"
                                                .KField.K2002 = sReplace

                                                'The Axis letter
                                                Dim listFeat As New List(Of String)
                                                ' Features depends on .ID, so K2001 must precede
                                                ' K2002 for the same characteristic.
                                                listFeat = Features(SLines(i), .ID)

                                                ' Entry 0 is ignored; counts outside 2 to 4 leave
                                                ' the features unchanged.
                                                Select Case listFeat.Count
                                                    Case 2 'Ideal point don't need X axis
                                                        .Feat1 = listFeat(1).Trim
                                                    Case 3
                                                        .Feat1 = listFeat(1).Trim
                                                        .Feat2 = listFeat(2).Trim
                                                    Case 4
                                                        .Feat1 = listFeat(1).Trim
                                                        .Feat2 = listFeat(2).Trim
                                                        .Feat3 = listFeat(3).Trim
                                                End Select

                                            Case "K2003"
                                                .KField.K2003 = sReplace
                                            Case "K2009"
                                                .DimType = QdasK2009(SLines(i))
                                            Case "K2101"
                                                .NOM = Double.Parse(sReplace, System.Globalization.CultureInfo.InvariantCulture)
                                            Case "K2112"
                                                .LTOL = Double.Parse(sReplace, System.Globalization.CultureInfo.InvariantCulture)
                                            Case "K2113"
                                                .UTOL = Double.Parse(sReplace, System.Globalization.CultureInfo.InvariantCulture)
                                            Case "K2142"
                                                .Unit = sReplace
                                            Case "K2900"
                                                .Comm = sReplace
                                        End Select
                                        ' Every processed K line of a characteristic sets its
                                        ' output type to ALL.
                                        .OutType = "ALL"
                                    End With
                                End If
                            End If

                        Else

                            ' Row-format values always fill characteristics from the first one,
                            ' because ReadMeasSerie advances DimIndex from 0.
                            DimIndex = 0

                            'Create a file for each measurement serie
                            If FileDeterms.Count > 1 Then
                                Dim iRow As Integer = FileDeterms.FindIndex(Function(c) c.row = i)
                                If iRow > -1 Then
                                    If MeasList.Count > 0 Then
                                        If Not MeasList.Contains(iRow + 1) Then
                                            Continue For
                                        End If
                                    End If
                                    CreateFileName(fileName, str, oriExten, iRow)
                                End If
                            End If

                            ' Each Chr(15)-separated field is one characteristic; ReadMeasSerie
                            ' splits it further on Chr(20).
                            Dim dfqArr As List(Of String) = SLines(i).Split(Chr(15)).ToList
                            ReadMeasSerie(dfqArr)

                        End If

                    End If

                End If

                If AppSettings.General.ShowProgress Then
                    UpdateProgressBar(s_St, SLines.Count - 1)
                End If
            Next

            ' The last series is closed here. Each series is stored in FileTraces with the shared
            ' description traces in front of its own value traces.
            ' The description pass leaves the series to the values pass that follows it.
            If oriExten = ".dfd" AndAlso Not IsDfx Then Return myDimensions IsNot Nothing
            ' The open series is closed here, since NewMeasSerie closes only the earlier ones.
            dfxList.Add(dfxTrace)
            For i = 0 To dfxList.Count - 1
                ' Each series gets its own list holding the shared description traces followed by
                ' its own values; the fresh list below keeps FileTraces entries separate.
                qdasTrace.AddRange(dfdTrace)
                qdasTrace.AddRange(dfxList(i))
                CollectQdasTraces(qdasTrace)
                qdasTrace = New List(Of ClsTrace)
            Next

            ' True whenever the dimensions list exists, even if no series was added.
            Return myDimensions IsNot Nothing
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
    End Function

    '''<summary>
    ''' Read Qdas text file in multi-measurement serie
    ''' </summary>
    Private Function MoreMeasurements(ByVal searchList As List(Of String)) As Boolean
        ' Counts rows whose non-empty Chr(15) fields number exactly DimCount, keeping the first
        ' field of each. It returns True when there are at least two; a row that throws is
        ' silently passed over.
        Dim listIDs As New List(Of String)
        For Each str As String In searchList
            Try
                Dim listLines As List(Of String) = str.Split(Chr(15)).ToList
                listLines.RemoveAll(Function(s) String.IsNullOrEmpty(s))
                If listLines.Count = DimCount Then listIDs.Add(listLines(0))
            Catch ex As Exception
            End Try
        Next
        Return listIDs.Count > 1
    End Function

    '''<summary>
    ''' Create new file name for multi-measurement serie
    ''' </summary>
    Private Function NewFileName(ByVal f_Name As String, ByVal f_Ext As String, ByVal oriExt As String, ByVal f_Index As Integer) As String
        ' f_Index is used as given, e.g. 4 gives "004" and "name_(004)" + oriExt.
        Dim s_Ext As String = String.Format("{0:000}", f_Index)
        Return f_Name & f_Ext.Replace("0", s_Ext) & oriExt
    End Function

    Private Sub CreateFileName(ByVal f_Name As String, ByVal f_Ext As String, ByVal oriExt As String, ByVal index As Integer)
        Try
            ' The 0-based series index becomes 1-based, e.g. index 1 with "_(0)" and ".dfq" gives
            ' "base_(002).dfq". Every "0" in f_Ext is replaced.
            Dim s_Ext As String = String.Format("{0:000}", index + 1)
            Dim newFileN As String = f_Name & f_Ext.Replace("0", s_Ext) & oriExt

            ' The first selected series reuses the entry made by the header parse and only renames
            ' it. With series 2 and 3 selected, series 2 renames the entry to _(002) and series 3
            ' gets a new one with _(003).
            If MeasList.Count > 0 Then
                Select Case index + 1
                    Case MeasList.First
                        myDimensions(ListIndex).DFileName = newFileN
                    Case Else
                        NewMeasSerie(newFileN)
                End Select
            Else
                ' Without a selection, series 0 renames the header entry and each later series
                ' creates a new one.
                Select Case index
                    Case 0
                        myDimensions(ListIndex).DFileName = newFileN
                    Case Else
                        NewMeasSerie(newFileN)
                End Select
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

    End Sub

    '''<summary>
    ''' Create new measurement serie
    ''' </summary>
    Private Sub NewMeasSerie(sFileName As String)
        Try
            ' The previous series' value traces are closed into dfxList only when there are any,
            ' so an empty series adds no entry.
            If dfxTrace?.Count > 0 Then
                dfxList.Add(dfxTrace)
                dfxTrace = New List(Of ClsTrace)
            End If

            'Create new characteristic in multi-measurement
            ListIndex += 1
            myDimensions.Add(New Characteristics)
            ' The new entry copies the part header and trace collections from the previous series;
            ' measured values are filled by the lines that follow.
            myDimensions(ListIndex) = New Characteristics With {
                .DFileName = sFileName,
                .DPartAmendment = myDimensions(ListIndex - 1).DPartAmendment,
                .DPartDescript = myDimensions(ListIndex - 1).DPartDescript,
                .DPartNumber = myDimensions(ListIndex - 1).DPartNumber,
                .AsciiTraces = myDimensions(ListIndex - 1).AsciiTraces,
                .ExcelTraces = myDimensions(ListIndex - 1).ExcelTraces
            }

            'Reserve characteristic dimensions
            For i = 0 To DimCount - 1
                Dim newDimension As New ClsCharacteristics
                myDimensions(ListIndex).ca.Add(newDimension)

                Dim curDim As ClsCharacteristics = myDimensions(ListIndex).ca(i)
                Dim prevDim As ClsCharacteristics = myDimensions(ListIndex - 1).ca(i)
                With curDim
                    .AxLetter = prevDim.AxLetter
                    .AxLetterEx = prevDim.AxLetterEx
                    .ID = prevDim.ID
                    .KField.K2001 = prevDim.KField.K2001
                    .KField.K2002 = prevDim.KField.K2002
                    .KField.K2003 = prevDim.KField.K2003
                    .UniqueID = prevDim.UniqueID
                    .Comments = prevDim.Comments
                    .Comm = prevDim.Comm
                    .Feat1 = prevDim.Feat1
                    .Feat2 = prevDim.Feat2
                    .Feat3 = prevDim.Feat3
                    .DimType = prevDim.DimType
                    .NOM = prevDim.NOM
                    .LTOL = prevDim.LTOL
                    .UTOL = prevDim.UTOL
                    .Unit = prevDim.Unit
                    .OutType = "ALL"
                End With
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

    End Sub

    '''<summary>
    ''' Read measurement serie 
    ''' </summary>
    Private Sub ReadMeasSerie(sArr As List(Of String))
        Try
            'Get the A1 fields position
            For j = 0 To sArr.Count - 1
                If sArr(j) <> String.Empty Then

                    Dim offSet As Integer = 0
                    ' Sub-values of one characteristic are separated by Chr(20); position 0 is the
                    ' measured value.
                    Dim sValues As String() = sArr(j).Split(Chr(20))
                    Dim Nbr As Integer = sValues.Count

                    'add the values to list
                    Dim listVal As New List(Of String)
                    listVal.AddRange(sValues)

                    ' Each non-empty field is the characteristic at DimIndex; an index past the
                    ' reserved count throws, and the handler abandons the rest of the row.
                    With myDimensions(ListIndex).ca(DimIndex)

                        'check the K2004 field of the description file
                        Dim ncj As IEnumerable(Of ClsTrace) = dfdTrace.Where(Function(x) x.Name_ = "K2004/" & (DimIndex + 1))
                        Dim listMT As List(Of String) = ncj.Select(Function(x) x.Value_).ToList
                        If listMT.Count > 0 Then
                            ' With offSet 2, the K0002 attribute is read from position 3 instead
                            ' of 1, the date/time from 4 instead of 2, and so on.
                            If CInt(listMT(0)) = 1 Then offSet = 2
                        End If

                        'Read trace fields
                        If Nbr > 0 Then
                            If listVal(0) <> "" Then
                                ' Val reads the leading number with "." as the decimal sign, which
                                ' matches the comma replacement done on the lines.
                                .MEAS = Val(sValues(0))
                                ' Every sub-value kept is also recorded as a value trace keyed by
                                ' K field and field position j + 1, the same shape as in the
                                ' K-line format.
                                AddDfxTrace("K0001/" & j + 1, sValues(0))
                            End If
                        End If
                        If Nbr > 1 + offSet Then
                            If listVal(1 + offSet) <> "" Then
                                .KField.K0002 = CInt(sValues(1 + offSet))
                                .Marked = .KField.K0002 <= 0
                                .Skipped = .KField.K0002 > 0
                                AddDfxTrace("K0002/" & j + 1, sValues(1 + offSet))
                            End If
                        End If
                        If Nbr > 2 + offSet Then
                            If listVal(2 + offSet) <> "" Then
                                Dim sFormat As String = sValues(2 + offSet)
                                ' The date/time split is the same as for K0004 lines: date before
                                ' the last "/", time after it.
                                .StrDate = sFormat.Substring(0, sFormat.LastIndexOf("/"))
                                .StrTime = sFormat.Substring(sFormat.LastIndexOf("/") + 1)
                                AddDfxTrace("K0004/" & j + 1, sValues(2 + offSet))
                            End If
                        End If
                        If Nbr > 3 + offSet Then
                            If listVal(3 + offSet) <> "" Then
                                AddDfxTrace("K0005/" & j + 1, sValues(3 + offSet))
                            End If
                        End If
                        If Nbr > 4 + offSet Then
                            If listVal(4 + offSet) <> "" Then
                                AddDfxTrace("K0006/" & j + 1, sValues(4 + offSet))
                            End If
                        End If
                        If Nbr > 5 + offSet Then
                            If listVal(5 + offSet) <> "" Then
                                AddDfxTrace("K0007/" & j + 1, sValues(5 + offSet))
                            End If
                        End If
                        If Nbr > 6 + offSet Then
                            If listVal(6 + offSet) <> "" Then
                                AddDfxTrace("K0008/" & j + 1, sValues(6 + offSet))
                            End If
                        End If
                        If Nbr > 7 + offSet Then
                            If listVal(7 + offSet) <> "" Then
                                AddDfxTrace("K0010/" & j + 1, sValues(7 + offSet))
                            End If
                        End If
                        If Nbr > 8 + offSet Then
                            If listVal(8 + offSet) <> "" Then
                                AddDfxTrace("K0011/" & j + 1, sValues(8 + offSet))
                            End If
                        End If
                        If Nbr > 9 + offSet Then
                            If listVal(9 + offSet) <> "" Then
                                AddDfxTrace("K0012/" & j + 1, sValues(9 + offSet))
                            End If
                        End If

                        ' Advances to the next characteristic only after a non-empty field; empty
                        ' fields do not consume a characteristic.
                        DimIndex += 1
                    End With

                End If
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    '''<summary>
    ''' Get measurement list to be imported
    ''' </summary>
    Private Function GetMeasurementList(ByVal searchStr As String) As List(Of Integer)
        Try
            Dim listStr As List(Of String) = New List(Of String)
            Dim measureNum As New List(Of Integer)
            Dim strMin As String
            Dim strMax As String
            Dim firstN As Integer
            Dim lastN As Integer

            'Sort the Trace only the wanted one
            listStr = searchStr.Split({","c, "."c, ";"c}).ToList

            For Each [each] In listStr
                'To detect trace whithin a range
                If [each].Contains("-"c) = True Then
                    ' A range "a-b" is split at its first dash.
                    strMin = [each].Substring(0, [each].IndexOf("-"c))
                    strMax = [each].Substring([each].IndexOf("-"c) + 1)

                    Dim recMin As Integer = 0
                    If Integer.TryParse(strMin, recMin) Then
                        firstN = Convert.ToInt32(strMin)
                    End If
                    Dim recMax As Integer = 0
                    If Integer.TryParse(strMax, recMax) Then
                        lastN = Convert.ToInt32(strMax)
                    End If

                    ' Only ranges with both bounds positive are expanded; a reversed range such as
                    ' "5-3" adds nothing because the loop does not run.
                    If firstN > 0 AndAlso lastN > 0 Then
                        For k = firstN To lastN
                            measureNum.Add(Convert.ToInt32(k))
                        Next
                    End If
                Else
                    Dim rec As Integer = 0
                    ' Entries that are not whole numbers are ignored.
                    If Integer.TryParse([each], rec) Then
                        measureNum.Add(Convert.ToInt32([each]))
                    End If
                End If
            Next
            Return measureNum

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return New List(Of Integer)
    End Function

    ' Detect if the ID rule is compli, ex: 1.02.10.50/900.10.30
    Private Function FordRule(ByVal StrLine As String) As Boolean
        Try
            ' Text after the first space; a line without a space makes Substring(-1) throw, which
            ' yields False.
            Dim str As String = StrLine.Substring(StrLine.IndexOf(" "c)).Trim
            If str.Contains("/"c) Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Private Function Features(ByVal StrLine As String, ByVal sID As String) As List(Of String)
        Try
            Dim listStr As New List(Of String)
            ' str is the value part of the K2002 line, after the key.
            Dim str As String = StrLine.Substring(StrLine.IndexOf(" "c)).Trim

            Select Case True
                ' With a colon the ID, not the line, is split, e.g. ID "A:X:Y" gives A, X, Y and
                ' the caller sets Feat1 X and Feat2 Y.
                Case str.Contains(":")
                    listStr = sID.Split(":"c).ToList
                    Exit Select

                Case str.Contains("."c)
                    'Check if "ptr" write for point on vector is after the ID ex: 50/3718.277ptr
                    'sID= 50/3718.
                    'Feature = 277ptr
                    Try
                        ' The expression reduces to sID.Length, so the text after the ID is split
                        ' on dots. For ID "50/3718" and value "50/3718.277.X", ".277.X" gives "",
                        ' "277", "X".
                        Dim positFeat As Integer = str.Length - (str.Length - sID.Length)
                        listStr = str.Substring(positFeat).Split("."c).ToList
                    Catch ex As Exception
                        ' When the ID is longer than the value, Substring throws and the whole
                        ' value becomes the only feature.
                        listStr.AddRange({"", str})
                    End Try
                    Exit Select

                Case Else
                    ' A value with neither colon nor dot gives two entries, so the caller sets
                    ' Feat1 to the whole value.
                    listStr.AddRange({"", str})
                    Exit Select
            End Select

            Return listStr
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        ' Nothing is returned only after an error; the caller's Count on it then throws.
        Return Nothing
    End Function

    '''<summary>
    ''' Check if number is between range value
    ''' </summary>
    Private Function Between(ByVal number As Single, ByVal min As Single, ByVal max As Single) As Boolean
        ' Both bounds are inclusive.
        Return (number >= min AndAlso number <= max)
    End Function

    Private Sub AddDfdTrace(ByVal key As String, ByVal value As String)
        Try
            dfdTrace.Add(New ClsTrace With {
                .Name_ = key,
                .Value_ = value})
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub AddDfxTrace(ByVal key As String, ByVal value As String)
        Try
            dfxTrace.Add(New ClsTrace With {
                .Name_ = key,
                .Value_ = value})

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub CollectQdasTraces(ByVal listTraces As List(Of ClsTrace))
        Try
            ' Empty or Nothing lists are not added, so FileTraces gets one entry per series that
            ' has traces.
            If listTraces?.Count > 0 Then
                FileTraces.Add(listTraces)
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub AddInvalidFeatQdas(refID As List(Of String))
        Dim emSerie As String

        Try
            ' Every item added in one call uses the same key: the number of entries before the
            ' call, as text.
            emSerie = myDimensions(ListIndex).InvalidFeat.Count.ToString
            For Each item In refID
                ' An item already present as a value is not added again.
                If Not myDimensions(ListIndex).InvalidFeat.Values?.Contains(item) = True Then
                    myDimensions(ListIndex).InvalidFeat.Add(emSerie, item)
                End If
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

End Module
