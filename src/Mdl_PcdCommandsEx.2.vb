' Builds an ordered list of measured characteristics from a PC-DMIS part program, including
' commands repeated inside loops. ReadPcdCommandEx and GetTmpListOnline walk the commands and call
' AddToTmpList and CheckLoop to group dimension IDs into TmpListPcdCmdEx, one entry per loop or
' run of plain commands. SortDimensions or CompareTwoLists then replay each group once per loop
' pass, find the matching entries in CharacteristicsEx, set their skip state and number, and
' append them to myDimensions(0).ca. PrepareTmpDimList must run before any of this, because
' AddToTmpList and CheckLoop index into TmpListPcdCmdEx without creating it.
Imports System.ComponentModel

Module Mdl_PcdCommandsEx

    ''' <summary>
    ''' Characteristics gathered for the current run; SortDimensions and CompareTwoLists match
    ''' against them by ID.
    ''' </summary>
    Public CharacteristicsEx As BindingList(Of ClsCharacteristics)
    ''' <summary>
    ''' Ordered groups of dimension IDs, each mapped to its command index, with the loop type and
    ''' repeat count that say how often the group is replayed.
    ''' </summary>
    Public TmpListPcdCmdEx As List(Of ClsDimList)
    ''' <summary>
    ''' Replaces both shared lists, so every new pass starts from empty groups and no
    ''' characteristics.
    ''' </summary>
    Public Sub PrepareTmpDimList()
        CharacteristicsEx = New BindingList(Of ClsCharacteristics)
        TmpListPcdCmdEx = New List(Of ClsDimList)
    End Sub

    ''' <summary>
    ''' Dispatches one command by kind: dimension-like commands are read offline or online, loop
    ''' markers update the groups only in offline mode, and trace fields and comments may set
    ''' CloseInLoop to stop the caller's loop.
    ''' </summary>
    Public Sub ReadPcdCommandEx(Cmmd As PCDLRN.Command, Optional index As Integer = 0, Optional offline As Boolean = False)
        Try
            ' The timestamp is taken once, before the first command of a run is read.
            If Not FirstPcdCmdReaded Then GetDateTime()
            If Not Cmmd Is Nothing Then
                Select Case True
                    Case Cmmd.IsDimension, Cmmd.IsConstructedFeature, Cmmd.IsFCFCommand, Cmmd.Type = PCDLRN.OBTYPE.END_MEASURED_FEATURE, Cmmd.Type = PCDLRN.OBTYPE.THICKNESS_GAGE
                        AddInvalidFeat(Cmmd)

                        Select Case offline
                            Case True
                                Call AddCmdOffline(Cmmd, index)
                            Case False
                                Call AddCmdOnline(Cmmd)
                        End Select
                    ' Online mode skips these here because GetTmpListOnline already records loop
                    ' markers through CheckLoop.
                    Case Cmmd.Type = PCDLRN.OBTYPE.LOOP_START, Cmmd.Type = PCDLRN.OBTYPE.LOOP_END, Cmmd.Type = PCDLRN.OBTYPE.GOTO_COMMAND, Cmmd.Type = PCDLRN.OBTYPE.IF_GOTO_COMMAND
                        If offline Then
                            Call CheckLoop(Cmmd)
                        End If

                    Case Else
                        If Cmmd.IsTraceField Then
                            PcdTraceFieldCmd = PcdDimPar.TraceFieldCommand(WorkingPath, Cmmd, , "TRACEFIELD180464")
                            If Not PcdTraceFieldCmd Is Nothing Then
                                If Cmmd.marked Then
                                    ' A marked trace field named "UCE" (any case) sets CloseInLoop
                                    ' and returns at once, so it is not added to PcdTraces.
                                    If PcdTraceFieldCmd.Name.ToUpper = "UCE" Then
                                        CloseInLoop = True
                                        Return
                                    Else
                                        PcdTraces.Add(New ClsTrace With {.Name_ = PcdTraceFieldCmd.Name, .Value_ = PcdTraceFieldCmd.Value})
                                    End If
                                End If
                            End If
                        End If

                        If Cmmd.IsComment Then
                            Select Case Cmmd.CommentCommand.CommentType
                                Case PCDLRN.CommentType.UserComment
                                    ' PcdComments is reset on every user comment, so it holds only
                                    ' the lines of the latest one.
                                    PcdComments = New List(Of String)
                                    Select Case True
                                        ' The comment is kept only when the next command is a
                                        ' dimension, FCF, tolerance, size, thickness or gage
                                        ' command; otherwise PcdComments stays empty.
                                        Case Cmmd.GetNext()?.IsDimension, Cmmd.GetNext()?.IsFCFCommand, Cmmd.GetNext()?.Type = PCDLRN.OBTYPE.ASME_TOLERANCE_COMMAND, Cmmd.GetNext()?.Type = PCDLRN.OBTYPE.ISO_TOLERANCE_COMMAND, Cmmd.GetNext()?.Type = PCDLRN.OBTYPE.ISO_SIZE_COMMAND, Cmmd.GetNext()?.Type = PCDLRN.OBTYPE.ASME_SIZE_COMMAND, Cmmd.GetNext()?.Type = PCDLRN.OBTYPE.THICKNESS_GAGE, Cmmd.GetNext()?.Type = PCDLRN.OBTYPE.GAGE_FEATURE
                                            ' Line feeds are dropped and the text is split on
                                            ' carriage returns, so "A" CR LF "B" gives the two
                                            ' lines "A" and "B".
                                            PcdComments.AddRange(Cmmd.CommentCommand.Comment.Replace(vbLf, "").Split(vbCr))
                                    End Select
                                Case PCDLRN.CommentType.EEKCommand
                                    Dim val As String() = Cmmd.CommentCommand.Comment.Replace(vbLf, "").Split(vbCr)
                                    If val?.Count() > 0 Then
                                        ' Only the first comment line is compared,
                                        ' case-insensitively, with "EEK".
                                        If val(0).ToUpper = "EEK" Then
                                            CloseInLoop = True
                                            Exit Sub
                                        End If
                                    End If
                            End Select
                        End If
                End Select
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Records the command in the groups, then reads each of its Count items as one loop pass and
    ''' adds the parsed dimensions.
    ''' </summary>
    Private Sub AddCmdOffline(cm_md As PCDLRN.Command, index As Integer)
        Try
            AddToTmpList(cm_md, index)

            ' Items are 1-based; n is the pass number passed on to GetID and Is_Skipped.
            For n = 1 To cm_md.Count
                PcdDimCmd = PcdDimPar.DimensionCommand(WorkingPath, cm_md(n), , "DIMENSIONS180464", "GEOTOL010321")
                If Not PcdDimCmd Is Nothing Then
                    For x = 0 To PcdDimCmd.Count - 1
                        If Not PcdDimCmd.Item(x) Is Nothing Then
                            ' Only commands with more than one pass get a "[n]" suffix on the ID,
                            ' with index suffixes removed from the feature names, so each pass has
                            ' its own distinct ID.
                            If (cm_md.Count > 1) Then
                                With PcdDimCmd(x)
                                    .ID = GetID(.ID, n)
                                    .Feat1 = GetFeat(.Feat1)
                                    .Feat2 = GetFeat(.Feat2)
                                    .Feat3 = GetFeat(.Feat3)
                                End With
                            End If
                            PcdDimCmd(x).Skipped = Is_Skipped(PcdDimCmd(x), n, True)
                            AddPcdDimensions(PcdDimCmd(x), x, , False)
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Online mode reads the command once, with no pass suffix and no skip check.
    ''' </summary>
    Private Sub AddCmdOnline(cmm_d As PCDLRN.Command)
        Try
            PcdDimCmd = PcdDimPar.DimensionCommand(WorkingPath, cmm_d, , "DIMENSIONS180464", "GEOTOL010321")
            If Not PcdDimCmd Is Nothing Then
                For n = 0 To PcdDimCmd.Count - 1
                    AddPcdDimensions(PcdDimCmd(n), n)
                Next
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the groups from the whole part program, storing each dimension ID with its 1-based
    ''' position, which CompareTwoLists later uses as an index into Pcd.Cmds.
    ''' </summary>
    Public Sub GetTmpListOnline()
        Try
            PrepareTmpDimList()
            With Pcd
                .Cmds = .Part.Commands
                For n = 1 To .Cmds?.Count()
                    .Cmd = .Part.Commands()?.Item(n)
                    If Not .Cmd Is Nothing Then
                        Select Case True
                            Case .Cmd.IsDimension, .Cmd.IsFCFCommand, .Cmd.Type = PCDLRN.OBTYPE.END_MEASURED_FEATURE, .Cmd.Type = PCDLRN.OBTYPE.THICKNESS_GAGE
                                AddToTmpList(.Cmd, n)
                            Case .Cmd.Type = PCDLRN.OBTYPE.LOOP_START, .Cmd.Type = PCDLRN.OBTYPE.LOOP_END, .Cmd.Type = PCDLRN.OBTYPE.GOTO_COMMAND, .Cmd.Type = PCDLRN.OBTYPE.IF_GOTO_COMMAND
                                Call CheckLoop(.Cmd)
                        End Select
                    End If
                Next
            End With
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a new group on a loop start (LOOP_START, GOTO mode 2, IF_GOTO mode 1) and marks the
    ''' last group ended on a loop end (LOOP_END, GOTO mode 1, IF_GOTO mode 2).
    ''' </summary>
    Private Sub CheckLoop(cmmd As PCDLRN.Command)
        Try
            Select Case cmmd.Type
                Case PCDLRN.OBTYPE.LOOP_START
                    ' A default loop takes its repeat count from the END_NUM field; DO and WHILE
                    ' groups keep LoopCount 0 until AddToTmpList fills it from the first command
                    ' added.
                    TmpListPcdCmdEx.Add(New ClsDimList With {.InLoop = True, .LoopEnd = False, .LoopType = "DEFAULT", .LoopCount = CInt(cmmd(PCDLRN.ENUM_FIELD_TYPES.END_NUM, 0)), .Item = New Dictionary(Of String, Integer)})
                Case PCDLRN.OBTYPE.LOOP_END
                    ' If no group exists yet, the index is -1; the exception is caught and logged,
                    ' and the list is left unchanged.
                    TmpListPcdCmdEx(TmpListPcdCmdEx.Count - 1).LoopEnd = True

                Case PCDLRN.OBTYPE.GOTO_COMMAND
                    Select Case cmmd(PCDLRN.ENUM_FIELD_TYPES.MODE_TYPE, 0)
                        Case 1
                            TmpListPcdCmdEx(TmpListPcdCmdEx.Count() - 1).LoopEnd = True
                        Case 2
                            TmpListPcdCmdEx.Add(New ClsDimList With {.InLoop = True, .LoopEnd = False, .LoopType = "DO", .Item = New Dictionary(Of String, Integer)})
                    End Select
                Case PCDLRN.OBTYPE.IF_GOTO_COMMAND
                    Select Case cmmd(PCDLRN.ENUM_FIELD_TYPES.MODE_TYPE, 0)
                        Case 1
                            TmpListPcdCmdEx.Add(New ClsDimList With {.InLoop = True, .LoopEnd = False, .LoopType = "WHILE", .Item = New Dictionary(Of String, Integer)})
                        Case 2
                            TmpListPcdCmdEx(TmpListPcdCmdEx.Count() - 1).LoopEnd = True
                    End Select

            End Select
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Appends the command's ID to the last open group, or starts a new group after an ended one,
    ''' so IDs between a loop's start and end share one group.
    ''' </summary>
    Private Sub AddToTmpList(cmmd As PCDLRN.Command, index As Integer)
        Select Case True
            Case True
                Try
                    Dim counter = TmpListPcdCmdEx.Count()
                    ' The command's item count becomes the group's repeat count; for example, a
                    ' dimension with 3 items gives LoopCount 3.
                    Dim LoopCounter = cmmd.Count
                    ' Commands with an empty ID are not recorded.
                    If Not cmmd.ID.Equals(String.Empty) Then
                        Select Case True
                            ' Commands matching this case take no action, so they are left out of
                            ' the groups.
                            Case cmmd.Type = PCDLRN.OBTYPE.DATDEF_COMMAND, cmmd.IsConstructedFeature And Not cmmd.Type = CType(2117, PCDLRN.OBTYPE), cmmd.IsConstructedFeature And Not cmmd.Type = PCDLRN.OBTYPE.GAGE_FEATURE
                            Case counter > 0
                                Select Case True
                                    Case TmpListPcdCmdEx(counter - 1).LoopEnd
                                        TmpListPcdCmdEx.Add(New ClsDimList With {.LoopCount = LoopCounter, .Item = New Dictionary(Of String, Integer) From {
                                        {cmmd.ID, index}
                                    }})
                                    Case Else
                                        ' Only the first command added to a group sets a zero
                                        ' LoopCount; later ones do not override it.
                                        If TmpListPcdCmdEx(counter - 1).LoopCount = 0 Then
                                            TmpListPcdCmdEx(counter - 1).LoopCount = LoopCounter
                                        End If
                                        ' Dictionary.Add throws if the same ID is already in this
                                        ' group; the exception is logged and the command is not
                                        ' recorded.
                                        TmpListPcdCmdEx(counter - 1).Item.Add(cmmd.ID, index)
                                End Select
                            Case Else
                                TmpListPcdCmdEx.Add(New ClsDimList With {.LoopCount = LoopCounter, .Item = New Dictionary(Of String, Integer) From {
                                    {cmmd.ID, index}
                                }})
                        End Select
                    End If
                Catch ex As Exception
                    WriteErrorMessage(ex)
                End Try
        End Select


    End Sub

    ''' <summary>
    ''' Strips any existing index from the ID and appends the pass number, for example "DIM1[3]"
    ''' with LoopIndex 2 gives "DIM1[2]"; with isInLoop False the ID is returned unchanged.
    ''' </summary>
    Private Function GetID(dimID As String, LoopIndex As Integer, Optional isInLoop As Boolean = True) As String
        Select Case True
            Case isInLoop
                Dim _feat = GetFeat(dimID)
                Dim _result As String = String.Format("{0}[{1}]", _feat, LoopIndex)
                Return _result

        End Select
        Return dimID

    End Function

    ''' <summary>
    ''' Removes bracketed index suffixes, for example "CIR1[2]" becomes "CIR1"; Nothing stays
    ''' Nothing.
    ''' </summary>
    Public Function GetFeat(feat As String) As String
        Return If(feat Is Nothing, Nothing, System.Text.RegularExpressions.Regex.Replace(feat, "\[[^\\s]*\]", ""))
    End Function

    ''' <summary>
    ''' Adds to InvalidFeat each datum whose command in Pcd.Cmds is skipped or not marked, keeping
    ''' keys unique.
    ''' </summary>
    Private Sub ExtendInvalidList()
        Try
            For Each item In myDimensions(0).DatumList
                With Pcd
                    ' A lookup that yields Nothing makes the whole condition Nothing, which If
                    ' treats as not true, so the datum is not added.
                    If .Cmds?.Item(item.Value)?.Skipped Or Not .Cmds?.Item(item.Value)?.Marked Then
                        If Not myDimensions(0).InvalidFeat.Keys?.Contains(item.Key) Then
                            myDimensions(0).InvalidFeat.Add(item.Key, item.Value)
                        End If
                    End If
                End With

            Next
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replays every group once per loop pass and appends each matching characteristic, numbering
    ''' them with one running counter across all groups.
    ''' </summary>
    Public Sub SortDimensions()
        Dim counter As Integer
        Try
            ExtendInvalidList()
            For Each lst In TmpListPcdCmdEx
                For n = 0 To lst.LoopCount - 1
                    For Each loopItem In lst.Item
                        ' The addition is done before the concatenation, so pass n = 0 gives "[1]"
                        ' and "(*)[1]".
                        Dim indexStr As String = "[" & n + 1 & "]"
                        Dim indexStrDefault As String = "(*)[" & n + 1 & "]"
                        ' Matches the bare ID, its pass suffix, or the "(*)" form, for example
                        ' "DIM1", "DIM1[1]" and "DIM1(*)[1]" on the first pass.
                        Dim capLst = CharacteristicsEx.Where(Function(x) x.ID = loopItem.Key Or x.ID = loopItem.Key & indexStr Or x.ID = loopItem.Key & indexStrDefault).ToList()
                        If capLst.Count > 0 Then
                            ' DimItemCounter restarts at 1 for every ID on every pass, while
                            ' DimNumber keeps counting.
                            Dim_ItemCounter = 1
                            For Each item In capLst
                                ' Characteristics already marked skipped stay skipped; only the
                                ' others are re-evaluated.
                                If Not item.Skipped Then
                                    item.Skipped = IsSkipped(item)
                                End If
                                counter += 1
                                item.DimNumber = counter
                                item.DimItemCounter = Dim_ItemCounter
                                item.Comm = GetComment(item)
                                myDimensions(0).ca.Add(item)
                                Dim_ItemCounter += 1
                            Next
                        End If
                    Next
                Next

            Next

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub
#Region "Check Dim_Item_Counter"
    ''' <summary>
    ''' Like SortDimensions, but first refreshes each group's repeat count from PC-DMIS, and reads
    ''' from PC-DMIS any characteristic not yet in CharacteristicsEx before appending it.
    ''' </summary>
    Public Sub CompareTwoLists()
        Try

            If TmpListPcdCmdEx?.Count > 0 Then
                ExtendInvalidList()
                For Each lst In TmpListPcdCmdEx
                    Try
                        If lst.Item.Count > 0 Then
                            ' The repeat count is taken from the command named by the group's
                            ' first ID; if that lookup fails, the error is ignored and the earlier
                            ' LoopCount is kept.
                            lst.LoopCount = Pcd.Cmds?.Item(lst.Item.Keys(0)).Count
                        End If
                    Catch ex As Exception

                    End Try

                    For n = 0 To lst.LoopCount - 1
                        For Each loopItem In lst.Item
                            With myDimensions(0)
                                Dim indexStr As String = loopItem.Key
                                If .ca.Count > 0 Then
                                    ' An ID equal to the last appended characteristic's ID is not
                                    ' appended again, which stops a plain, unsuffixed ID from
                                    ' repeating on later passes.
                                    If indexStr = .ca(.ca.Count() - 1).ID Then
                                        Continue For
                                    End If
                                End If
                                Dim indexStrDefault As String = ""
                                ' Outside loops indexStrDefault stays empty and indexStr is the
                                ' bare ID, so only the unsuffixed ID is matched.
                                If lst.InLoop Then
                                    indexStr = loopItem.Key & "[" & n + 1 & "]"
                                    indexStrDefault = loopItem.Key & "(*)[" & n + 1 & "]"
                                End If
                                Dim existInList As Boolean = CharacteristicsEx.Any(Function(x) x.ID = indexStr Or x.ID = loopItem.Key Or x.ID = indexStrDefault)
                                Dim idx = loopItem.Value
                                Dim _checked As Boolean = False
                                If Not Pcd.Cmds Is Nothing AndAlso Not existInList Then
                                    Pcd.Cmd = Pcd.Cmds.Item(idx)
                                    Select Case Pcd.Cmd.Type
                                        ' These command types open a block, so the dimensions to
                                        ' read sit in the commands that follow rather than in this
                                        ' one.
                                        Case PCDLRN.OBTYPE.READ_TEMPERATURE, PCDLRN.OBTYPE.DIMENSION_START_LOCATION, PCDLRN.OBTYPE.DIMENSION_TRUE_START_POSITION
                                            _checked = True
                                    End Select
                                    Select Case True
                                        Case _checked
                                            PcdDimCmd = PcdDimPar.DimensionCommand(WorkingPath, Pcd.Cmd.Item(n + 1), , "DIMENSIONS180464", "GEOTOL010321")
                                            ' Scans at most 15 following commands and stops at the
                                            ' block's end command or at the first one the parser
                                            ' cannot read.
                                            For i = 1 To 15
                                                idx += 1
                                                Pcd.Cmd = Pcd.Cmds.Item(idx)
                                                Select Case Pcd.Cmd.Type
                                                    Case PCDLRN.OBTYPE.END_READ_TEMPERATURE, PCDLRN.OBTYPE.DIMENSION_END_LOCATION, PCDLRN.OBTYPE.DIMENSION_TRUE_END_POSITION
                                                        Exit For
                                                    Case Else
                                                        PcdDimCmd = PcdDimPar.DimensionCommand(WorkingPath, Pcd.Cmd.Item(n + 1), , "DIMENSIONS180464", "GEOTOL010321")
                                                        If Not PcdDimCmd Is Nothing Then
                                                            For x = 0 To PcdDimCmd.Count - 1
                                                                If Not PcdDimCmd.Item(x) Is Nothing Then
                                                                    Dim next_id = GetNextId(PcdDimCmd(x).ID)
                                                                    ' Within the block, only dimensions whose ID without
                                                                    ' "(*)" and index equals the group's key are added.
                                                                    If next_id = loopItem.Key Then
                                                                        If (Pcd.Cmd.Count > 1) Then
                                                                            With PcdDimCmd(x)
                                                                                .ID = GetID(.ID, n + 1)
                                                                                .Feat1 = GetFeat(.Feat1)
                                                                                .Feat2 = GetFeat(.Feat2)
                                                                                .Feat3 = GetFeat(.Feat3)
                                                                            End With
                                                                        End If
                                                                        PcdDimCmd(x).Skipped = Is_Skipped(PcdDimCmd(x), n + 1, True)
                                                                        AddPcdDimensions(PcdDimCmd(x), x)
                                                                    End If
                                                                End If
                                                            Next
                                                        Else
                                                            Exit For
                                                        End If

                                                End Select
                                            Next
                                        Case Else
                                            ' A plain command is read for item n + 1, the current
                                            ' pass, and suffixed like in AddCmdOffline when it has
                                            ' more than one item.
                                            PcdDimCmd = PcdDimPar.DimensionCommand(WorkingPath, Pcd.Cmd.Item(n + 1), , "DIMENSIONS180464", "GEOTOL010321")
                                            If Not PcdDimCmd Is Nothing Then
                                                For x = 0 To PcdDimCmd.Count - 1
                                                    If Not PcdDimCmd.Item(x) Is Nothing Then
                                                        If (Pcd.Cmd.Count > 1) Then
                                                            With PcdDimCmd(x)
                                                                .ID = GetID(.ID, n + 1)
                                                                .Feat1 = GetFeat(.Feat1)
                                                                .Feat2 = GetFeat(.Feat2)
                                                                .Feat3 = GetFeat(.Feat3)
                                                            End With
                                                        End If
                                                        AddPcdDimensions(PcdDimCmd(x), x)
                                                    End If
                                                Next
                                            End If

                                    End Select


                                End If
                                Dim capLst = CharacteristicsEx.Where(Function(x) x.ID = indexStr Or x.ID = loopItem.Key Or x.ID = indexStrDefault).ToList()
                                If capLst.Count > 0 Then
                                    For Each item In capLst
                                        If Not item.Skipped Then
                                            item.Skipped = IsSkipped(item)
                                        End If
                                        ' Numbers continue from the current length of ca, so
                                        ' DimNumber is the characteristic's 1-based position in
                                        ' ca.
                                        item.DimNumber = myDimensions(0).ca.Count() + 1
                                        myDimensions(0).ca.Add(item)
                                    Next
                                End If
                            End With

                        Next
                    Next
                Next
            End If

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes "(*)" and bracketed indices, for example "DIM1(*)[2]" gives "DIM1".
    ''' </summary>
    Private Function GetNextId(id As String) As String
        Return If(id Is Nothing, Nothing, System.Text.RegularExpressions.Regex.Replace(id.Replace("(*)", ""), "\[[^\\s]*\]", ""))
    End Function


#End Region
    ''' <summary>
    ''' Returns True if the characteristic is already skipped, or if any of its feature or datum
    ''' names maps through DatumList to a skipped command.
    ''' </summary>
    Private Function IsSkippedEx(characteristic As ClsCharacteristics) As Boolean
        Try
            Select Case True
                Case characteristic.Skipped
                    Return True
            End Select
            Dim lst As List(Of String) = (New List(Of String) From {
             characteristic.Feat1,
             characteristic.Feat2,
             characteristic.Feat3,
             characteristic.Datum1,
             characteristic.Datum2,
             characteristic.Datum3
            }).Where(Function(x) Not String.IsNullOrEmpty(x)).ToList()

            For Each cap In lst
                ' Names are normalised in the same way as GetNextId so they can be looked up in
                ' DatumList.
                cap = cap?.Replace("(*)", "")
                cap = GetFeat(cap)
                If myDimensions(0).DatumList.Keys.Contains(cap) Then
                    Dim idx = myDimensions(0).DatumList.Item(cap)
                    Try
                        If Pcd.Cmds?.Item(idx)?.Skipped Then
                            Return True
                        End If
                    Catch
                        Continue For
                    End Try
                End If
            Next
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Decides the skip state for loop pass n: the dimension itself, its command at position n, and
    ''' the n-th item of each referenced feature and datum command are all checked.
    ''' </summary>
    Public Function Is_Skipped(dimId As Engine_PCDLRN.ClassDimension, n As Integer, isLoop As Boolean) As Boolean
        Try
            If dimId Is Nothing Then Return False
            If dimId.Skipped Or Not dimId.Marked Then
                Return True
            End If
            ' n is used directly as the index into Pcd.Cmds here.
            If Pcd.Cmds?.Item(n)?.Skipped Then
                Return True
            End If
            With dimId
                Dim lst As New List(Of String)
                lst.Add(.Feat1)
                lst.Add(.Feat2)
                lst.Add(.Feat3)
                Dim f_lst = lst.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList()
                For Each cap In f_lst
                    cap = cap?.Replace("(*)", "")
                    cap = GetFeat(cap)
                    ' Each feature is looked up by name in Pcd.Cmds and its item n is checked; a
                    ' skipped or unmarked item skips the dimension.
                    If Pcd.Cmds?.Item(cap)?.Item(n)?.Skipped Or Not Pcd.Cmds?.Item(cap)?.Item(n)?.Marked Then
                        Return True
                    End If
                Next
                Dim l As New List(Of String)
                l.Add(.Datum1)
                l.Add(.Datum2)
                l.Add(.Datum3)
                Dim d_list = l.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList()
                Dim d_idx As String
                For Each cap In d_list
                    cap = cap?.Replace("(*)", "")
                    cap = GetFeat(cap)
                    ' Datums are found through DatumList, which maps a datum name to its command
                    ' index; names not in that list are ignored.
                    If myDimensions(0).DatumList.Keys.Contains(cap) Then
                        d_idx = myDimensions(0).DatumList.Item(cap)
                        If Pcd.Cmds?.Item(d_idx)?.Item(n)?.Skipped Or Not Pcd.Cmds?.Item(d_idx)?.Item(n)?.Marked Then
                            Return True
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
        ' False is also returned after an exception, once it has been logged.
        Return False
    End Function

End Module
