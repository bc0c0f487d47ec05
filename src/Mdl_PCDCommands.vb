Imports VelviLin.Mdl_Declarations
Imports VelviLin.Mdl_Extensions
Imports VelviLin.Mdl_PcdCommandsEx
Imports VelviLin.Mdl_PcdGeneral
Imports Engine_PCDLRN

Module Mdl_PcdCommands

    ''' <summary>
    ''' Handles one program command per call, routing it by kind into the shared collections
    ''' (dimensions, traces, comments, assignments) or into the stop flag. Select Case True takes
    ''' the first case whose condition holds, so command type 196 is tested before the dimension
    ''' checks, and a command matching several cases is handled only once.
    ''' </summary>
    Public Sub ReadPcdCommand(Cmmd As PCDLRN.Command, Optional extended As Boolean = False, Optional index As Integer = 0, Optional offline As Boolean = False)
        Try
            ' The system date and time are read whenever FirstPcdCmdReaded is still False, before
            ' the Nothing check.
            If Not FirstPcdCmdReaded Then
                GetSystemDateTime()
            End If
            If Cmmd Is Nothing Then Exit Sub

            Dim cmdType As Integer = CInt(Cmmd.Type)
            Select Case True
                Case cmdType = 196
                    ' The command is read for the positive-reporting setting only when the
                    ' internal setting is off. Otherwise PosReporting keeps its current value.
                    If Not AppSettings.PCDMIS.InternalPositiveReporting Then
                        PosReporting = PcdPositiveReporting(Cmmd)
                    End If
                Case Cmmd.IsDimension, Cmmd.IsConstructedFeature, Cmmd.IsFCFCommand, cmdType = 213, cmdType = 2119
                    ' In extended mode, the command is recorded through the offline or online
                    ' path, and the offline path also gets its index. Otherwise the parsed
                    ' dimension list is fetched, and each entry is added with its position in that
                    ' list.
                    If extended Then
                        AddInvalidFeat(Cmmd)
                        If offline Then
                            AddCmdOffline(Cmmd, index)
                        Else
                            AddCmdOnline(Cmmd)
                        End If
                    Else
                        ' PcdDimCmd is shared state and is overwritten on every dimension-like
                        ' command. A Nothing result skips both AddInvalidFeat and the dimension
                        ' additions.
                        PcdDimCmd = GetCmdFromDll(Cmmd)
                        If PcdDimCmd IsNot Nothing Then
                            AddInvalidFeat(Cmmd)
                            For i = 0 To PcdDimCmd.Count - 1
                                AddPcdDimensions(PcdDimCmd(i), i, False, True)
                            Next
                        End If
                    End If
                Case cmdType = 70, cmdType = 71, cmdType = 73, cmdType = 74
                    ' Loop markers are acted on only in extended offline reading. In every other
                    ' mode they are ignored.
                    If extended Then
                        If offline Then
                            CheckLoop(Cmmd)
                        End If
                    End If
                Case Cmmd.IsTraceField
                    PcdTraceFieldCmd = PcdDimPar.TraceFieldCommand(WorkingPath, Cmmd, -1, "TRACEFIELD180464")
                    ' Only marked trace fields count. A field named UCE, in any letter case,
                    ' raises the stop flag and returns without being stored in PcdTraces.
                    If PcdTraceFieldCmd IsNot Nothing AndAlso Cmmd.Marked Then
                        If PcdTraceFieldCmd.Name?.ToUpper = "UCE" Then
                            AppSettings.CloseInLoop = True
                            Exit Sub
                        Else
                            PcdTraces.Add(New ClsTrace With {.Name = PcdTraceFieldCmd.Name, .Value = PcdTraceFieldCmd.Value, .TraceID = PcdTraceFieldCmd.Name})
                        End If
                    End If
                Case Cmmd.IsComment
                    Dim commentCommand = Cmmd.CommentCommand
                    Select Case commentCommand.CommentType
                        Case Engine.CommentFormat.TEXT_COMMENT
                            ' Comment 
                            PcdComments = New List(Of String)
                            If Cmmd.GetNext?.IsDimension = True OrElse Cmmd.GetNext?.IsFCFCommand = True OrElse Cmmd.GetNext?.Type = PCDLRN.OBTYPE.ASME_TOLERANCE_COMMAND OrElse Cmmd.GetNext?.Type = PCDLRN.OBTYPE.ISO_TOLERANCE_COMMAND OrElse Cmmd.GetNext?.Type = PCDLRN.OBTYPE.ISO_SIZE_COMMAND OrElse Cmmd.GetNext?.Type = PCDLRN.OBTYPE.ASME_SIZE_COMMAND OrElse Cmmd.GetNext?.Type = PCDLRN.OBTYPE.THICKNESS_GAGE OrElse Cmmd.GetNext?.Type = PCDLRN.OBTYPE.GAGE_FEATURE Then
                                ' Line feeds are removed and the text is split on carriage
                                ' returns, so "A" CR LF "B" gives {"A", "B"}.
                                PcdComments.AddRange(commentCommand.Comment.Replace(vbLf, "").Split(vbCr))
                            End If
                        Case Engine.CommentFormat.EEK_COMMENT_CONFIGURATION
                            ' Using EEK Format 
                            Dim lines = commentCommand.Comment.Replace(vbLf, "").Split(vbCr)

                            ' A marked comment whose first line is EEK, in any letter case, raises
                            ' the same stop flag as a UCE trace field.
                            If lines IsNot Nothing AndAlso lines.Count > 0 AndAlso lines(0).ToUpper = "EEK" AndAlso Cmmd.Marked Then
                                ' reading eek comment to check if there is UCE 
                                AppSettings.CloseInLoop = True
                                Exit Sub
                            End If
                    End Select
                Case Cmmd.IsFlowControl
                    ' Double quotes are stripped from both sides of the expression. For example,
                    ' V1 and "OK" are stored as Name V1, Value OK.
                    Dim left = Cmmd.FlowControlCommand.GetLeftSideOfExpression().Replace("""", "")
                    Dim right = Cmmd.FlowControlCommand.GetRightSideOfExpression().Replace("""", "")
                    PcdAssignments.Add(New ClsAssignment With {.Name = left, .Value = right})
            End Select
        Catch ex As Exception
            ' Errors are reported but not rethrown, so a failing command adds nothing further and
            ' the caller moves on to the next one.
            WriteErrorMessage(ex, True, "ReadPcdCommand", MessageBoxIcon.Hand)
        End Try
    End Sub

    Public Function GetCmdFromDll(cmmd As PCDLRN.Command) As List(Of Engine_PCDLRN.ClassDimension)
        Try
            ' On an exception, the error is shown and Nothing is returned, which is why the caller
            ' checks the result before using it.
            Return PcdDimPar.DimensionCommand(WorkingPath, cmmd, -1, "DIMENSIONS180464", "GEOTOL010321")
        Catch ex As Exception
            WriteErrorMessage(ex, True, "GetCmdFromDll", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

    Public Function GetFeat(feat As String) As String
        If feat Is Nothing Then Return Nothing
        ' Removes bracketed parts that the pattern matches. For example, "PLN1[2]" becomes "PLN1".
        Return System.Text.RegularExpressions.Regex.Replace(feat, "\[[^\s\]]*\]", "")
    End Function

    Private Function GetNextId(id As String) As String
        If id Is Nothing Then Return Nothing
        ' Also removes a literal "(*)". For example, "CIR1(*)[3]" becomes "CIR1", the key form
        ' used for the DatumList lookup.
        Return System.Text.RegularExpressions.Regex.Replace(id, "\([*]\)|\[[^\s\]]*\]", "")
    End Function

    ''' <summary>
    ''' Returns True when the characteristic is skipped itself, or when any non-empty feature or
    ''' datum maps through AllDimensions(0).DatumList to a command whose Skipped value is True.
    ''' </summary>
    Private Function IsSkippedEx(characteristic As Characteristic) As Boolean
        Try
            Select Case characteristic.Skipped
                Case False
                    Dim features = New List(Of String) From {
                        characteristic.Feat1,
                        characteristic.Feat2,
                        characteristic.Feat3,
                        characteristic.Datum1,
                        characteristic.Datum2,
                        characteristic.Datum3
                    }.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList

                    For Each feature In features
                        Dim text = GetNextId(feature)
                        ' This needs at least one entry in AllDimensions. If there is none, the
                        ' outer handler reports the error and the function returns False.
                        If AllDimensions(0).DatumList.Keys.Contains(text) Then
                            Dim id = AllDimensions(0).DatumList(text)
                            Try
                                ' A Nothing result in the lookup chain counts as False here.
                                ' Lookup exceptions are swallowed, so the remaining features are
                                ' still checked.
                                If Pcd.Cmds?.Item(id)?.Skipped Then
                                    Return True
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                Case True
                    Return True
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, "IsSkippedEx", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

End Module
