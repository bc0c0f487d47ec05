Imports System.Text
''' <summary>
''' Reads measurement data files made of key lines ("K" plus a number, a space, then a value) and
''' delimited value rows, and appends the result to AllDimensions as CharacteristicsList entries.
''' ImportQdasFile resets the shared module state and chooses a route by extension. A .dfq file is
''' read once. A .dfd file is read first, and its sibling .dfx file is then read with IsDfx set, so
''' the second pass fills the list the first pass created. ReadQdasFile walks every line and, where
''' rowSep shows several series, calls CreateFileName and NewMeasSerie to give each series its own
''' list, optionally limited by MeasList. Key/value records gathered in dfdTrace and dfxTrace are
''' joined per series and handed to FileTraces at the end.
''' </summary>
Module Mdl_Qdas
    ''' <summary>
    ''' Lines of the file being read, after empty lines and lines starting with "K5" are dropped and
    ''' commas are replaced by dots. The list is shared so every helper reads the same text.
    ''' </summary>
    Private SLines As List(Of String)
    ''' <summary>
    ''' Number of characteristics per series, taken from the K0100 value. It is set only when IsDfx
    ''' is False, so the .dfx pass keeps the count from the .dfd pass. While it is zero, the main
    ''' loop stores nothing.
    ''' </summary>
    Private DimCount As Integer
    ''' <summary>
    ''' On key lines this holds the one-based number from the "/n" suffix of the key. While
    ''' ReadMeasSerie walks a value row it holds the zero-based position of the characteristic. It
    ''' is reset to 0 at each value row.
    ''' </summary>
    Private DimIndex As Integer
    ''' <summary>
    ''' Set to True when no "K0001/1" key exists and series are located instead by lines ending in
    ''' Chr(15).
    ''' </summary>
    Private IsRowing As Boolean
    ''' <summary>
    ''' True only during the second pass over the .dfx file. It makes ReadQdasFile skip the K0100
    ''' header step, so records go into the list created by the .dfd pass.
    ''' </summary>
    Private IsDfx As Boolean
    ''' <summary>
    ''' Scratch list that joins dfdTrace with one series of dfxTrace before the pair goes to
    ''' CollectQdasTraces.
    ''' </summary>
    Private qdasTrace As List(Of ClsTrace)
    ''' <summary>
    ''' Records whose key number is 100 or more. They are shared by every series of the file and
    ''' placed in front of each series' own records.
    ''' </summary>
    Private dfdTrace As List(Of ClsTrace)
    ''' <summary>
    ''' Records whose key number is below 100, for the current series only. NewMeasSerie moves the
    ''' list into dfxList when a new series starts.
    ''' </summary>
    Private dfxTrace As List(Of ClsTrace)
    ''' <summary>
    ''' One finished dfxTrace per series, in the order the series appear in the file.
    ''' </summary>
    Private dfxList As List(Of List(Of ClsTrace))
    ''' <summary>
    ''' One-based series numbers picked by the user. An empty list keeps every series. It is
    ''' overwritten only when QdasMeasNum is set and series separators exist.
    ''' </summary>
    Private MeasList As New List(Of Integer)

    ''' <summary>
    ''' Returns the result of the read passes. A .dfd file is read only when its .dfx sibling
    ''' exists. Any other extension, a missing .dfx or a failed first pass returns False, and
    ''' exceptions are reported through WriteErrorMessage, also giving False.
    ''' </summary>
    Public Function ImportQdasFile(QFile As String, s_St As StatusStrip) As Boolean
        Try
            '   >>> Initialisation
            DimCount = 0
            IsDfx = False
            qdasTrace = New List(Of ClsTrace)
            dfdTrace = New List(Of ClsTrace)
            dfxTrace = New List(Of ClsTrace)
            dfxList = New List(Of List(Of ClsTrace))
            '   Check Qdas file Extension: *.dfq
            Select Case IO.Path.GetExtension(QFile).ToUpper
                Case ".DFQ"
                    ' oriExten ".dfq" becomes the extension of the generated series names, e.g.
                    ' "part_(002).dfq".
                    Return ReadQdasFile(QFile, s_St, ".dfq")
                ' A .dfd file is only imported together with a .dfx file of the same base name in
                ' the same folder, e.g. "part.dfd" with "part.dfx".
                Case ".DFD"
                    '   Check File.dfx
                    If IO.File.Exists(IO.Path.ChangeExtension(QFile, ".dfx")) Then
                        ' The first pass reads the header and characteristic keys, creates the
                        ' list and sets DimCount, which the second pass relies on.
                        If ReadQdasFile(QFile, s_St, ".dfd") Then
                            ' The flag must be set between the two reads so that the .dfx pass
                            ' skips the K0100 step and reuses the existing list.
                            IsDfx = True
                            ' Passing ".dfd" makes series names generated from the .dfx data end
                            ' in ".dfd", and the base name from the .dfx path is the same as the
                            ' .dfd one.
                            Return ReadQdasFile(IO.Path.ChangeExtension(QFile, ".dfx"), s_St, ".dfd")
                        End If
                    End If
            End Select

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(ImportQdasFile), MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads one file in a single loop. Key lines fill Characteristic fields and traces, value rows
    ''' go to ReadMeasSerie, and separator lines found in rowSep start new series. It returns False
    ''' on an empty path, a missing or non-numeric K0100 in a non-.dfx pass, or any exception.
    ''' </summary>
    Private Function ReadQdasFile(QdasFile As String, s_St As StatusStrip,
                        Optional oriExten As String = ".dfq") As Boolean
        Try
            If String.IsNullOrEmpty(QdasFile) Then Return False
            Dim sID As String = ""
            Dim skipSerie As Boolean = False
            ' Name template. CreateFileName replaces its "0" with the three-digit series number,
            ' e.g. index 2 gives "_(003)".
            Dim sExtension As String = "_(0)"
            ' Directory plus base name without extension, so generated series names stay next to
            ' the source file.
            Dim sFileName As String = IO.Path.Combine(IO.Path.GetDirectoryName(QdasFile),
                                                      IO.Path.GetFileNameWithoutExtension(QdasFile))
            '   >>> INITIALISATION
            DimIndex = 0
            '   >>> READ FILE STREAM LINES
            SLines = (From st As String In IO.File.ReadAllLines(QdasFile, Encoding.Default)
                      Where Not String.IsNullOrEmpty(st) AndAlso Not st.ToUpper.StartsWith("K5")).ToList
            ' Turns values such as "2,34" into "2.34" before Double.Parse and Val read them. Val accepts
            ' only a dot as the decimal separator. Commas inside text values are changed as well.
            SLines = (From s As String In SLines Select s.Replace(",", ".")).ToList
            '   Without .dfx file then add new measurement file
            If Not IsDfx Then
                ' First throws when no line starts with K0100. The outer Catch reports this and
                ' the function returns False.
                Dim sK0100 As String = SLines.First(Function(x) x.StartsWith("K0100"))
                '   DimCount = Feature Dimension number (feature numbers on screen)
                If Integer.TryParse(sK0100.Substring(sK0100.IndexOf(" ") + 1), 0) Then
                    ' The value after the first space is the count, e.g. "K0100 12" gives DimCount
                    ' 12.
                    DimCount = Convert.ToInt32(sK0100.Substring(sK0100.IndexOf(" ") + 1))
                    ' The assignment two lines below replaces the entry just added at ListIndex,
                    ' which relies on ListIndex equalling the last index of AllDimensions.
                    ListIndex += 1
                    AllDimensions.Add(New CharacteristicsList)
                    AllDimensions(ListIndex) = New CharacteristicsList With {.DFileName = QdasFile}
                    ' Declare all Dimensions / Characteristics
                    For i As Integer = 0 To DimCount - 1
                        AllDimensions(ListIndex).Characteristics.Add(New Characteristic)
                    Next
                    ' Set Dimension PropreTies
                    Dim sK1001 As String = SLines.FirstOrDefault(Function(s) s.StartsWith("K1001"))
                    Dim sK1002 As String = SLines.FirstOrDefault(Function(s) s.StartsWith("K1002"))
                    Dim sK1004 As String = SLines.FirstOrDefault(Function(s) s.StartsWith("K1004"))
                    ' The null-conditional leaves the property Nothing when the key is absent.
                    ' Otherwise it takes the text after the first space.
                    AllDimensions(ListIndex).DPartDescript = sK1001?.Substring(sK1001.IndexOf(" ") + 1)
                    AllDimensions(ListIndex).DPartAmendment = sK1002?.Substring(sK1002.IndexOf(" ") + 1)
                    AllDimensions(ListIndex).DPartNumber = sK1004?.Substring(sK1004.IndexOf(" ") + 1)
                Else
                    Return False
                End If
            End If

            ' Created lazily and never cleared here, so entries from every import accumulate.
            If FileTraces Is Nothing Then FileTraces = New List(Of List(Of ClsTrace))
            ' Each line whose first word is "K0001/1" (any case) marks the start of one series,
            ' recorded with its line index. Three such lines mean three series.
            Dim rowSep = (From r In SLines.Select(Function(x, i) New With {.content = x.Split(" ")(0), .row = i}) Where r.content.ToUpper = "K0001/1").ToList
            If rowSep.Count <= 0 Then
                ' Fallback for files without "K0001/1" keys: every line ending in Chr(15) counts
                ' as one series row.
                rowSep = (From r In SLines.Select(Function(x, i) New With {.content = x, .row = i}) Where r.content.EndsWith(Chr(15))).ToList
                IsRowing = True
            End If
            If rowSep.Count > 0 Then
                ' Read Measurement Ranges from Settings 
                If Not String.IsNullOrEmpty(AppStartParameter.QdasMeasNum) Then
                    Dim sMeasList = AppStartParameter.QdasMeasNum
                    '   Convert Letter with total Measures count (A,B,C,...)
                    If sMeasList.Any(Function(x) Char.IsLetter(x)) Then
                        ' A letter in the selection stands for the total series count. With 4
                        ' series, "1, 3-B" becomes "1, 3-4", and the regex then strips the
                        ' remaining letters and spaces to give "1,3-4", which expands to 1, 3, 4.
                        Dim sLetter = sMeasList.Where(Function(x) Char.IsLetter(x)).First
                        sMeasList = sMeasList.Replace(sLetter, rowSep.Count.ToString)
                        sMeasList = Text.RegularExpressions.Regex.Replace(sMeasList, "[A-Za-z ]", "")
                    End If
                    MeasList = GetMeasurementList(sMeasList)
                    ' Numbers beyond the series count are dropped, e.g. "1-10" with 4 series keeps
                    ' 1 to 4. Order and duplicates are kept.
                    MeasList = MeasList.Where(Function(x) x <= rowSep.Count).ToList
                End If
            End If

            ' Every line is either a key line starting with "K" or a value row. Both kinds can
            ' also be series separators.
            For i As Integer = 0 To SLines.Count - 1
                If Not String.IsNullOrEmpty(SLines(i)) Then
                    ' Read Qdas Keys
                    If SLines(i).Length > 5 Then sID = SLines(i).Substring(0, 5).ToUpper
                    ' Read Dimension information
                    If DimCount > 0 Then
                        ' sID holds the first five characters in upper case. A line of five
                        ' characters or fewer keeps the previous sID.
                        Select Case SLines(i).StartsWith("K")
                            Case True
                                ' Text before the first space is the key. A key line without a
                                ' space makes Substring throw, which ends the whole read with
                                ' False.
                                Dim sK As String = SLines(i).Substring(0, SLines(i).IndexOf(" "))
                                Dim sV As String = SLines(i).Substring(SLines(i).IndexOf(" ") + 1)

                                '   Check if has several measurements inside 1 file(dfx)
                                If SLines(i).Substring(5, 1) = "/" AndAlso Not SLines(i).StartsWith("K5") Then
                                    ' "K2001/3" sets DimIndex to 3. A key without a "/" at
                                    ' position 5 keeps the DimIndex of the previous key line.
                                    DimIndex = CInt(SLines(i).Split(" ")(0).Split("/")(1))
                                    If rowSep.Count > 1 Then
                                        '   >>> if dfq is longer than 255 characters.. the 15 char splits each measurement
                                        Dim ind1 As Integer = rowSep.FindIndex(Function(c) c.row = i)
                                        If ind1 > -1 Then
                                            If MeasList.Count > 0 Then
                                                ' Continue For skips the rest of this line and,
                                                ' through skipSerie, the following lines of the
                                                ' series, including their values and the progress
                                                ' update, when its series number is not selected.
                                                skipSerie = Not MeasList.Contains(ind1 + 1)
                                                If skipSerie Then Continue For
                                            End If
                                            ' Either renames the current list or opens a new one
                                            ' for this series.
                                            CreateFileName(sFileName, sExtension, oriExten, ind1)
                                        End If
                                    End If
                                End If
                                If skipSerie Then Continue For
                                '   Add Measurement file Key/Value
                                If CInt(sK.Substring(1, 4)) < 100 Then
                                    ' The key number is read from characters 1 to 4, e.g. K0001
                                    ' gives 1, which goes to dfxTrace, and K2001 gives 2001, which
                                    ' goes to dfdTrace. Non-numeric digits throw.
                                    AddDfxTrace(sK, sV)
                                Else
                                    AddDfdTrace(sK, sV)
                                End If
                                '' >>> "K0001/": Dimension Value
                                '' >>> "0": Corresponding to multi Measurement number
                                '' e.g: File meas. series A,B,...: 001,002,...
                                '' e.g: ((2,34 / 1 )) => (( Measured Value / Corresponding Dimension number )) 
                                If DimIndex > 0 AndAlso DimIndex <= DimCount Then
                                    ' Converts the one-based key suffix to a list index. Keys
                                    ' whose number is 0 or above DimCount are kept only as traces.
                                    Dim myDimension As Characteristic = AllDimensions(ListIndex).Characteristics(DimIndex - 1)
                                    Select Case sID
                                        Case "K0001" ' >>> Meas Value
                                            ' Relies on the dot produced by the earlier comma
                                            ' replacement.
                                            myDimension.MEAS = Double.Parse(sV, System.Globalization.CultureInfo.InvariantCulture)
                                        Case "K0002" ' >>> Selection | Nominale | Marked..
                                            myDimension.KField.K0002 = CInt(sV)
                                            ' A value of 0 or less sets Marked and a value above 0
                                            ' sets Skipped, so exactly one of the two is True.
                                            myDimension.Marked = myDimension.KField.K0002 <= 0 'K0002 => 0 or 5,8,9
                                            myDimension.Skipped = myDimension.KField.K0002 > 0 'K0002 => 0 or 5,8,9
                                        Case "K0004" ' >>> Date Time
                                            With sV
                                                ' Text before the last "/" becomes StrDate and text
                                                ' after it becomes StrTime. A value without "/"
                                                ' makes Substring throw.
                                                myDimension.StrDate = sV.Substring(0, sV.LastIndexOf("/"))
                                                myDimension.StrTime = sV.Substring(sV.LastIndexOf("/") + 1)
                                            End With
                                        Case "K2001" ' >>> Dimension ID 
                                            ' Features reads ID on the K2002 line, so a
                                            ' characteristic's K2001 line must come before its
                                            ' K2002 line for the split to use it.
                                            myDimension.ID = sV
                                            myDimension.UniqueID = sV
                                            myDimension.KField.K2001 = sV
                                        Case "K2002" ' >>> Dimension Features Strings
                                            myDimension.KField.K2002 = sV
                                            '   Read Dimension Feature:
                                            Dim featList = New List(Of String)
                                            ' Only lists of 2, 3 or 4 elements set features, and
                                            ' element 0 is never used. Other counts leave Feat1 to
                                            ' Feat3 unchanged.
                                            featList = Features(SLines(i), myDimension.ID)
                                            Select Case featList.Count
                                                Case 2
                                                    myDimension.Feat1 = featList(1).Trim
                                                Case 3
                                                    myDimension.Feat1 = featList(1).Trim
                                                    myDimension.Feat2 = featList(2).Trim
                                                Case 4
                                                    myDimension.Feat1 = featList(1).Trim
                                                    myDimension.Feat2 = featList(2).Trim
                                                    myDimension.Feat3 = featList(3).Trim
                                            End Select
                                        Case "K2003" ' >>> Dimension Comments
                                            myDimension.KField.K2003 = sV
                                        Case "K2009" ' >>> Type of Dimension
                                            ' Takes the text after the last space rather than sV,
                                            ' so "K2009/1 a b" stores only "b".
                                            myDimension.KField.K2009 = SLines(i).Substring(SLines(i).LastIndexOf(Chr(32)) + 1).Trim
                                            myDimension.DimType = QdasK2009(myDimension.KField.K2009)
                                        Case "K2101" ' >>> Dimension Nominale value
                                            myDimension.NOM = Double.Parse(sV, System.Globalization.CultureInfo.InvariantCulture)
                                        Case "K2112" ' >>>  Tolerance Lower Value
                                            myDimension.LTOL = Double.Parse(sV, System.Globalization.CultureInfo.InvariantCulture)
                                        Case "K2113" ' >>> Tolerance Upper Value
                                            myDimension.UTOL = Double.Parse(sV, System.Globalization.CultureInfo.InvariantCulture)
                                        Case "K2142" ' >>> Unit of Measurement
                                            myDimension.Unit = sV
                                        Case "K2900" '  >>> Dimension metaDatas and other information
                                            myDimension.Comm = sV
                                        Case Else
                                    End Select
                                    ' Set for every key line that has a valid characteristic
                                    ' number.
                                    myDimension.OutType = "ALL"
                                End If '  >>> End End Qdas file reading
                            ' Value row: each Chr(15)-separated field holds the data of one
                            ' characteristic.
                            Case False
                                '   Read Measurement list
                                DimIndex = 0
                                ' In Chr(15)-separated files rowSep holds these rows themselves,
                                ' so each row can start a series.
                                If rowSep.Count > 1 Then
                                    Dim ind2 As Integer = rowSep.FindIndex(Function(c) c.row = i)
                                    If ind2 > -1 Then
                                        '  >>> In Case of Qdas "dfq" measurement >=1 based on delimiter
                                        '   Create new measurement file : Add the measure index "000" to the filename
                                        If MeasList.Count > 0 Then
                                            If Not MeasList.Contains(ind2 + 1) Then Continue For
                                        End If
                                        ' Same naming and selection rules as the key-line path
                                        ' above.
                                        CreateFileName(sFileName, sExtension, oriExten, ind2)
                                    End If
                                End If
                                If skipSerie Then Continue For
                                ' ReadMeasSerie starts from DimIndex 0, which was set just above.
                                ReadMeasSerie(SLines(i).Split(Chr(15)).ToList)
                        End Select
                    End If
                End If
                ' >>> updata progress bar
                If AppSettings.Advanced.ShowProgress Then UpdateProgressBar(s_St, SLines.Count - 1)
            Next

            ' A .dfd's records are handed on once, with those of its .dfx, after the second pass.
            If oriExten = ".dfd" AndAlso Not IsDfx Then Return AllDimensions IsNot Nothing
            '   Add the last series
            dfxList.Add(dfxTrace)
            '   Add file traces to collection: StartListe traces + SerieListe traces
            '------------------------------------------------------------------------
            For cpt As Integer = 0 To dfxList.Count - 1
                ' Each series gets the shared dfd records followed by its own records. With 3
                ' series and 40 dfd records, FileTraces receives three entries, each starting with
                ' the same 40 records.
                qdasTrace.AddRange(dfdTrace)
                qdasTrace.AddRange(dfxList(cpt))
                CollectQdasTraces(qdasTrace)
                ' A fresh list keeps the next FileTraces entry separate from the one just added.
                qdasTrace = New List(Of ClsTrace)
            Next

            '   ###  Default return value: Qdas file loaded
            Return AllDimensions IsNot Nothing

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(ReadQdasFile), MessageBoxIcon.Hand)
            ' Jumps to the common exit, which returns False after the error has been reported.
            GoTo ErrorExit
        End Try
ErrorExit:
        Return False
    End Function

    Private Function MoreMeasurements(searchList As List(Of String)) As Boolean
        Dim myList As New List(Of String)
        For Each sLine As String In searchList
            Try
                Dim res As List(Of String) = sLine.Split(Chr(15)).ToList()
                res.RemoveAll(Function(str) String.IsNullOrEmpty(str))
                If res.Count = DimCount Then myList.Add(res(0))
            Catch ex As Exception
                ' Split ERROR
            End Try
        Next
        Return myList.Count > 1
    End Function

    Private Function NewFileName(f_Name As String, f_Ext As String, oriExt As String, f_Index As Integer) As String
        Dim strI As String = String.Format("{0:000}", f_Index)
        Return f_Name & f_Ext.Replace("0", strI) & oriExt
    End Function

    '   Measurement file name: AbsoluthPath + FileName + "_(" + "000/001..." + ") + ext
    Private Sub CreateFileName(f_Name As String, f_Ext As String, oriExt As String, index As Integer)
        ' The index is the zero-based rowSep position. The name is the base name plus "_(" plus
        ' the index + 1 in three digits plus ")" plus oriExt, e.g. index 1 with ".dfq" gives
        ' "part_(002).dfq".
        Try
            Dim strI As String = String.Format("{0:000}", index + 1)
            Dim NewFile As String = f_Name & f_Ext.Replace("0", strI) & oriExt
            If MeasList.Count > 0 Then
                ' The first selected series renames the list that already exists, and every later
                ' series opens a new list. With MeasList {2, 4}, series 2 renames and series 4 is
                ' added.
                If index + 1 = MeasList.First Then
                    AllDimensions(ListIndex).DFileName = NewFile
                Else
                    NewMeasSerie(NewFile)
                End If
            Else
                Select Case index
                    Case Is = 0
                        ' Without a selection, the series at rowSep position 0 takes the existing
                        ' list.
                        AllDimensions(ListIndex).DFileName = NewFile
                    Case Else
                        NewMeasSerie(NewFile)
                End Select
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(CreateFileName), MessageBoxIcon.Hand)
        End Try
    End Sub

    '   Add a new measurement series to AllDimensions List(of CharacteristicList)
    Private Sub NewMeasSerie(sFileName As String)
        ' Closes the current series and opens a list for the next one. Header data and the fixed
        ' characteristic data are taken from the previous list, while measured fields (MEAS, date,
        ' time, K0002) start empty.
        Try
            ' The current records are moved to dfxList only when non-empty, and a new list then
            ' collects the next series.
            If dfxTrace?.Count > 0 Then
                dfxList.Add(dfxTrace)
                dfxTrace = New List(Of ClsTrace)
            End If
            ListIndex += 1
            AllDimensions.Add(New CharacteristicsList)
            ' The entry just added is replaced at ListIndex, which relies on ListIndex equalling
            ' the last index of AllDimensions.
            AllDimensions(ListIndex) = New CharacteristicsList With {
                    .DFileName = sFileName,
                    .DPartAmendment = AllDimensions(ListIndex - 1).DPartAmendment,
                    .DPartDescript = AllDimensions(ListIndex - 1).DPartDescript,
                    .DPartNumber = AllDimensions(ListIndex - 1).DPartNumber,
                    .AsciiTraces = AllDimensions(ListIndex - 1).AsciiTraces,
                    .ExcelTraces = AllDimensions(ListIndex - 1).ExcelTraces
                    }
            ' >>> Declare all Dimensions / Characteristics
            '   copy fixed values
            For n As Integer = 0 To DimCount - 1
                Dim c As New Characteristic
                AllDimensions(ListIndex).Characteristics.Add(c)
                With AllDimensions(ListIndex).Characteristics(n)
                    ' Requires the previous list to hold at least DimCount characteristics.
                    ' Nominal, tolerances, IDs and features are copied from it.
                    Dim m As Characteristic = AllDimensions(ListIndex - 1).Characteristics(n)
                    .ID = m.ID
                    .AxLetter = m.AxLetter
                    .AxLetterEx = m.AxLetterEx
                    .KField.K2001 = m.KField.K2001
                    .KField.K2002 = m.KField.K2002
                    .KField.K2003 = m.KField.K2003
                    .KField.K2009 = m.KField.K2009
                    .UniqueID = m.UniqueID
                    .Comments = m.Comments
                    .Comm = m.Comm
                    .Feat1 = m.Feat1
                    .Feat2 = m.Feat2
                    .Feat3 = m.Feat3
                    .DimType = m.DimType
                    .NOM = m.NOM
                    .LTOL = m.LTOL
                    .UTOL = m.UTOL
                    .Unit = m.Unit
                    .Symbol = m.Symbol
                    .OutType = "ALL"
                End With
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(NewMeasSerie), MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Fills one value row into the current list. Each non-empty field is split at Chr(20):
    ''' subfield 0 is the value, and the following subfields map in order to K0002, K0004, K0005,
    ''' K0006, K0007, K0008, K0010, K0011 and K0012, each stored as a trace.
    ''' </summary>
    Private Sub ReadMeasSerie(sArr As List(Of String))
        Try
            ' DimIndex advances only on non-empty fields. The trace names use the field position i
            ' + 1, e.g. the third field gives "K0001/3".
            For i As Integer = 0 To sArr.Count - 1
                If sArr(i) <> String.Empty Then
                    Dim pos As Integer = 0
                    Dim meas = sArr(i).Split(Chr(20))
                    Dim measCount = meas.Count
                    Dim listMeas = New List(Of String)
                    listMeas.AddRange(meas)
                    ' >>> Verify if null value has been inserted
                    Dim dimension As Characteristic = AllDimensions(ListIndex).Characteristics(DimIndex)
                    '  >>> catch if K2004 null value => Test if K2004 is null
                    Dim lk2004 = dfdTrace.Where(Function(x) x.Name = "K2004/" & DimIndex + 1).Select(Function(x) x.Value).ToList
                    ' When the dfd record "K2004/n" of this characteristic has the value 1, pos is
                    ' 2 and the later subfields shift by two, e.g. K0002 is read from meas(3)
                    ' instead of meas(1).
                    If lk2004.Count > 0 AndAlso CInt(lk2004(0)) = 1 Then pos = 2
                    If measCount > 0 AndAlso listMeas(0) <> "" Then
                        ' Val reads the leading number and yields 0 for non-numeric text rather
                        ' than throwing.
                        dimension.MEAS = Val(meas(0))
                        AddDfxTrace("K0001/" & i + 1, meas(0))
                    End If
                    If measCount > pos + 1 AndAlso listMeas(pos + 1) <> "" Then
                        dimension.KField.K0002 = CInt(meas(pos + 1))
                        ' Same rule as on the key lines: a value of 0 or less sets Marked, and a
                        ' value above 0 sets Skipped.
                        dimension.Marked = dimension.KField.K0002 <= 0
                        dimension.Skipped = dimension.KField.K0002 > 0
                        AddDfxTrace("K0002/" & i + 1, meas(1 + pos))
                    End If
                    If measCount > pos + 2 AndAlso listMeas(pos + 2) <> "" Then
                        With meas(pos + 2)
                            ' The date/time split matches the K0004 key-line path: text before the
                            ' last "/" is the date and text after it is the time.
                            dimension.StrDate = .Substring(0, .LastIndexOf("/"))
                            dimension.StrTime = .Substring(.LastIndexOf("/") + 1)
                            AddDfxTrace("K0004/" & i + 1, meas(2 + pos))
                        End With
                    End If
                    '   K0005
                    If measCount > pos + 3 AndAlso listMeas(pos + 3) <> "" Then
                        ' Subfields pos + 3 to pos + 9 are recorded only as traces. They do not
                        ' change the Characteristic.
                        AddDfxTrace("K0005/" & i + 1, meas(3 + pos))
                    End If
                    '   K0006
                    If measCount > pos + 4 AndAlso listMeas(pos + 4) <> "" Then
                        AddDfxTrace("K0006/" & i + 1, meas(4 + pos))
                    End If
                    '   K0007
                    If measCount > pos + 5 AndAlso listMeas(pos + 5) <> "" Then
                        AddDfxTrace("K0007/" & i + 1, meas(5 + pos))
                    End If
                    '   K0008
                    If measCount > pos + 6 AndAlso listMeas(pos + 6) <> "" Then
                        AddDfxTrace("K0008/" & i + 1, meas(6 + pos))
                    End If
                    '   K0010
                    If measCount > pos + 7 AndAlso listMeas(pos + 7) <> "" Then
                        AddDfxTrace("K0010/" & i + 1, meas(7 + pos))
                    End If
                    '   K0011
                    If measCount > pos + 8 AndAlso listMeas(pos + 8) <> "" Then
                        AddDfxTrace("K0011/" & i + 1, meas(8 + pos))
                    End If
                    '   K0012
                    If measCount > pos + 9 AndAlso listMeas(pos + 9) <> "" Then
                        AddDfxTrace("K0012/" & i + 1, meas(9 + pos))
                    End If
                    '   Search next Dimension
                    DimIndex += 1
                End If
            Next
        Catch ex As Exception
            ' Any exception abandons the rest of this row.
            WriteErrorMessage(ex, True, NameOf(ReadMeasSerie), MessageBoxIcon.Hand)
        End Try
    End Sub

    '   Return a measurements List
    Private Function GetMeasurementList(searchStr As String) As List(Of Integer)
        ' Splits the selection at commas, dots and semicolons. An item "a-b" expands inclusively,
        ' so "1,3-5" gives 1, 3, 4, 5.
        Try
            ' <<< Read the measurements List
            Dim _MeasList As New List(Of String)
            Dim MeasurementList As New List(Of Integer)
            '   Split the string:
            _MeasList = searchStr.Split({","c, "."c, ";"c}).ToList
            '   Loop in the List
            For Each item As String In _MeasList
                '   Verify "-": loop interval, e.q: 1-10 => (1,2,3,...,10)
                Select Case item.Contains("-")
                    Case True
                        Dim _start As String = item.Substring(0, item.IndexOf("-"))
                        Dim _last As String = item.Substring(item.IndexOf("-") + 1)
                        Dim startIndex, LastIndex As Integer
                        ' A bound that fails to parse stays 0, and the range is then ignored, e.g.
                        ' "2-" adds nothing.
                        If Integer.TryParse(_start, 0) Then startIndex = Convert.ToInt32(_start)
                        If Integer.TryParse(_last, 0) Then LastIndex = Convert.ToInt32(_last)
                        If startIndex > 0 AndAlso LastIndex > 0 Then
                            ' A reversed range such as "5-3" adds nothing because the loop does
                            ' not run.
                            For e As Integer = startIndex To LastIndex
                                MeasurementList.Add(Convert.ToInt32(e))
                            Next
                        End If
                    Case False
                        ' Items that are not integers are ignored.
                        If Integer.TryParse(item, 0) Then
                            MeasurementList.Add(Convert.ToInt32(item))
                        End If
                End Select
            Next
            Return MeasurementList
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(GetMeasurementList), MessageBoxIcon.Hand)
        End Try
        ' Reached only after an exception, which yields an empty selection, meaning every series
        ' is kept.
        Return New List(Of Integer)
    End Function

    '  >>> Checks features between characters
    Private Function FordRule(StrLine As String) As Boolean
        Try
            If StrLine.Substring(StrLine.IndexOf(" ")).Trim.Contains("/") Then Return True
        Catch ex As Exception
            '   ERROR
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Splits the K2002 text into features, and element 0 is not used by the caller.
    ''' </summary>
    Private Function Features(StrLine As String, sID As String) As List(Of String)
        Try
            Dim myList = New List(Of String)
            Dim sFeat As String = StrLine.Substring(StrLine.IndexOf(" ")).Trim
            Select Case sFeat.Contains(":")
                Case True
                    ' The ID is split instead of the line text: ID "A:B:C" gives Feat1 "B" and
                    ' Feat2 "C".
                    myList = sID.Split(":").ToList
                Case False
                    If sFeat.Contains(".") Then
                        Try
                            ' Drops the first sID.Length characters and splits the rest at dots.
                            ' ID "P1" with text "P1.X.Y" gives "", "X", "Y", so Feat1 is "X" and
                            ' Feat2 is "Y".
                            myList = sFeat.Substring(sFeat.Length - (sFeat.Length - sID.Length)).Split(".").ToList
                        Catch ex As Exception
                            ' An ID longer than the text makes Substring throw, so the whole text
                            ' becomes Feat1.
                            myList.AddRange({"", sFeat})
                        End Try
                    Else
                        ' Without a dot or colon, the whole text becomes Feat1.
                        myList.AddRange({"", sFeat})
                    End If
            End Select
            Return myList
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(Features), MessageBoxIcon.Hand)
        End Try
        ' Nothing is returned only after an unexpected exception.
        Return Nothing
    End Function

    Private Function Between(number As Single, min As Single, max As Single) As Boolean
        Return (number >= min AndAlso number <= max)
    End Function

    '   Add a Key/Value trace to the trace lists
    Private Sub AddDfdTrace(key As String, value As String)
        Try
            ' Records are kept in file order, and duplicate keys are all kept.
            dfdTrace.Add(New ClsTrace With {.Name = key, .Value = value})
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(AddDfdTrace), MessageBoxIcon.Hand)
        End Try
    End Sub
    Private Sub AddDfxTrace(key As String, value As String)
        Try
            ' These records belong to the current series until NewMeasSerie or the end of
            ' ReadQdasFile moves them to dfxList.
            dfxTrace.Add(New ClsTrace With {.Name = key, .Value = value})
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(AddDfxTrace), MessageBoxIcon.Hand)
        End Try
    End Sub

    '   Update FileTraces list
    Private Sub CollectQdasTraces(listTraces As List(Of ClsTrace))
        Try
            ' Lists that are Nothing or empty are not added, so a series without any records
            ' leaves no FileTraces entry.
            If listTraces?.Count > 0 Then FileTraces.Add(listTraces)
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(CollectQdasTraces), MessageBoxIcon.Hand)
        End Try
    End Sub

End Module
