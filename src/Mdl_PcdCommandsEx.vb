Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Engine_PCDLRN
Module Mdl_PcdCommandsEx

    ''' <summary>
    ''' Working list of characteristics read from the inspection program. PrepareTmpDimList replaces
    ''' it with an empty list. SortedDimensions and ComparedPcdCommands copy it before they reorder,
    ''' and CheckItem reads its last entry after adding a dimension.
    ''' </summary>
    Public CharacteristicsEx As BindingList(Of Characteristic)

    ''' <summary>
    ''' Ordered sections of the program in command order. Each section holds the IDs found outside a
    ''' loop, mapped to their command position, plus the loop that belongs to that stretch. The sort
    ''' and compare passes walk these sections in order.
    ''' </summary>
    Private cmdSections As List(Of ClsDimSection)
    ''' <summary>
    ''' Top-level loops in the order they are met. A loop opened while another non-default loop is
    ''' still open goes into that loop's SubLoop list instead. The last entry is the one
    ''' AddToTmpList and CheckLoop work on.
    ''' </summary>
    Private looping As List(Of ClsLoop)
    ''' <summary>
    ''' Debug lines for the current sort or compare run. Both runs recreate it, and
    ''' ChangeCharacteristicProperties appends one line per placed characteristic.
    ''' </summary>
    Private logList As List(Of String)
    ''' <summary>
    ''' IDs whose loop index RemoveLoop stripped, written to NotInLoop.txt at the end of a run. The
    ''' first call to RemoveLoop also writes a header block. SortedDimensions or ComparedPcdCommands
    ''' must create it before RemoveLoop runs.
    ''' </summary>
    Private notInLoop As List(Of String)

    ''' <summary>
    ''' Must run before AddToTmpList, CheckLoop or AddCmdOffline, because those read looping.Last
    ''' and cmdSections.Last without creating the lists.
    ''' </summary>
    Public Sub PrepareTmpDimList()
        CharacteristicsEx = New BindingList(Of Characteristic)
        cmdSections = New List(Of ClsDimSection)
        looping = New List(Of ClsLoop)
    End Sub

    ''' <summary>
    ''' Single forward pass over every program command. Dimension-like commands are placed into
    ''' sections and loops, and loop-control commands open or close loops. Because both happen in
    ''' command order, each dimension lands in whichever loop is open at that point.
    ''' </summary>
    Public Sub GetTmpListOnline()
        Try
            PrepareTmpDimList()

            ' PC-DMIS command collections are 1-based, so the loop below runs from 1 to Count.
            Dim cmmds As PCDLRN.Commands = Pcd.Part.Commands
            If cmmds IsNot Nothing Then
                For c As Integer = 1 To cmmds.Count
                    Dim cmmd As PCDLRN.Command = cmmds.Item(c)

                    If cmmd Is Nothing Then Continue For

                    Dim cmdType As Integer = cmmd.Type
                    ' Select Case True takes the first case that holds, so a part header is never
                    ' also treated as a dimension.
                    Select Case True
                        Case cmdType = PCDLRN.OBTYPE.PART_HEADER
                            ' Positive reporting is read from the header only when the internal
                            ' setting is off. Otherwise PosReporting is left untouched.
                            If Not AppSettings.PCDMIS.InternalPositiveReporting Then PosReporting = PcdPositiveReporting(cmmd)
                        Case cmmd.IsDimension, cmmd.IsFCFCommand,
                             cmdType = PCDLRN.OBTYPE.DATDEF_COMMAND, cmdType = PCDLRN.OBTYPE.GAGE_FEATURE
                            ' c is the command's 1-based position. It is stored against the ID so
                            ' CheckItem can later reopen the same command.
                            AddToTmpList(cmmd, c)
                        Case cmdType = PCDLRN.OBTYPE.LOOP_START, cmdType = PCDLRN.OBTYPE.LOOP_END,
                             cmdType = PCDLRN.OBTYPE.GOTO_COMMAND, cmdType = PCDLRN.OBTYPE.IF_GOTO_COMMAND
                            ' Loop starts, loop ends and the two GOTO forms are the only commands
                            ' that change the loop structure.
                            CheckLoop(cmmd)
                    End Select
                Next
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "GetTmpListOnline", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Offline path for one command. The command's ID is placed into the section/loop structure
    ''' first, then each of its items is expanded into dimensions, so PrepareTmpDimList must already
    ''' have run.
    ''' </summary>
    Public Sub AddCmdOffline(cmmd As PCDLRN.Command, index As Integer)
        Try
            AddToTmpList(cmmd, index)
            ' Items of a command are 1-based. When a command has several items, each item is one
            ' loop pass, and i becomes that pass's loop index.
            For i As Integer = 1 To cmmd.Count
                PcdDimCmd = GetCmdFromDll(cmmd.Item(i))
                If PcdDimCmd Is Nothing Then Continue For
                For n = 0 To PcdDimCmd.Count - 1
                    Dim dim_n As ClassDimension = PcdDimCmd(n)
                    If dim_n Is Nothing Then Continue For
                    Dim id As String = dim_n.ID
                    ' For an unmarked dimension, a "(*)" marker and any bracketed index are
                    ' removed, for example "DIM2[1]" becomes "DIM2". Marked dimensions keep their
                    ' ID as delivered.
                    If (Not dim_n.Marked) AndAlso id.EndsWith("]") Then dim_n.ID = Regex.Replace(id, "\([*]\)|\[[^\s\]]*\]", "")
                    ' Re-indexes by item number only when the command has more than one item. For
                    ' example, item 2 of a three-item command turns "DIM2" into "DIM2[2]", while a
                    ' single-item command keeps the bare ID.
                    If cmmd.Count > 1 Then dim_n.ID = GetID(dim_n.ID, i)
                    ' i is passed as the item number, so IsSkippedEx checks the same pass of the
                    ' referenced features and datums.
                    dim_n.Skipped = IsSkippedEx(dim_n, i) 'Detect which dimension has been skipped.
                    Call AddPcdDimensions(dim_n, n, True, False)
                Next
            Next
        Catch ex As Exception
            ex.WriteErrorMessage(True, "AddCmdOffline", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Online path: every dimension the command yields is added unchanged. No loop index or skip
    ''' state is set here.
    ''' </summary>
    Public Sub AddCmdOnline(cmmd As PCDLRN.Command)
        Try
            PcdDimCmd = GetCmdFromDll(cmmd)
            If PcdDimCmd Is Nothing Then Exit Sub
            For n = 0 To PcdDimCmd.Count - 1
                AddPcdDimensions(PcdDimCmd(n), n, True, True)
            Next
        Catch ex As Exception
            ex.WriteErrorMessage(True, "AddCmdOnline", MessageBoxIcon.Error)
        End Try
    End Sub

    'Identify loops; # assign a group for those dimensions in a loop
    Public Sub CheckLoop(cmmd As PCDLRN.Command)
        ' Open/close rules used below: LOOP_START opens a counted loop. An IF_GOTO in mode 1 opens
        ' a While loop, and a GOTO in mode 1 closes it. A GOTO in mode 2 opens a DoUntil loop, and
        ' an IF_GOTO in mode 2 closes it. A loop opened while the last top-level loop is
        ' non-default and still open becomes a sub-loop of it.
        Try
            Dim subLoop As ClsLoop = Nothing

            Select Case cmmd.Type
                Case PCDLRN.OBTYPE.LOOP_START
                    ' Any default-type top-level loop is closed here whether or not a LOOP_END was
                    ' seen. A LOOP_START inside an open counted loop therefore starts a new
                    ' top-level loop rather than a sub-loop.
                    If looping.Count > 0 AndAlso looping.Last.Type = LoopType.Default Then
                        'Mark (Loop_Start command) the Previous loop is ended
                        looping.Last.End = True
                    End If
                    ' The loop variable expression serves as the loop ID, and the start and end
                    ' numbers give the counted range used later by the sort and compare passes.
                    Dim id As String = cmmd(PCDLRN.ENUM_FIELD_TYPES.DEST_EXPR, 0).ToString
                    Dim startNo As Integer = CInt(cmmd(PCDLRN.ENUM_FIELD_TYPES.START_NUM, 0))
                    Dim endNo As Integer = CInt(cmmd(PCDLRN.ENUM_FIELD_TYPES.END_NUM, 0))
                    Dim skipList As New List(Of Integer)
                    ' Skip numbers are read from field index 1 upward until a zero entry. For
                    ' example, entries 2, 5, 0 give the skip list {2, 5}.
                    Dim k As Integer = 1
                    Do While CInt(cmmd(PCDLRN.ENUM_FIELD_TYPES.SKIP_NUM, k)) <> 0
                        skipList.Add(CInt(cmmd(PCDLRN.ENUM_FIELD_TYPES.SKIP_NUM, k)))
                        k += 1
                    Loop

                    Dim loopItem As ClsLoop = GetLoop(id, LoopType.Default, startNo, endNo, skipList)
                    ' AndAlso is not involved here, so the loop becomes top-level when nothing is
                    ' recorded yet or the last top-level loop is closed. Only then does it get its
                    ' own section with InLoop set; a nested loop gets no section of its own.
                    If looping.Count <= 0 OrElse looping.Last.End Then
                        looping.Add(loopItem)
                        cmdSections.Add(New ClsDimSection() With {.Items = New Dictionary(Of String, Integer),
                                        .InLoop = True, .Loop = loopItem})
                    Else
                        ' Reached only when the last top-level loop is non-default and still open,
                        ' for example a counted loop inside a While loop.
                        looping.Last.SubLoop.Add(loopItem)
                    End If
                Case PCDLRN.OBTYPE.LOOP_END
                    ' An open sub-loop of the last top-level loop is closed first. Otherwise the
                    ' most recent default-type top-level loop is closed. With no match, nothing
                    ' changes.
                    If looping.Last.SubLoop.Count > 0 AndAlso looping.Last.SubLoop.Last.End = False Then
                        subLoop = looping.Last.SubLoop.Last
                    Else
                        ' LastOrDefault can return Nothing, which the next line guards against.
                        subLoop = looping.LastOrDefault(Function(x) x.Type = LoopType.Default)
                    End If
                    If subLoop IsNot Nothing Then subLoop.End = True
                Case PCDLRN.OBTYPE.GOTO_COMMAND
                    ' The mode field is read as text and only acted on when it parses as an
                    ' integer. Other modes fall through without effect.
                    Dim mode As String = cmmd.GetText(PCDLRN.ENUM_FIELD_TYPES.MODE_TYPE, 0)
                    If Integer.TryParse(mode, 0) Then
                        Select Case Integer.Parse(mode)
                            ' Mode 1 on a GOTO closes the innermost open While structure: an open
                            ' sub-loop if there is one, else the last While-type top-level loop.
                            Case 1
                                If looping.Last.SubLoop.Count > 0 AndAlso looping.Last.SubLoop.Last.End = False Then
                                    subLoop = looping.Last.SubLoop.Last
                                Else
                                    subLoop = looping.LastOrDefault(Function(x) x.Type = LoopType.While)
                                End If
                                If subLoop IsNot Nothing Then subLoop.End = True
                            ' Mode 2 on a GOTO opens a DoUntil loop. Its command UID becomes the
                            ' ID, and it gets StartNo 1 and EndNo 0. LoopEndNumber later derives
                            ' the end from the number of items in its first dimension command.
                            Case 2
                                If looping.Count > 0 AndAlso looping.Last.Type = LoopType.Default Then
                                    looping.Last.End = True 'Mark the Previous loop is ended
                                End If
                                'Do-Loop loop
                                'Add subLoopDoLoop loop into looping and cmdSections
                                Dim subLoopDoLoop As ClsLoop = GetLoop(cmmd(PCDLRN.ENUM_FIELD_TYPES.UID, 0).ToString,
                                                                 LoopType.DoUntil, 1, 0, New List(Of Integer))
                                ' The new loop is top-level when the list is empty or the last
                                ' loop is closed, which includes a default-type loop just marked
                                ' ended. Otherwise it becomes a sub-loop of the open loop.
                                If looping.Count <= 0 OrElse looping.Last.End Then
                                    looping.Add(subLoopDoLoop)
                                    cmdSections.Add(New ClsDimSection() With {.Items = New Dictionary(Of String, Integer), .InLoop = True, .Loop = subLoopDoLoop})
                                Else
                                    looping.Last.SubLoop.Add(subLoopDoLoop)
                                End If
                        End Select
                    End If
                Case PCDLRN.OBTYPE.IF_GOTO_COMMAND
                    ' Same text-to-integer mode handling as the GOTO branch. Unparsable modes are
                    ' ignored.
                    Dim mode As String = cmmd.GetText(PCDLRN.ENUM_FIELD_TYPES.MODE_TYPE, 0)
                    If Integer.TryParse(mode, 0) Then
                        Select Case Integer.Parse(mode)
                            ' Mode 1 on an IF_GOTO opens a While loop. It follows the same
                            ' placement rule as the DoUntil case, with EndNo left at 0 for
                            ' LoopEndNumber to resolve.
                            Case 1
                                If looping.Count > 0 AndAlso looping.Last.Type = LoopType.Default Then
                                    looping.Last.End = True 'Mark the Previous loop is ended
                                End If
                                'While-loop
                                'Add subLoopWhile into looping and cmdSections
                                Dim subLoopWhile As ClsLoop = GetLoop(cmmd(PCDLRN.ENUM_FIELD_TYPES.UID, 0).ToString,
                                                                 LoopType.While, 1, 0, New List(Of Integer))
                                If looping.Count <= 0 OrElse looping.Last.End Then
                                    looping.Add(subLoopWhile)
                                    cmdSections.Add(New ClsDimSection() With {.Items = New Dictionary(Of String, Integer),
                                                    .InLoop = True, .Loop = subLoopWhile})
                                Else
                                    looping.Last.SubLoop.Add(subLoopWhile)
                                End If
                            ' Mode 2 on an IF_GOTO closes an open sub-loop, or else the last
                            ' DoUntil top-level loop.
                            Case 2
                                If looping.Last.SubLoop.Count > 0 AndAlso looping.Last.SubLoop.Last.End = False Then
                                    subLoop = looping.Last.SubLoop.Last
                                Else
                                    subLoop = looping.LastOrDefault(Function(x) x.Type = LoopType.DoUntil)
                                End If
                                If subLoop IsNot Nothing Then subLoop.End = True
                        End Select
                    End If
            End Select
        Catch ex As Exception
            ex.WriteErrorMessage(True, "CheckLoop", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Every loop built here starts with Start set, End clear and empty Items and SubLoop
    ''' collections. AddToTmpList relies on these flags and collections to decide where IDs go.
    ''' </summary>
    Private Function GetLoop(lpID As String, lpType As LoopType, startNo As Integer, endNo As Integer,
                             skipNo As List(Of Integer)) As ClsLoop
        Try
            Return New ClsLoop() With {.ID = lpID, .Type = lpType, .Start = True, .StartNo = startNo, .EndNo = endNo,
                    .SkipNo = skipNo, .Items = New Dictionary(Of String, Integer), .SubLoop = New List(Of ClsLoop)}
        Catch ex As Exception
            ex.WriteErrorMessage(True, "GetLoop", MessageBoxIcon.Error)
        End Try
        ' Reached only after an exception; the returned loop has none of its collections created.
        Return New ClsLoop
    End Function

    ''' <summary>
    ''' Places one command ID into the current structure with its command position. It goes to an
    ''' open sub-loop, to the open loop itself, to a new section after a closed loop, or to the
    ''' section's plain list. Dictionary.Add rejects an ID already present in the same target; the
    ''' catch then reports it and the ID is not stored twice.
    ''' </summary>
    Private Sub AddToTmpList(cmmd As PCDLRN.Command, index As Integer)
        Try
            ' Commands without an ID cannot be matched later, so they are dropped.
            If String.IsNullOrWhiteSpace(cmmd.ID) Then Exit Sub
            Select Case True
                ' Datum definitions, and constructed features that match either type test, leave
                ' without being recorded.
                Case cmmd.Type = PCDLRN.OBTYPE.DATDEF_COMMAND,
                     cmmd.IsConstructedFeature And Not cmmd.Type = CType(2117, PCDLRN.OBTYPE),
                     cmmd.IsConstructedFeature And Not cmmd.Type = PCDLRN.OBTYPE.GAGE_FEATURE
                    Exit Sub
            End Select

            Dim count As Integer = cmmd.Count
            ' AndAlso binds first, so a placeholder loop is added when there is none or the last
            ' one is both started and ended. Dimensions after a closed loop then have a fresh
            ' container.
            If looping.Count <= 0 OrElse looping.Last.Start AndAlso looping.Last.End Then
                looping.Add(New ClsLoop() With {.Start = True, .Items = New Dictionary(Of String, Integer),
                                                .SkipNo = New List(Of Integer), .SubLoop = New List(Of ClsLoop)})
            End If
            ' A new section starts when the current section's loop is closed. For example, a
            ' dimension after LOOP_END opens the section that follows the loop.
            If cmdSections.Count <= 0 OrElse cmdSections.Last.Loop.Start AndAlso cmdSections.Last.Loop.End Then
                cmdSections.Add(New ClsDimSection() With {.Items = New Dictionary(Of String, Integer),
                                                          .Loop = looping.Last,
                                                          .InLoop = looping.Last.Type <> LoopType.Default})
            End If
            Dim section As ClsDimSection = cmdSections.Last
            Dim cLoop As ClsLoop = cmdSections.Last.Loop
            ' Sections created by CheckLoop for a new top-level loop have InLoop set, so their IDs
            ' are routed into the loop or its sub-loops rather than into the section.
            If section.InLoop Then
                If cLoop.SubLoop?.Count > 0 Then
                    Select Case True
                        ' An open sub-loop takes the ID, so dimensions between a nested start and
                        ' end are repeated per sub-loop pass later.
                        Case cLoop.SubLoop.Last.Start AndAlso Not cLoop.SubLoop.Last.End
                            cLoop.SubLoop.Last.Items.Add(cmmd.ID, index)
                        ' The sub-loop is closed. If the parent is still open the ID belongs to
                        ' the parent after the sub-loop; if the parent is closed too, a new
                        ' section seeded with this ID starts after it.
                        Case cLoop.SubLoop?.Last.Start AndAlso cLoop.SubLoop?.Last.End
                            If cLoop.Start AndAlso Not cLoop.End Then
                                cLoop.Items.Add(cmmd.ID, index)
                            ElseIf cLoop.Start AndAlso cLoop.End Then
                                'Loop with sub-loop
                                cmdSections.Add(New ClsDimSection() With {.Items = New Dictionary(Of String, Integer) From {{cmmd.ID, index}},
                                                                          .Loop = looping.Last})
                            Else
                                section.Items.Add(cmmd.ID, index)
                            End If
                        Case Else
                            section.Items.Add(cmmd.ID, index)
                    End Select
                Else
                    ' Loop without sub-loops: an open loop collects the ID. A closed loop causes a
                    ' new section that starts with this ID and is tied to the last top-level loop.
                    Select Case True
                        Case cLoop.Start AndAlso Not cLoop.End
                            cLoop.Items.Add(cmmd.ID, index)
                        Case cLoop.Start AndAlso cLoop.End
                            'Loop without sub-loop
                            cmdSections.Add(New ClsDimSection() With {.Items = New Dictionary(Of String, Integer) From {{cmmd.ID, index}},
                                                                      .Loop = looping.Last})
                        Case Else
                            section.Items.Add(cmmd.ID, index)
                    End Select
                End If
            Else
                section.Items.Add(cmmd.ID, index)
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "AddToTmpList", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces any existing index with the given one. For example, "DIM3[2]" with loopIndex 4
    ''' gives "DIM3[4]". A loopIndex of 0 or less becomes 1, and isInLoop False returns the ID
    ''' unchanged.
    ''' </summary>
    Private Function GetID(dimID As String, loopIndex As Integer, Optional isInLoop As Boolean = True) As String
        If isInLoop Then
            If loopIndex <= 0 Then loopIndex = 1
            Dim lpID As String = Regex.Replace(dimID, "\([*]\)|\[[^\s\]]*\]", "")
            Return $"{lpID}[{loopIndex}]"
        Else
            Return dimID
        End If
    End Function

    ''' <summary>
    ''' Every datum in the first report's DatumList is added to InvalidFeat under its datum key when
    ''' its command is skipped or unmarked. A command that cannot be found yields Nothing in both
    ''' tests, which If treats as False, so it is not added. Keys already present are not added
    ''' twice.
    ''' </summary>
    Private Sub ExtendInvalidList()
        Try
            If Pcd.Cmds IsNot Nothing Then
                For Each dim0 As KeyValuePair(Of String, String) In AllDimensions(0).DatumList
                    If Pcd.Cmds.Item(dim0.Value)?.Skipped = True OrElse Pcd.Cmds.Item(dim0.Value)?.Marked = False Then
                        If Not AllDimensions(0).InvalidFeat.Keys?.Contains(dim0.Key) Then
                            AllDimensions(0).InvalidFeat.Add(dim0.Key, dim0.Value)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ExtendInvalidList", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the final ordered list from CharacteristicsEx by walking cmdSections. Plain section
    ''' IDs come first, then each counted pass of the section's loop, and within each pass every
    ''' sub-loop's passes. Matched characteristics are moved from a working copy into the result, so
    ''' each one is placed at most once, and the copy's leftovers are logged as unassigned.
    ''' </summary>
    Public Function SortedDimensions(tssl As ToolStripStatusLabel) As BindingList(Of Characteristic)
        Dim dimensions As New BindingList(Of Characteristic)
        Try
            Dim logStart As Date = Now
            Dim vbTab = ChrW(9)
            ' A separate working copy, so removing placed entries does not alter
            ' CharacteristicsEx.
            Dim lowCharList As List(Of Characteristic) = New List(Of Characteristic)(CharacteristicsEx.ToList)
            logList = New List(Of String) From {}
            notInLoop = New List(Of String) From {}
            If Not AppSettings.Advanced.ShowProgress Then Call UpdateStatusLabel(LangString("Status_SortDimensions", False), tssl, False)
            ' Runs before the sort so IsSkipped in ChangeCharacteristicProperties can see the
            ' extended invalid list.
            Call ExtendInvalidList() 'Append the PCD invalid list
            If DebugMode Then
                logList.Add("Begin sorting ---")
                logList.Add($"Start time = {logStart.ToLongTimeString}")
                logList.Add($"Total Characteristics count = {CharacteristicsEx.Count}")
            End If
            For Each sct As ClsDimSection In cmdSections
                If DebugMode Then logList.Add($"{cmdSections.IndexOf(sct) + 1})- Section in loop = {sct.InLoop}; Section Dimensions count = {sct.Items.Count}")

                'Part 1. Process dimensions no. 1 - 15 before entering a loop.
                If sct.Items.Count > 0 Then
                    For Each kvp As KeyValuePair(Of String, Integer) In sct.Items
                        ' Exact ID match first. A dimension reported several times (for example
                        ' once per axis) yields several entries, all placed in sequence.
                        Dim items1 = lowCharList.Where(Function(x) x.ID.Equals(kvp.Key)).ToList
                        'Find a dimension with loop index like [1], [1,0]
                        If items1.Count <= 0 AndAlso Not sct.InLoop Then
                            ' Outside loops only: falls back to the part before "[", so key "DIM7"
                            ' also matches "DIM7[1]" or "DIM7[1,2]". RemoveLoop then strips that
                            ' index and records the ID in notInLoop.
                            items1 = lowCharList.Where(Function(x) x.ID.Split("[")(0).Equals(kvp.Key)).ToList
                        End If
                        If items1.Count > 0 Then
                            ' The per-ID item counter restarts at 1 for each key.
                            ' ChangeCharacteristicProperties stores it and advances it per entry.
                            Dim_ItemCounter = 1
                            For Each char1 In items1
                                If sct.InLoop = False Then RemoveLoop(char1)
                                Dim logInfo As Dictionary(Of String, Boolean) = If(DebugMode, New Dictionary(Of String, Boolean) From {{"Sort", False}}, Nothing)
                                ' DimNumber is the 1-based position in the result, taken before
                                ' the Add so the first entry gets 1.
                                Call ChangeCharacteristicProperties(char1, dimensions.Count + 1, logInfo)
                                dimensions.Add(char1)
                                lowCharList.Remove(char1)
                            Next
                        End If
                    Next
                End If

                'Part 2. Process loops
                If sct.Loop.Items?.Count > 0 Then
                    ' While and DoUntil loops carry EndNo 0 from CheckLoop. The resolved value is
                    ' written back into the loop, so later runs reuse it.
                    If sct.Loop.EndNo <= 0 Then sct.Loop.EndNo = LoopEndNumber(sct.Loop, Nothing)
                    If DebugMode Then logList.Add($"{vbTab} - Loop type = {sct.Loop.Type}; ID = {sct.Loop.ID}; Start = {sct.Loop.StartNo}; End = {sct.Loop.EndNo}; Dimensions count = {sct.Loop.Items.Count}")
                    ' Counted passes in order, skipping listed numbers. For example, StartNo 1,
                    ' EndNo 3 and SkipNo {2} look for "DIM1", "DIM1[1]" and "DIM1[3]" for key
                    ' "DIM1".
                    For lpN As Integer = sct.Loop.StartNo To sct.Loop.EndNo
                        If sct.Loop.SkipNo?.Contains(lpN) Then Continue For
                        For Each kvp As KeyValuePair(Of String, Integer) In sct.Loop.Items
                            ' The bare key only matches until its entries are removed, so in
                            ' practice it fills the first pass.
                            Dim items2 As Characteristic() = lowCharList.Where(Function(x) x.ID = kvp.Key Or
                                                                                       x.ID = $"{kvp.Key}[{lpN}]" Or
                                                                                       x.ID = $"{kvp.Key}[{lpN}](*)").ToArray
                            If items2.Length > 0 Then
                                Dim_ItemCounter = 1
                                For Each char2 In items2
                                    Dim logInfo As Dictionary(Of String, Boolean) = If(DebugMode, New Dictionary(Of String, Boolean) From {{"Sort", False}}, Nothing)
                                    Call ChangeCharacteristicProperties(char2, dimensions.Count + 1, logInfo)
                                    dimensions.Add(char2)
                                    lowCharList.Remove(char2)
                                Next
                            End If
                        Next
                        'Part 3 . Process Sub- loop. 
                        If sct.Loop.SubLoop.Count > 0 Then
                            ' Sub-loops are expanded once inside every parent pass, so their
                            ' dimensions interleave with the parent's per pass.
                            For Each sLoop As ClsLoop In sct.Loop.SubLoop
                                If sLoop.Items.Count > 0 Then
                                    If sLoop.EndNo <= 0 Then sLoop.EndNo = LoopEndNumber(sLoop, sct.Loop)
                                    If DebugMode Then logList.Add($"{vbTab}   - Subloop type = {sLoop.Type}; ID = {sLoop.ID}; Start = {sLoop.StartNo}; End = {sLoop.EndNo}; Dimensions count = {sLoop.Items.Count}")
                                    For lpSublpN As Integer = sLoop.StartNo To sLoop.EndNo
                                        If sLoop.SkipNo?.Contains(lpSublpN) Then Continue For
                                        ' UsedCounter lives on the loop object and is not reset
                                        ' here, so it keeps counting across all parent passes.
                                        ' With parent 1..2 and sub 1..2 it takes the values 1, 2,
                                        ' 3, 4.
                                        sLoop.UsedCounter += 1
                                        For Each kvpSub As KeyValuePair(Of String, Integer) In sLoop.Items
                                            Dim lpParentN As Integer = lpN
                                            Dim loopNumber As String = $"[{sLoop.UsedCounter}]"
                                            Dim loopNumberLength As String = $"[{sLoop.UsedCounter}](*)"
                                            ' First tries a single running index such as "X[3]".
                                            Dim items3 As Characteristic() = lowCharList.Where(Function(x) x.ID = kvpSub.Key Or
                                                                                                        x.ID = $"{kvpSub.Key}{loopNumber}" Or
                                                                                                        x.ID = $"{kvpSub.Key}{loopNumberLength}").ToArray
                                            ' Falls back to a two-part index built from the sub
                                            ' pass and the running counter, for example "X[1,3]".
                                            If items3.Count <= 0 Then
                                                lpParentN = sLoop.UsedCounter
                                                loopNumber = $"[{lpSublpN},{lpParentN}]"
                                                loopNumberLength = $"[{lpSublpN},{lpParentN}](*)"
                                                items3 = lowCharList.Where(Function(x) x.ID = kvpSub.Key Or
                                                                                       x.ID = $"{kvpSub.Key}{loopNumber}" Or
                                                                                       x.ID = $"{kvpSub.Key}{loopNumberLength}").ToArray
                                            End If
                                            If items3.Length > 0 Then
                                                Dim_ItemCounter = 1
                                                For Each char3 In items3
                                                    ' lpParentN is the parent pass number when the
                                                    ' single-index lookup succeeded, else the running
                                                    ' counter. With parent 1..2 and sub 1..2 and first
                                                    ' lookups succeeding, the IDs become [1,1], [2,1],
                                                    ' [1,2], [2,2].
                                                    Dim newLoopNumber As String = $"{lpSublpN},{lpParentN}"
                                                    ChangeLoopNumber(char3, newLoopNumber)
                                                    Dim logInfo As Dictionary(Of String, Boolean) = If(DebugMode, New Dictionary(Of String, Boolean) From {{"Sort", False}}, Nothing)
                                                    Call ChangeCharacteristicProperties(char3, dimensions.Count + 1, logInfo)
                                                    dimensions.Add(char3)
                                                    lowCharList.Remove(char3)
                                                Next
                                            End If
                                        Next
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            ' Leftovers in lowCharList are characteristics no section or loop claimed. They are
            ' listed only in debug mode.
            If DebugMode AndAlso logList.Count > 0 Then
                If lowCharList.Count > 0 Then
                    logList.Add($" Unassigned dimensions count = {lowCharList.Count}")
                    logList.AddRange(lowCharList.Select(Function(x) $"  {x.ID}").ToList)
                End If
                Dim logStop = Now.Subtract(logStart)
                logList.Add($"Elapsed = {Math.Round(logStop.TotalMilliseconds, 0)} milliseconds ({Math.Round(logStop.TotalSeconds, 1)} seconds)")
                logList.Add("End sorting ---")
                WriteLogFile(logList, NameOf(SortedDimensions))
            End If
            ' Written in any mode whenever RemoveLoop stripped an index, under a new file name in
            ' WorkingPath.
            If notInLoop.Count > 0 Then
                WriteFileContent(NewFileName(IO.Path.Combine(WorkingPath, "NotInLoop.txt")), notInLoop, Nothing)
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "SortedDimensions", MessageBoxIcon.Error)
        End Try
        Return dimensions
    End Function

    ''' <summary>
    ''' Walks the same sections and loops as SortedDimensions, but each expected ID goes through
    ''' CheckItem. CheckItem adds missing dimensions from the program as skipped entries before
    ''' placing them. The result is the program's expected order, with gaps filled.
    ''' </summary>
    Public Function ComparedPcdCommands(tssl As ToolStripStatusLabel) As BindingList(Of Characteristic)
        Dim charOnline As New BindingList(Of Characteristic)
        Try
            Dim logStart As Date = Now
            Dim vbTab = ChrW(9)
            ' localList is kept only for its count in the log. compareList is consumed as entries
            ' are placed.
            Dim localList = CharacteristicsEx.ToList
            Dim compareList = CharacteristicsEx.ToList
            logList = New List(Of String) From {}
            notInLoop = New List(Of String) From {}
            If Not AppSettings.Advanced.ShowProgress Then Call UpdateStatusLabel(LangString("Status_CompareTwoLists", False), tssl, False)
            If cmdSections?.Count > 0 Then
                Call ExtendInvalidList() 'Append the PCD invalid list
                If DebugMode Then
                    logList.Add("Begin comparing two lists ---")
                    logList.Add($"Start time = {logStart.ToLongTimeString}")
                End If
                For Each sct As ClsDimSection In cmdSections
                    If DebugMode Then logList.Add($"{cmdSections.IndexOf(sct) + 1})- Section in loop = {sct.InLoop}; Section Dimensions count = {sct.Items.Count}")

                    'Part 1. Process dimensions no. 1 - 15 before entering a loop.
                    For Each kvp As KeyValuePair(Of String, Integer) In sct.Items
                        ' Zero-based item offset into the command at the key's recorded position.
                        ' Outside a loop the first item is read.
                        Dim itemNumber As Integer = 0
                        Call CheckItem(charOnline, compareList, kvp, itemNumber)
                    Next

                    'Part 2. Process loops
                    If sct.Loop.Items?.Count > 0 Then
                        ' Entries are renumbered only when the end had to be derived, which is the
                        ' While/DoUntil case where CheckLoop left EndNo at 0.
                        If sct.Loop.EndNo <= 0 Then
                            sct.Loop.EndNo = LoopEndNumber(sct.Loop, Nothing)
                            ' Number of passes, for example StartNo 1 and EndNo 4 give 4. It is
                            ' used as the upper bound of the renumbering.
                            Dim count As Integer = sct.Loop.EndNo - sct.Loop.StartNo + 1
                            Call ChangeItemsLoopNumber(sct.Loop, Nothing, compareList, count)
                        End If
                        If DebugMode Then logList.Add($"{vbTab} - Loop type = {sct.Loop.Type}; ID = {sct.Loop.ID}; Start = {sct.Loop.StartNo}; End = {sct.Loop.EndNo}; Dimensions count = {sct.Loop.Items.Count}")
                        For lpN As Integer = sct.Loop.StartNo To sct.Loop.EndNo
                            If sct.Loop.SkipNo?.Contains(lpN) Then Continue For
                            For Each kvp As KeyValuePair(Of String, Integer) In sct.Loop.Items
                                Dim itemNumber As Integer = lpN - 1
                                ' Index suffix for this pass, for example "[3]". CheckItem matches
                                ' key, key[3] and key[3](*).
                                Dim fromLoop As String = $"[{lpN}]"
                                Call CheckItem(charOnline, compareList, kvp, itemNumber, fromLoop)
                            Next
                            'Part 3 . Process Sub- loop. 
                            If sct.Loop.SubLoop.Count > 0 Then
                                For Each sLoop As ClsLoop In sct.Loop.SubLoop
                                    If sLoop.Items.Count > 0 Then
                                        ' Each sub-loop end is derived relative to the parent's
                                        ' passes, and its entries are renumbered with two-part
                                        ' indices before the lookup below.
                                        If sLoop.EndNo <= 0 Then
                                            sLoop.EndNo = LoopEndNumber(sLoop, sct.Loop)
                                            Dim count As Integer = sLoop.EndNo - sLoop.StartNo + 1
                                            Call ChangeItemsLoopNumber(sLoop, sct.Loop, compareList, count)
                                        End If
                                        If DebugMode Then logList.Add($"{vbTab}   - Subloop type = {sLoop.Type}; ID = {sLoop.ID}; Start = {sLoop.StartNo}; End = {sLoop.EndNo}; Dimensions count = {sLoop.Items.Count}")
                                        For lpSublpN As Integer = sLoop.StartNo To sLoop.EndNo
                                            If sLoop.SkipNo?.Contains(lpSublpN) Then Continue For

                                            sLoop.UsedCounter += 1
                                            For Each kvpSub As KeyValuePair(Of String, Integer) In sLoop.Items
                                                Dim itemNumber As Integer = sLoop.UsedCounter - 1
                                                ' Two-part index, sub pass first, for example
                                                ' "[2,1]" for sub pass 2 in parent pass 1.
                                                Dim fromLoop As String = $"[{lpSublpN},{lpN}]"
                                                Call CheckItem(charOnline, compareList, kvpSub,
                                                               itemNumber, fromLoop)
                                            Next
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
            ' Lines are only added in debug mode, so outside it this block writes nothing.
            If logList.Count > 0 Then
                If DebugMode Then
                    ' Inserted after the "Begin" and "Start time" lines, which debug mode always
                    ' adds first.
                    logList.Insert(2, $"Total Characteristics count = {charOnline.Count}")
                    If compareList.Count > 0 Then
                        logList.Add($" Unassigned dimensions count = {compareList.Count}")
                        logList.AddRange(compareList.Select(Function(x) $"  {x.ID}").ToList)
                    End If
                    logList.Add($" PC-DMIS Dimensions count = {localList.Count}")
                    logList.Add($" Calculated Dimensions count = {charOnline.Count}")
                    Dim logStop = Now.Subtract(logStart)
                    logList.Add($"Elapsed = {Math.Round(logStop.TotalMilliseconds, 0)} milliseconds ({Math.Round(logStop.TotalSeconds, 1)} seconds)")
                    logList.Add("End comparing two lists ---")
                End If
                WriteLogFile(logList, NameOf(ComparedPcdCommands))
            End If
            If notInLoop.Count > 0 Then
                WriteFileContent(NewFileName(IO.Path.Combine(WorkingPath, "NotInLoop.txt")), notInLoop, Nothing)
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ComparedPcdCommands", MessageBoxIcon.Error)
        End Try
        Return charOnline
    End Function

    ''' <summary>
    ''' Finds all entries for one expected ID in localList and moves them into characteristics in
    ''' order. If none is present, it reads the command at the recorded position and adds its
    ''' dimensions as skipped, so the final list shows them as not measured.
    ''' </summary>
    Private Sub CheckItem(ByRef characteristics As BindingList(Of Characteristic),
                          ByRef localList As List(Of Characteristic),
                          kvp As KeyValuePair(Of String, Integer),
                          i As Integer,
                          Optional loopID As String = Nothing)
        Try
            Dim inLoop As Boolean = False
            ' With no loopID this is just "(*)", which the index-removal search below uses.
            Dim loopNumberLength As String = $"{loopID}(*)"
            If characteristics.Count > 0 AndAlso kvp.Key.Equals(characteristics.Last.ID) Then Exit Sub '' Workaround remove duplication for NEW_FROM_EDIT/COPY

            If logList Is Nothing Then logList = New List(Of String)

            'Remove loop index 
            If loopID Is Nothing AndAlso kvp.Key.EndsWith("]") Then
                Dim cLoop = localList.FirstOrDefault(Function(x) x.ID = $"{kvp.Key}{loopID}" Or
                                                                 x.ID = $"{kvp.Key}{loopNumberLength}")
                If cLoop IsNot Nothing Then Call RemoveLoop(cLoop)
            End If

            ' inLoop here means "already present". When it is False, missing dimensions are added
            ' below, and the debug log marks them "added to list".
            If loopID IsNot Nothing Then
                inLoop = localList.Any(Function(x) x.ID = kvp.Key Or
                                                        x.ID = $"{kvp.Key}{loopID}" Or
                                                        x.ID = $"{kvp.Key}{loopNumberLength}")
            Else
                inLoop = localList.Any(Function(x) x.ID = kvp.Key)
            End If
            Dim commands As PCDLRN.Commands = Pcd.Part.Commands
            If Not inLoop AndAlso commands IsNot Nothing Then
                Dim isSubLoop As Boolean = False
                'We dont need to check duplication leter #################
                'Reading data fields 
                Dim loopIndex As Integer = kvp.Value
                Dim loopIdNo As Integer
                If loopID IsNot Nothing Then
                    ' Takes the first number inside the brackets. For example, "[3,2]" gives 3,
                    ' and a non-numeric part gives 1. Without a loopID it stays 0, which GetID
                    ' raises to 1.
                    Dim pattern As String = "(?<=\[).+?(?=\])"
                    Dim idxs() As String = Regex.Match(loopID, pattern, RegexOptions.None).ToString.Split(",")
                    Dim idx As String = idxs(0)
                    loopIdNo = If(Integer.TryParse(idx, 0), Integer.Parse(idx), 1)
                End If
                'Check if the dimensions is in a sub-loop
                Dim sCmmd As PCDLRN.Command = commands.Item(loopIndex)
                Select Case sCmmd.Type
                    Case 404, 1000, 1200
                        isSubLoop = True
                End Select
                If isSubLoop Then
                    PcdDimCmd = GetCmdFromDll(sCmmd.Item(i + 1))
                    Dim dimCount As Integer = 1
                    ' Walks the following commands one by one. It stops at an end type, at a
                    ' command that yields no dimension list, or after 15 passes.
                    Do
                        loopIndex += 1
                        sCmmd = commands.Item(loopIndex)
                        Select Case sCmmd.Type
                            Case 409, 1001, 1201
                                Exit Do
                        End Select
                        PcdDimCmd = GetCmdFromDll(sCmmd.Item(i + 1))
                        If PcdDimCmd Is Nothing Then Exit Do
                        For n = 0 To PcdDimCmd.Count - 1
                            Dim dim_n As ClassDimension = PcdDimCmd(n)
                            If dim_n Is Nothing Then Continue For
                            Dim id As String = Regex.Replace(dim_n.ID, "\([*]\)|\[[^\s\]]*\]", "")
                            ' Only dimensions whose ID without index and "(*)" equals the expected
                            ' key are added.
                            If id?.Equals(kvp.Key) Then
                                If sCmmd.Count > 1 Then dim_n.ID = GetID(dim_n.ID, loopIdNo)
                                dim_n.Skipped = True
                                Call AddPcdDimensions(dim_n, n, True, True)

                                ' Takes the last entry of CharacteristicsEx as the one just added,
                                ' so this relies on AddPcdDimensions having appended it there.
                                localList.Add(CharacteristicsEx.Last)
                            End If
                        Next
                        dimCount += 1
                    Loop While dimCount <= 15
                Else
                    ' Not a scan: every dimension of the command's item i+1 is added as skipped,
                    ' with no ID filter.
                    PcdDimCmd = GetCmdFromDll(sCmmd.Item(i + 1))
                    If PcdDimCmd IsNot Nothing Then
                        For n = 0 To PcdDimCmd.Count - 1
                            Dim dim_n As ClassDimension = PcdDimCmd(n)
                            If dim_n Is Nothing Then Continue For
                            If sCmmd.Count > 1 Then dim_n.ID = GetID(dim_n.ID, loopIdNo)
                            dim_n.Skipped = True
                            Call AddPcdDimensions(dim_n, n, True, True)

                            localList.Add(CharacteristicsEx.Last)
                        Next
                    End If
                End If
            End If
            ' Collected again after any additions, so freshly added skipped entries are placed in
            ' the same step.
            Dim lstCharacteristics As New List(Of Characteristic)
            If loopID IsNot Nothing Then
                lstCharacteristics = localList.Where(Function(x) x.ID = kvp.Key Or
                                                                   x.ID = $"{kvp.Key}{loopID}" Or
                                                                   x.ID = $"{kvp.Key}{loopNumberLength}").ToList
            Else
                lstCharacteristics = localList.Where(Function(x) x.ID = kvp.Key).ToList
            End If
            If lstCharacteristics.Count > 0 Then
                Dim_ItemCounter = 1
                For Each charItem In lstCharacteristics
                    Dim logInfo As Dictionary(Of String, Boolean) = If(DebugMode, New Dictionary(Of String, Boolean) From {{"Compare", inLoop}}, Nothing)
                    Call ChangeCharacteristicProperties(charItem, characteristics.Count + 1, logInfo)
                    characteristics.Add(charItem)
                    localList.Remove(charItem)
                Next
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "CheckItem", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Resolves a missing end number. Only While and DoUntil loops with items are derived: the
    ''' result is the number of items in the first dimension's command, divided by the parent's pass
    ''' count when there is a parent. Anything else keeps its EndNo, and the result is never below
    ''' 1.
    ''' </summary>
    Private Function LoopEndNumber(curLoop As ClsLoop, parentLoop As ClsLoop) As Integer
        Dim endNo As Integer = curLoop.EndNo
        Try
            If endNo <= 0 Then
                If curLoop.Type = LoopType.DoUntil OrElse curLoop.Type = LoopType.While Then
                    If curLoop.Items.Count > 0 Then 'Do-Until, while loop
                        ' curLoop.Items.Values(0) is a command position, so cCount is how many
                        ' items that command holds, one per pass.
                        Dim cCount As Integer = Pcd.Cmds.Item(curLoop.Items.Values(0)).Count
                        If parentLoop IsNot Nothing Then
                            Dim count As Integer = parentLoop.EndNo - parentLoop.StartNo + 1
                            ' For example, 6 items under a parent running 1..3 give 2 passes per
                            ' parent pass. CInt rounds halves to even, so 5 items over 2 passes
                            ' give 2.
                            endNo = CInt(cCount / count)
                        Else
                            endNo = cCount
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "LoopEndNumber", MessageBoxIcon.Error)
        End Try
        ' Guarantees at least one pass, so the For loops in the callers always run once.
        If endNo <= 0 Then endNo = 1
        Return endNo
    End Function

    ''' <summary>
    ''' n is the item (pass) number, used to check the same pass of the referenced features and
    ''' datums. Any test that cannot find its command counts as not skipped, because the
    ''' null-conditional results are Nothing and If treats Nothing as False.
    ''' </summary>
    Private Function IsSkippedEx(dimId As ClassDimension, n As Integer) As Boolean
        Try
            If dimId Is Nothing Then Return False
            ' A trailing "*" is taken as a not-measured marker, like Skipped or an unmarked
            ' dimension.
            If dimId.Skipped OrElse Not dimId.Marked OrElse dimId.ID.EndsWith("*") Then Return True
            If Pcd.Cmds IsNot Nothing Then
                If If(Pcd.Cmds.Item(dimId.ID)?.Skipped, False) Then Return True
                ' Up to three referenced features are checked, and empty entries are dropped.
                Dim fHeat As New List(Of String) From {dimId.Feat1, dimId.Feat2, dimId.Feat3}
                Dim fHeats() As String = fHeat.Where(Function(x) Not String.IsNullOrEmpty(x)).ToArray()
                For Each fHeatId As String In fHeats
                    Dim fId As String = fHeatId
                    fId = Regex.Replace(fId, "\([*]\)|\[[^\s\]]*\]", "")
                    'Control characteristic (,,) from Diameter, LS command #################
                    Dim suffix() As String = {" - MIN", " - MAX", " - LS"}
                    ' A reference such as "CIR1 - MAX" is reduced to "CIR1" so the feature command
                    ' itself is looked up. Only the first matching suffix is removed.
                    For Each sf In suffix
                        If fId.EndsWith(sf) Then fId = fId.Replace(sf, "") : Exit For
                    Next
                    Dim uId As Pcdlrn.Command = Pcd.Cmds.Item(fId)?.Item(n)
                    If uId?.Skipped OrElse uId?.Marked = False Then Return True
                Next
                '' Note Datum feature ################################################################
                Dim datums As New List(Of String) From {dimId.Datum1, dimId.Datum2, dimId.Datum3}
                Dim datumID() As String = datums.Where(Function(x) Not String.IsNullOrEmpty(x)).ToArray()
                For Each datId As String In datumID
                    Dim cId As String = datId
                    cId = Regex.Replace(cId, "\([*]\)|\[[^\s\]]*\]", "")
                    ' Datums are resolved through DatumList to their command ID. Datums not in the
                    ' list are ignored.
                    If AllDimensions(0).DatumList.Keys.Contains(cId) Then
                        Dim dId As String = AllDimensions(0).DatumList(cId)
                        Dim uId As Pcdlrn.Command = Pcd.Cmds.Item(dId)?.Item(n)
                        If uId?.Skipped OrElse uId?.Marked = False Then Return True
                    End If
                Next
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "IsSkippedEx", MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Gives the entries of a derived loop their loop numbers in order. Matches for each key are
    ''' grouped by AxLetter, and each group is numbered separately, so every axis gets the same
    ''' sequence. If a group holds fewer entries than numbers, indexing past its end raises an
    ''' exception that the catch reports, and the remaining keys are left unchanged.
    ''' </summary>
    Private Sub ChangeItemsLoopNumber(curLoop As ClsLoop, parentLoop As ClsLoop,
                                      localList As List(Of Characteristic), count As Integer)
        Try
            If count > 0 Then
                For Each kvp As KeyValuePair(Of String, Integer) In curLoop.Items
                    Dim items1() As Characteristic = localList.ToList.Where(Function(x) x.ID.Equals(kvp.Key) OrElse
                                                                                        x.ID.Split("[")(0).Equals(kvp.Key)).ToArray
                    Dim items2() As IGrouping(Of String, Characteristic) = items1.GroupBy(Function(x) x.AxLetter).ToArray
                    For Each gr As IGrouping(Of String, Characteristic) In items2
                        Dim i As Integer = 0
                        Dim crItems = gr.ToArray
                        ' With a parent, every non-skipped parent pass gets indices 1..count. For
                        ' example, count 2 and parent 1..2 give [1,1], [2,1], [1,2], [2,2].
                        If parentLoop IsNot Nothing Then
                            For lp_n As Integer = parentLoop.StartNo To parentLoop.EndNo
                                If Not parentLoop.SkipNo?.Contains(lp_n) Then
                                    For ln As Integer = curLoop.StartNo To count
                                        Dim newLoopNumber As String = $"{ln},{lp_n}"
                                        ChangeLoopNumber(crItems(i), newLoopNumber)
                                        i += 1
                                    Next
                                End If
                            Next
                        Else
                            ' Without a parent, skipped pass numbers are left out, so the next
                            ' entry takes the next unskipped number.
                            For ln As Integer = curLoop.StartNo To count
                                If Not curLoop.SkipNo?.Contains(ln) Then
                                    Dim newLoopNumber As String = $"{ln}"
                                    ChangeLoopNumber(crItems(i), newLoopNumber)
                                    i += 1
                                End If
                            Next
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ChangeItemsLoopNumber", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Strips "(*)" and any bracketed index from all three ID forms, and logs the stripped ID. IDs
    ''' not ending in "]" are left untouched and not logged.
    ''' </summary>
    Private Function RemoveLoop(ByRef c As Characteristic) As Characteristic
        Try
            If c.ID.EndsWith("]") Then
                c.ID = Regex.Replace(c.ID, "\([*]\)|\[[^\s\]]*\]", "")
                c.FullID = Regex.Replace(c.FullID, "\([*]\)|\[[^\s\]]*\]", "")
                c.DisplayID = Regex.Replace(c.DisplayID, "\([*]\)|\[[^\s\]]*\]", "")
                ' The header block is written only once per run, before the first ID.
                If notInLoop.Count <= 0 Then
                    notInLoop.Add($"  File name:  {AllDimensions(0).DFileName}")
                    notInLoop.Add($"  PART NAME:  {AllDimensions(0).DPartDescript}")
                    notInLoop.Add($"  REV NUMBER: {AllDimensions(0).DPartAmendment}")
                    notInLoop.Add($"  SER NUMBER: {AllDimensions(0).DPartNumber}")
                    notInLoop.Add($"// PC-DMIS dimensions where was not measured in loop but have loop index.{Environment.NewLine}// The loop index [n] was removed by the converter.")
                End If
                notInLoop.Add(c.ID)
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "RemoveLoop", MessageBoxIcon.Error)
        End Try
        Return c
    End Function

    ''' <summary>
    ''' Rewrites the loop index of the first dot-separated segment in ID, FullID and DisplayID. A
    ''' segment without an index first receives "[1]". For example, "DIM5.X" with "2,1" becomes
    ''' "DIM5[1].X" and then "DIM5[2,1].X".
    ''' </summary>
    Private Function ChangeLoopNumber(ByRef c As Characteristic, newLoop As String) As Characteristic
        Try
            Dim pattern As String = "(?<=\[).+?(?=\])"
            Dim ids() As String = c.ID.Split(".")
            If Not ids(0).EndsWith("]") Then ids(0) &= "[1]" 'Auto check [n] for Loop-dimension
            ids(0) = Regex.Replace(ids(0), pattern, newLoop)
            c.ID = String.Join(".", ids)

            ids = c.FullID.Split(".")
            If Not ids(0).EndsWith("]") Then ids(0) &= "[1]" 'Auto check [n] for Loop-dimension
            ids(0) = Regex.Replace(ids(0), pattern, newLoop)
            c.FullID = String.Join(".", ids)

            ids = c.DisplayID.Split(".")
            If Not ids(0).EndsWith("]") Then ids(0) &= "[1]" 'Auto check [n] for Loop-dimension
            ids(0) = Regex.Replace(ids(0), pattern, newLoop)
            c.DisplayID = String.Join(".", ids)
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ChangeLoopNumber", MessageBoxIcon.Error)
        End Try
        Return c
    End Function

    ''' <summary>
    ''' Gives a placed characteristic its skip state, result position and per-ID item counter, and
    ''' writes the debug log line. Dim_ItemCounter is module-wide, so callers reset it to 1 before
    ''' each ID's group.
    ''' </summary>
    Private Function ChangeCharacteristicProperties(ByRef c As Characteristic,
                                                    newDimNumber As Integer,
                                                    Optional dict As Dictionary(Of String, Boolean) = Nothing) As Characteristic
        Try
            ' The skip state is recomputed at placement, replacing whatever was set when the
            ' dimension was added.
            c.Skipped = IsSkipped(c, NameOf(ChangeCharacteristicProperties))
            c.DimNumber = newDimNumber
            c.DimItemCounter = Dim_ItemCounter
            c.Comm = GetComment(c)
            ' Skipped entries always get Quantity 4.
            If c.Skipped Then c.Quantity = 4
            Dim_ItemCounter += 1

            If DebugMode AndAlso dict IsNot Nothing Then
                Dim vbTab = ChrW(9)
                Dim pattern As String = "(?<=\[).+?(?=\])"
                Dim idx As String = Regex.Match(c.DisplayID, pattern, RegexOptions.None).ToString
                Dim addition As String = ""
                ' Debug indentation: an ID whose first bracket holds a comma gets five spaces,
                ' anything else three.
                If idx IsNot Nothing AndAlso idx.Contains(",") Then
                    addition = "     "
                ElseIf idx IsNot Nothing Then
                    addition = "   "
                End If
                Dim info = $"{vbTab}{addition}{c.FullID}"
                ' The first key tells the caller apart. Sort marks entries that are unmarked or
                ' skipped as not measured. Compare marks entries that CheckItem had to add.
                If dict.Keys(0).Equals("Sort") Then
                    Dim isValid As Boolean = c.Marked AndAlso Not c.Skipped
                    logList.Add(If(isValid, info, $"{info};{vbTab}not measured"))
                Else
                    logList.Add(If(dict.Values(0), $"{info}", $"{info};{vbTab}added to list"))
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "ChangeCharacteristicProperties", MessageBoxIcon.Error)
        End Try
        Return c
    End Function

End Module
