''' <summary>
''' Imports a semicolon-separated measurement text file into a new CharacteristicsList appended to
''' AllDimensions. Each non-blank line is either a feature line (no "!" and more than five
''' semicolons), which becomes a Characteristic, or a header line ("!" plus "Fld=$"), which
''' CharacteristicsHeader records on the list and as a trace. SLines, DimIndex and qdsTrace are
''' reset on each import and shared by these routines. CharacteristicsHeader relies on ListIndex
''' already pointing at the new list. The collected traces are handed to FileTraces only after every
''' line has been read.
''' </summary>
Module Mdl_Quindos

#Region "Variables"
    Private SLines As List(Of String)
    Private DimIndex As Integer
    ''' <summary>
    ''' Header fields of the current import, in file order; handed to FileTraces as one list at the
    ''' end.
    ''' </summary>
    Private qdsTrace As List(Of ClsTrace)
    ''' <summary>
    ''' Marks a header line; the field code follows the "$".
    ''' </summary>
    Private ReadOnly sepFld As String = "Fld=$"
    Private ReadOnly sepDim As Char = ";"c
#End Region

#Region "Quindos Dimensions File Import"
    Public Function ImportQuindosFile(Quindos_File As String, s_St As StatusStrip) As Boolean
        Try
            Dim m_Fld As String = Nothing
            Dim m_Value As String = Nothing
            Dim m_Descr As String = Nothing
            ' DimIndex is the zero-based position in the new Characteristics list, so -1 means
            ' nothing has been added yet.
            DimIndex = -1
            ChangeCulture("en-US")
            ' The extension check ignores case. Any other extension skips the import and returns
            ' False.
            If System.IO.Path.GetExtension(Quindos_File).ToUpper = ".TXT" Then
                ResultColorIndex = 1
                If String.IsNullOrEmpty(Quindos_File) Then Exit Function
                ' Blank lines are dropped. Identical feature lines are kept as separate features.
                SLines = System.IO.File.ReadAllLines(Quindos_File, System.Text.Encoding.Default).Where(Function(t)
                                                                                                           Return Not String.IsNullOrWhiteSpace(t)
                                                                                                       End Function).ToList
                ' Writing at ListIndex targets the list just added only when ListIndex was Count -
                ' 1 before the increment.
                ListIndex += 1
                AllDimensions.Add(New CharacteristicsList)
                AllDimensions(ListIndex) = New CharacteristicsList With {
                    .DFileName = Quindos_File
                }
                qdsTrace = New List(Of ClsTrace)
                If FileTraces Is Nothing Then
                    FileTraces = New List(Of List(Of ClsTrace))
                End If
                For i As Integer = 0 To SLines.Count - 1
                    With SLines(i)
                        ' Counts the semicolons, so a line has s_t.Count + 1 fields and the guards
                        ' below never index past the end.
                        Dim s_t As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(SLines(i), sepDim)
                        ' A line with "!" is never read as a feature, however many semicolons it
                        ' has.
                        If .Contains("!") = False Then
                            If s_t.Count > 5 Then
                                DimIndex += 1
                                Dim myitem As New Characteristic
                                With myitem
                                    Dim s_ID As String = SLines(i).Split(sepDim)(0)
                                    ' An ID without a "." leaves ID, AxLetter and FullID unset.
                                    ' For example, "12.X" gives ID "12" and AxLetter "X".
                                    If s_ID.LastIndexOf(".") > -1 Then
                                        .ID = s_ID.Split("."c)(0)
                                        .UniqueID = .ID
                                        .AxLetter = s_ID.Split("."c)(1)
                                        .AxLetterEx = s_ID.Split("."c)(1)
                                        .FullID = String.Join(".", .ID, .AxLetterEx)
                                    End If
                                    ' With more than five semicolons guaranteed, fields 0 to 6
                                    ' always exist. Field 5 is never read.
                                    If s_t.Count > 0 Then .NOM = SLines(i).Split(sepDim)(1)
                                    If s_t.Count > 1 Then .MEAS = SLines(i).Split(sepDim)(2)
                                    If s_t.Count > 2 Then .UTOL = SLines(i).Split(sepDim)(3)
                                    If s_t.Count > 3 Then .LTOL = SLines(i).Split(sepDim)(4)
                                    If s_t.Count > 5 Then .OOT = SLines(i).Split(sepDim)(6)
                                    If s_t.Count > 6 Then .Unit = SLines(i).Split(sepDim)(7)
                                    If s_t.Count > 7 Then .DimType = QuindosK2009(SLines(i).Split(sepDim)(8))
                                    If s_t.Count > 8 Then .Comm = SLines(i).Split(sepDim)(9)
                                    .OutType = "ALL"
                                    .DimNumber = DimIndex + 1
                                    ' Date and time come from the most recent "$f" and "$g" header
                                    ' lines, so header lines must come before features to stamp
                                    ' them.
                                    .StrDate = SystemDate
                                    .StrTime = SystemTime
                                    .Marked = True
                                    ' These derived values use the culture set at the start. For
                                    ' example, NOM 10.0, MEAS 10.02, UTOL 0.05 and LTOL -0.05 give
                                    ' DEV 0.02, MIN 9.95 and MAX 10.05.
                                    .DEV = .MEAS - .NOM
                                    .MIN = .NOM + .LTOL
                                    .MAX = .NOM + .UTOL
                                End With
                                ' The result class and the selection, as the other readers set them.
                                myitem.Quantity = GetQuantity(myitem)
                                myitem.Selected = myitem.IsSelected
                                With AllDimensions(ListIndex).Characteristics
                                    .Add(myitem)
                                    If DimIndex = 0 Then
                                        Dim_ItemCounter = 1
                                    End If
                                    ' Numbers consecutive features that share an ID. IDs 12, 12,
                                    ' 13 get counters 1, 2, 1, and a repeat of 12 later restarts
                                    ' at 1.
                                    If DimIndex > 0 Then
                                        Select Case .Item(DimIndex).ID
                                            Case .Item(DimIndex - 1).ID
                                                Dim_ItemCounter += 1
                                            Case Else
                                                Dim_ItemCounter = 1
                                        End Select
                                    End If
                                    .Item(DimIndex).DimItemCounter = Dim_ItemCounter
                                End With
                            End If
                        Else
                            If .Contains(sepFld) = True Then
                                ' For example, "P123 ! Part number Fld=$C" gives field "C", value
                                ' "P123" and description "Part number".
                                m_Fld = .Substring(.IndexOf(sepFld)).Split("$"c)(1)
                                m_Value = .Split("!"c)(0).Trim
                                m_Descr = .Split("!"c)(1).Substring(0, .Split("!"c)(1).IndexOf(sepFld)).Trim
                                ' The field and value are always set on this branch, so the call
                                ' is made for every header line.
                                If m_Fld IsNot Nothing AndAlso m_Value IsNot Nothing Then
                                    CharacteristicsHeader(m_Fld, m_Value, m_Descr)
                                End If
                            End If
                        End If
                    End With
                Next
                ' Runs only after the loop, so every header line is traced.
                CollectQuindosTraces(qdsTrace)
                Return True
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        Finally
            ChangeCulture(UICulture)
        End Try
        ' A Boolean function returning Nothing gives False, also after an exception.
        Return Nothing
    End Function
    ''' <summary>
    ''' Known codes fill the date, time and part properties. Listed codes are accepted without
    ''' effect, and every code, including unknown ones, is traced with a "$" prefix.
    ''' </summary>
    Private Sub CharacteristicsHeader(s_Fld As String, s_Value As String, s_Descr As String)
        Try
            With AllDimensions(ListIndex)
                Select Case s_Fld
                    Case "f"
                        SystemDate = s_Value
                    Case "g"
                        SystemTime = s_Value
                    Case "A"
                        .DPartAmendment = s_Value
                    Case "C"
                        .DPartNumber = s_Value
                    Case "D"
                        .DPartDescript = s_Value
                    Case "a", "c", "d", "e", "j", "k", "m", "B", "E", "F", "G", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T"
                End Select
                qdsTrace.Add(New ClsTrace With {.Name = "$" + s_Fld, .Value = s_Value, .Descr = s_Descr})
            End With
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
    Private Sub CollectQuindosTraces(listTraces As List(Of ClsTrace))
        Try
            ' An empty or Nothing list adds no entry to FileTraces.
            If listTraces?.Count > 0 Then FileTraces.Add(listTraces)
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
#End Region

End Module
