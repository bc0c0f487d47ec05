' Attaches to a running PCDLRN application through COM, checks that it is installed, running and
' at the same privilege level as this program, and reads the commands of its active part program
' into shared module-level lists. PcdImport drives the read: PcdMROpen sets Pcd.Part, then
' DllConnected resets every shared list and fills the header fields of myDimensions(0), and only
' then are the commands walked. AddPcdDimensions appends each characteristic and numbers runs of
' equal IDs through the shared Dim_ItemCounter. It asks IsSkipped whether a characteristic is
' inactive, and IsSkipped resolves datums through the DatumList that AddInvalidFeat fills, so
' these calls depend on order. Most failures are logged with WriteErrorMessage and turned into
' False.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Module Mdl_PcdGeneral

    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    'Returns the window handle of pcdlrn
    Public Function WindowPcd() As Integer
        ' Passing Nothing as the title makes FindWindow match on the window class alone; the
        ' result is 0 when no window of that class exists.
        Dim PCDClassname As String = "WilcoxAssociatesIncPC-DMISWndClass"
        Dim PCDTitle As String = Nothing
        Return FindWindow(PCDClassname, PCDTitle)
    End Function
    ''' <summary>
    ''' Check if a PcDmis version is registered on the system
    ''' </summary>
    Public Function PcdInstalled() As Boolean
        ' When NoPcDmis is True no lookup is done, and any exception raised while creating or
        ' reading the registration object is swallowed, so the result is then False.
        Try
            If NoPcDmis = False Then
                Dim register As Garrolor.Automation.IRegisteredPcdlrnVersions = Garrolor.Automation.RegisteredPcdlrnVersions.CreateRegisteredPcdlrnVersions()
                'Prüft ob eine einzelne Registrierung besteht
                Return register.RegisterdVersions.Count > 0
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Function EqualUserPrivileg(Optional showMsg As Boolean = False) As Boolean
        Try
            ' Only the first PCDLRN process is examined when several are running.
            Dim proc() As Process = Process.GetProcessesByName("PCDLRN")
            If proc.Length > 0 Then
                Dim s As String = proc(0).MainWindowTitle
                ' The privilege check relies on the main window title; an empty title cannot be
                ' judged, so the result is simply whether the COM connection succeeds.
                If s <> "" Then
                    'nur weitermachen, wenn eine Datei geoeffnet ist
                Else
                    Return PcdIsRunning()
                End If

                ' Localized names of the administrator account; a title that contains any of them,
                ' ignoring case, marks the PCDLRN process as running as administrator.
                Dim l As New List(Of String) _
                From {"Administrátor",
                "Administrator",
                "Administrator",
                "Administrador",
                "Administrateur",
                "Rendszergazda",
                "Amministratore",
                "管理者",
                "관리자",
                "Beheerder",
                "Administrator",
                "Administrador",
                "Администратор",
                "Administratör",
                "Yönetici",
                "管理员",
                "管理員"}

                Dim isPcdAdmin As Boolean
                For Each i As String In l
                    ' The first matching name ends the search; with no match isPcdAdmin keeps its
                    ' default False.
                    If s.ToString().ToUpper().Contains(i.ToUpper()) Then
                        isPcdAdmin = True
                        Exit For
                    End If
                Next

                Dim IsAdmin As Boolean = VelviLin.IsAdmin()

                ' A mismatch in either direction gives False. Example: the title contains
                ' "Administrator" but VelviLin.IsAdmin() is False, so the message is shown when
                ' showMsg is set and False is returned; with equal levels the result depends on
                ' PcdIsRunning.
                If Not isPcdAdmin.Equals(IsAdmin) Then
                    If showMsg Then
                        Dim msg As String = LangString("Msg_DiffUserPrivileges") '"Pc-dmis and VelviLin must have the same user privileges (run as user or run as administrator)!"
                        ShowOnTop(msg, FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    Return False
                Else
                    Return PcdIsRunning()
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        ' Reached when no PCDLRN process exists or an exception was logged.
        Return False
    End Function

    ''' <summary>
    ''' Check if  Pc-DMIS is running
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Function PcdIsRunning() As Boolean
        ' GetObject with an empty path and a ProgID attaches to the running COM instance, and
        ' Pcd.App is the shared handle that PcdMROpen and PcdImport use later. If attaching or
        ' waiting throws, Pcd.App is cleared and the first PCDLRN process is ended with Kill.
        If ProcesRunning("PCDLRN") Then
            Try
                'Connect to Pc-Dmis
                Pcd.App = GetObject("", "PCDLRN.Application")
                Pcd.App.WaitUntilReady(100)
                ' True only when a connection object was obtained; every failure path falls
                ' through to False.
                Return Not Pcd.App Is Nothing
            Catch ex As Exception
                Pcd.App = Nothing
                Dim pid() As Process = System.Diagnostics.Process.GetProcessesByName("PCDLRN")
                If pid.Length > 0 Then pid(0).Kill()
            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' Check if a Mr is open
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Function PcdMROpen() As Boolean
        Try
            ' Requires Pcd.App from PcdIsRunning; when it is Nothing the property access throws,
            ' the error is logged and False is returned. Pcd.Part is overwritten on each call.
            Pcd.Part = Pcd.App.ActivePartProgram
            Return Not Pcd.Part Is Nothing
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Initialisation of the interface to the PcDMIS-Dll
    ''' </summary>
    Public Function DllConnected() As Boolean
        ' Each call discards all earlier results by replacing every shared list. myDimensions
        ' starts with exactly one Characteristics entry at index 0, which ListIndex points at and
        ' which AddPcdDimensions, AddInvalidFeat and IsSkipped address directly.
        Try
            'Neue Instanzen
            PcdDimPar = New Engine_PCDLRN.PCDMIS
            PcdDimCmd = New List(Of Engine_PCDLRN.ClassDimension)
            PcdTraceFieldCmd = New Engine_PCDLRN.ClassTracefield
            PcdComments = New List(Of String)
            myDimensions = New System.ComponentModel.BindingList(Of Characteristics) From {New Characteristics()}
            'trace field
            PcdTraces = New System.ComponentModel.BindingList(Of ClsTrace)

            'Set Variables
            ListIndex = 0
            ResultColorIndex = 1

            ' Header data is copied from the part program set by PcdMROpen, so Pcd.Part must
            ' already be set or this throws and the function returns False.
            With myDimensions(ListIndex)
                .DFileName = Pcd.Part.FullName
                .DPartDescript = Pcd.Part.PartName
                .DPartAmendment = Pcd.Part.RevisionNumber
                .DPartNumber = Pcd.Part.SerialNumber
            End With
            Return True
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Set current System Date/Time
    ''' </summary>
    Public Sub GetDateTime()
        ' The date and time use the installed UI culture's patterns rather than the current thread
        ' culture; AddPcdDimensions stamps these values onto every characteristic, so this must
        ' run before an import.
        SystemDate = Now.ToString(CultureInfo.InstalledUICulture.DateTimeFormat.ShortDatePattern)
        SystemTime = Now.ToString(CultureInfo.InstalledUICulture.DateTimeFormat.LongTimePattern)
        FirstPcdCmdReaded = True
    End Sub

    ''' <summary>
    ''' Read all pcd commands
    ''' </summary>
    Public Sub PcdImport(ByVal s_St As StatusStrip)
        Try
            ' If either step fails nothing is read and no status text is changed.
            If PcdMROpen() Then
                If DllConnected() Then
                    Pcd.Cmds = Pcd.Part.Commands
                    Pcd.ExCmds = Pcd.Part.ExecutedCommands

                    'Info ins Statusfenster
                    Dim txt As String
                    If AppSettings.General.ShowProgress = False Then
                        txt = LangString("Status_PcdMRRead")
                        ' "{0}" in the localized text is replaced by the program name; this
                        ' opening message is shown only when progress reporting is off.
                        UpdateStatusLabel(txt.Replace("{0}", Pcd.App.ActivePartProgram.Name), s_St.Items(0), False)
                    End If

                    'Is changed, look in setup dialog "General" (ShowProgress)
                    Select Case AppSettings.General.PcdCmdMode
                        ' Mode 2 reads every command in program order through ReadPcdCommandEx,
                        ' passing the 1-based index j, and sorts the results afterwards.
                        Case 2
                            PrepareTmpDimList()
                            For j As Integer = 1 To Pcd.Cmds.Count
                                Pcd.Cmd = Pcd.Part.Commands.Item(j)

                                'liegt die Cmd in einer Prog-Schleife und zeigt die nur ein OOT an, muessen alle Cmds gelesen werden
                                'Loops und Callups (Unterprogramme)? Problem...Check Pcd-Log File
                                ReadPcdCommandEx(Pcd.Cmd, j, True)
                                If AppSettings.General.ShowProgress Then
                                    UpdateProgressBar(s_St, Pcd.Cmds.Count)
                                End If

                            Next

                            'Hier muss vorlaeufig noch sortiert werden
                            SortDimensions()
                        ' Mode 1 walks the executed commands in the order they were run, skipping
                        ' Nothing entries; when nothing has been executed it falls back to the
                        ' full command list.
                        Case 1
                            'Neu Marked/Skippedlogik Master-Die + Loops-Callups
                            If Pcd.ExCmds.Count > 0 Then
                                'Die Cmds werden in der Art der Ausfuehrung hinzugefügt
                                For ncmd As Integer = 1 To Pcd.ExCmds.Count

                                    If Not Pcd.ExCmds.Item(ncmd) Is Nothing Then
                                        ReadPcdCommand(Pcd.ExCmds.Item(ncmd))
                                        If AppSettings.General.ShowProgress Then
                                            UpdateProgressBar(s_St, Pcd.ExCmds.Count)
                                        End If
                                    End If
                                Next
                            Else
                                For ncmd As Integer = 1 To Pcd.Cmds.Count
                                    Pcd.Cmd = Pcd.Part.Commands.Item(ncmd)
                                    ReadPcdCommand(Pcd.Cmd)
                                    If AppSettings.General.ShowProgress Then
                                        UpdateProgressBar(s_St, Pcd.Cmds.Count)
                                    End If
                                Next
                            End If
                        ' Any other mode value, for example 0, reads every command in program
                        ' order.
                        Case Else
                            For ncmd As Integer = 1 To Pcd.Cmds.Count
                                Pcd.Cmd = Pcd.Part.Commands.Item(ncmd)
                                ReadPcdCommand(Pcd.Cmd)
                                If AppSettings.General.ShowProgress Then
                                    UpdateProgressBar(s_St, Pcd.Cmds.Count)
                                End If
                            Next
                    End Select

                    'Info ins Statusfenster
                    txt = LangString("Status_PcdMRWasRead")
                    ' The completion message is shown whether or not progress reporting is on.
                    UpdateStatusLabel(txt.Replace("{0}", Pcd.App.ActivePartProgram.Name), s_St.Items(0), False)
                End If
            End If
        Catch ex As Exception
            ' An exception at any stage ends the import; the lists keep whatever was added before
            ' it.
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    'Sucht in allen definierten Kommandos nach allen INVALID features if defaultinspection ist active
    Public Sub AddInvalidFeat(c_mmd As PCDLRN.Command)
        Dim key As String = ""
        Dim value As String = ""

        Try
            ' Nothing commands and commands without an ID are ignored.
            If Not c_mmd Is Nothing AndAlso Not String.IsNullOrEmpty(c_mmd.ID) Then

                ' value is the first REF_ID field of the command, and c is the command with that
                ' ID in Pcd.Cmds, so Pcd.Cmds must already be set.
                value = c_mmd(PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1).ToString()
                Dim c As PCDLRN.Command = Pcd.Cmds.Item(value)

                ' A feature definition is recorded once in DatumList as its ID mapped to its
                ' referenced ID, which IsSkipped uses to resolve datums. Any other command gets a
                ' running key equal to the current InvalidFeat count, for example "3" when three
                ' entries exist.
                If c_mmd?.Type = PCDLRN.OBTYPE.FEATDEF Then
                    key = c_mmd.ID

                    If Not myDimensions(0).DatumList.Keys.Contains(key) Then
                        myDimensions(0).DatumList.Add(key, c_mmd(PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1))
                    End If
                Else
                    key = myDimensions(ListIndex).InvalidFeat.Count.ToString
                End If

                'da bei einigen nach dem Verschieben des Commandos ins inaktiv die Marked auf True bleibt!
                If (c?.Skipped = True OrElse c?.Marked = False) AndAlso (Not myDimensions(ListIndex).InvalidFeat.Keys?.Contains(key) OrElse Not myDimensions(ListIndex).InvalidFeat.Values?.Contains(value)) Then
                    myDimensions(ListIndex).InvalidFeat.Add(key, value)
                End If
            End If

        Catch ex As Exception
            ' The logged text names the command type, its ID and the referenced ID.
            WriteErrorMessage(ex, True, c_mmd.Type.ToString & " : " & c_mmd.ID & " / " & value)
        End Try
    End Sub

    ''' <summary>
    ''' Add a Pcd-Command to the tmp-list
    ''' </summary>
    ''' <param name="PcdDim">RawDimension</param>
    ''' <param name="n">cmd-index</param>
    ''' <param name="cmdEx">extended dimension list</param>
    Public Sub AddPcdDimensions(ByVal PcdDim As Engine_PCDLRN.ClassDimension, ByVal n As Integer, Optional ByVal cmdEx As Boolean = False, Optional ByVal setComment As Boolean = True)
        Dim NewIDCharacteristics As Boolean = True
        Try
            ' Entries without a DimensionType are ignored completely.
            If Not PcdDim.DimensionType Is Nothing Then
                ' For FCF commands the lower tolerance of PcdDimCmd item n has its sign flipped,
                ' 0.05 becoming -0.05, when the program settings do not show minus tolerances as
                ' negative; n must be a valid index into PcdDimCmd.
                If PcdDimCmd.Item(n).IsFCFCommand Then
                    If Not Pcd.Part.PartProgramSettings.MinusTolerancesShowNegative Then
                        PcdDimCmd.Item(n).LTol = -PcdDimCmd.Item(n).LTol
                    End If
                End If

                ' "(*)" is removed from the ID, UniqueID joins the high and low parts as text, and
                ' the date and time come from GetDateTime.
                Dim dimItem = New ClsCharacteristics With {
                    .ID = PcdDim.ID.Replace("(*)", ""),
                    .DimType = PcdDim.DimensionType,
                    .AxLetter = PcdDim.AxisLetter,
                    .AxLetterEx = PcdDim.AxisLetterExtended,
                    .NOM = PcdDim.Nominal,
                    .MEAS = PcdDim.Measured,
                    .UTOL = PcdDim.UTol,
                    .LTOL = PcdDim.LTol,
                    .DEV = PcdDim.Deviation,
                    .OOT = PcdDim.OutOfTol,
                    .BONUS = PcdDim.Bonus,
                    .MIN = PcdDim.Min,
                    .MAX = PcdDim.Max,
                    .MMC = PcdDim.Modifikator,
                    .Feat1 = PcdDim.Feat1,
                    .Feat2 = PcdDim.Feat2,
                    .Feat3 = PcdDim.Feat3,
                    .Datum1 = PcdDim.Datum1,
                    .Datum2 = PcdDim.Datum2,
                    .Datum3 = PcdDim.Datum3,
                    .Unit = PcdDim.Unit,
                    .OutType = PcdDim.OutputType,
                    .Marked = PcdDim.Marked,
                    .Skipped = PcdDim.Skipped, 'If PcdDmis-Version > 4.3
                    .IsFcfCommand = PcdDim.IsFCFCommand,
                    .IsGeoTolCommand = PcdDim.IsGEOTOLCommand,
                    .IsLegacyCommand = PcdDim.IsLegacyCommand,
                    .IsTruePosition = PcdDim.IsTruePosition,
                    .UniqueID = PcdDim.UIDHigh & PcdDim.UIDLow,
                    .StrDate = SystemDate,
                    .StrTime = SystemTime
                    }

                'if PcdDmis-Version < 4.3
                If Not PcdDim.Skipped Then
                    'schauen ob die Tolerierung/Datumsanzeige oder der Datumsaufbau aktiv oder inaktiv ist
                    dimItem.Skipped = IsSkipped(dimItem)
                End If

                ' Example: ID "D1" with axis letter "X" and no extended letter gives FullID
                ' "D1.X".
                If Not dimItem.AxLetterEx Is Nothing Then
                    dimItem.FullID = String.Join(".", dimItem.ID, dimItem.AxLetterEx)
                Else
                    dimItem.FullID = String.Join(".", dimItem.ID, dimItem.AxLetter)
                End If

                ' cmdEx chooses between the main list of myDimensions(0) and CharacteristicsEx.
                Dim lst = myDimensions(0).ca
                If cmdEx Then
                    lst = CharacteristicsEx
                End If

                lst.Add(dimItem)
                Dim actIdx As Integer = lst.Count - 1

                Dim actID As String
                Dim preID As String

                actID = lst.Item(actIdx).ID?.Replace("(*)", "")

                'Schauen, ob ein Balloon im Bezeichner aktiv ist (z.B.  A[representative])
                actID = System.Text.RegularExpressions.Regex.Replace(actID, "\[[^\s]*\]", "")

                ' Dim_ItemCounter is shared module state that counts consecutive items with the
                ' same ID after "(*)" and bracketed tags are removed. NewIDCharacteristics is
                ' always True, so this is plain equality. Example: D1.X, D1.Y and D2.X get 1, 2
                ' and 1.
                If lst.Count = 1 Then
                    Dim_ItemCounter = 1

                ElseIf lst.Count > 1 Then
                    preID = lst.Item(actIdx - 1).ID?.Replace("(*)", "")
                    'Schauen, ob ein Balloon im Bezeichner aktiv ist (z.B.  A[representative])
                    preID = System.Text.RegularExpressions.Regex.Replace(preID, "\[[^\s]*\]", "")


                    'Wenn die aktID der preID entspricht
                    If actID.Equals(preID) = NewIDCharacteristics Then
                        Dim_ItemCounter = Dim_ItemCounter + 1
                        'Neue Nummer //Item Counter wieder auf 1 zuruecksetzen Problem!!!
                    Else
                        Dim_ItemCounter = 1
                    End If
                End If

                ' DimNumber is the 1-based position in the chosen list.
                lst(actIdx).DimNumber = lst.Count
                lst(actIdx).DimItemCounter = Dim_ItemCounter

                'wurden die Kommentare schon gelesen?
                If lst(actIdx).DimItemCounter > 1 Then
                    'Ja, dann brauchen diese nicht mehr davor zu stehen
                    lst(actIdx).Comments = lst(actIdx - 1).Comments
                Else
                    'Zuerst die KommentarListe durchsehen
                    If PcdComments.Count > 0 Then
                        ' Pending comments go only to the first item of a run of equal IDs; later
                        ' items reuse the previous item's Comments list. A fresh list is started
                        ' so the next run does not receive the same comments.
                        lst(actIdx).Comments = PcdComments
                        'Eintruege löschen
                        PcdComments = New List(Of String)
                    End If

                End If

                If setComment Then
                    ' GetComment runs after Comments is assigned and is skipped when setComment is
                    ' False.
                    lst(actIdx).Comm = GetComment(lst(actIdx))
                End If
            End If

        Catch ex As Exception
            ' The item may already be in the list when a later step fails.
            WriteErrorMessage(ex, True, Nothing)

        End Try
    End Sub

    Public Function IsSkipped(pcdDim As ClsCharacteristics) As Boolean
        Try
            ' An item that is skipped or unmarked itself is inactive without any further lookups.
            If pcdDim.Skipped = True Or pcdDim.Marked = False Then Return True

            'check active features
            Dim lst_1 As New List(Of String) From {pcdDim.Feat1, pcdDim.Feat2, pcdDim.Feat3}
            ' Empty feature names are dropped before lookup.
            Dim l1 As List(Of String) = lst_1.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList

            For Each f As String In l1
                f = f?.Replace("(*)", "")
                'Schauen, ob ein Balloon im Bezeichner aktiv ist (z.B.  A[representative])
                f = System.Text.RegularExpressions.Regex.Replace(f, "\[[^\\s]*\]", "")

                ' Each feature is looked up by its cleaned ID in Pcd.Cmds; a single skipped or
                ' unmarked feature makes the characteristic inactive. A failing lookup is caught
                ' and the result is False.
                If (Pcd.Cmds?.Item(f)?.Skipped = True OrElse Pcd.Cmds?.Item(f)?.Marked = False) Then
                    Return True
                End If
            Next

            'check active datums
            Dim lst_2 As New List(Of String) From {pcdDim.Datum1, pcdDim.Datum2, pcdDim.Datum3}
            Dim l2 As List(Of String) = lst_2.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList

            For Each feat As String In l2
                feat = feat?.Replace("(*)", "")
                'Schauen, ob ein Balloon im Bezeichner aktiv ist (z.B.  A[representative])
                feat = System.Text.RegularExpressions.Regex.Replace(feat, "\[[^\\s]*\]", "")

                ' Datums are resolved through DatumList to the command they reference; a datum
                ' missing from DatumList is not checked.
                If myDimensions(0).DatumList.Keys.Contains(feat) Then
                    Dim v As String = myDimensions(0).DatumList(feat)

                    If (Pcd.Cmds?.Item(v)?.Skipped = True OrElse Pcd.Cmds?.Item(v)?.Marked = False) Then
                        Return True
                    End If
                End If
            Next

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)

        End Try
        ' Reached when no referenced feature or datum is inactive, or after a logged error.
        Return False
    End Function
End Module
