' Processes one PCDLRN command at a time and copies what it finds into shared module state.
' Dimension, constructed, FCF, end-measured and thickness-gage commands are parsed through
' PcdDimPar and each result goes to AddPcdDimensions. Marked trace fields are appended to
' PcdTraces, and unrecognized comments that come just before a dimension or tolerance command fill
' PcdComments. A trace field named UCE, or a message comment whose first line is EEK, sets
' CloseInLoop and returns early.
Imports VelviLin.Mdl_Functions
Imports VelviLin.Mdl_PcdGeneral
Imports VelviLin.Mdl_Variables
Imports VelviLin.Mdl_TraceFields
Module Mdl_PcdCommands

    Sub ReadPcdCommand(ByVal Cmmd As PCDLRN.Command)
        Try
            ' This method never sets FirstPcdCmdReaded, so GetDateTime runs on every call until
            ' other code sets the flag.
            If FirstPcdCmdReaded = False Then GetDateTime()
            If Cmmd Is Nothing = False Then
                If Cmmd.IsDimension = True OrElse Cmmd.IsConstructedFeature = True OrElse Cmmd.IsFCFCommand = True OrElse Cmmd.Type = PCDLRN.OBTYPE.END_MEASURED_FEATURE OrElse Cmmd.Type = PCDLRN.OBTYPE.THICKNESS_GAGE Then
                    ' PcdDimCmd is shared and is overwritten by each dimension-type command.
                    PcdDimCmd = PcdDimPar.DimensionCommand(WorkingPath, Cmmd, -1, "DIMENSIONS180464", "GEOTOL010321")
                    If PcdDimCmd Is Nothing = False Then
                        AddInvalidFeat(Cmmd)
                        ' Each parsed entry is passed along with its index N.
                        For N As Integer = 0 To PcdDimCmd.Count - 1
                            If PcdDimCmd Is Nothing = False Then
                                AddPcdDimensions(PcdDimCmd(N), N, False, True)
                            End If
                        Next
                    End If
                Else
                    If Cmmd.IsTraceField Then
                        PcdTraceFieldCmd = PcdDimPar.TraceFieldCommand(WorkingPath, Cmmd, -1, "TRACEFIELD180464")
                        ' Only marked commands are recorded. A Nothing name does not equal "UCE",
                        ' so that field is still added.
                        If PcdTraceFieldCmd Is Nothing = False AndAlso Cmmd.Marked Then
                            If PcdTraceFieldCmd.Name?.ToUpper = "UCE" Then
                                CloseInLoop = True
                                Exit Sub
                            Else
                                PcdTraces.Add(New ClsTrace() With {
                                    .Name_ = PcdTraceFieldCmd.Name,
                                    .Value_ = PcdTraceFieldCmd.Value})
                            End If
                        End If
                    End If
                    If Cmmd.IsComment Then
                        Select Case Cmmd.CommentCommand.CommentType
                            Case PCDLRN.COMMENT_TYPE.UNRECOGNIZED
                                ' The list is replaced on every unrecognized comment, so only the
                                ' latest qualifying comment survives. It stays empty when the next
                                ' command is not a dimension, tolerance or gage type.
                                PcdComments = New List(Of String)
                                If Cmmd.GetNext?.IsDimension = True OrElse Cmmd.GetNext?.IsFCFCommand = True OrElse (Cmmd.GetNext?.Type = PCDLRN.OBTYPE.ASME_TOLERANCE_COMMAND) = True OrElse (Cmmd.GetNext?.Type = PCDLRN.OBTYPE.ISO_TOLERANCE_COMMAND) = True OrElse (Cmmd.GetNext?.Type = PCDLRN.OBTYPE.ISO_SIZE_COMMAND) = True OrElse (Cmmd.GetNext?.Type = PCDLRN.OBTYPE.ASME_SIZE_COMMAND) = True OrElse (Cmmd.GetNext?.Type = PCDLRN.OBTYPE.THICKNESS_GAGE) = True OrElse (Cmmd.GetNext?.Type = PCDLRN.OBTYPE.GAGE_FEATURE) = True Then
                                    ' Line feeds are dropped and the text is split on carriage
                                    ' returns, so "A" CR LF "B" becomes two entries.
                                    PcdComments.AddRange(Cmmd.CommentCommand.Comment.Replace(vbLf, "").Split(vbCr))
                                End If
                            Case PCDLRN.COMMENT_TYPE.MESSAGE
                                Dim Div As String() = Cmmd.CommentCommand.Comment.Replace(vbLf, "").Split(vbCr)
                                If Div IsNot Nothing AndAlso Div.Count > 0 Then
                                    ' Only the first line is checked, and the check ignores case.
                                    If Div(0).ToUpper = "EEK" Then
                                        CloseInLoop = True
                                        Exit Sub
                                    End If
                                End If
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure is reported here instead of reaching the caller.
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

End Module
