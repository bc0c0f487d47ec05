Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Engine_PCDLRN

Module Mdl_PcdGeneral


    ''' <summary>
    ''' Returns the handle of the first top-level window whose class name matches, or 0 when no such
    ''' window exists.
    ''' </summary>
    Private Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpWindowName As String) As Integer

    ''' <summary>
    '''     >>> PCDMIS als Hauptfenster angezeigt ? <<<
    ''' </summary>
    ''' <returns>PCDMIS window handle</returns>
    Public Function WindowPcd() As Integer
        ' Passing Nothing as the window title matches on the class name alone, so any instance
        ' window counts and a result above 0 means it is open.
        Return FindWindow("WilcoxAssociatesIncPC-DMISWndClass", Nothing)
    End Function


    ''' <summary>
    '''     >>> PCDMIS  erkannt <<<
    ''' </summary>
    Public Function PcdInstalled() As Boolean
        Try
            ' When the NoPcDmis start parameter is set, detection is skipped and the function
            ' returns False without touching the automation registry.
            If Not AppStartParameter.NoPcDmis Then

                ' The application counts as installed when at least one registered PCDLRN version
                ' is found; any exception during the lookup also yields False.
                Dim versions As Garrolor.Automation.RegisteredPcdlrnVersions = Garrolor.Automation.RegisteredPcdlrnVersions.CreateRegisteredPcdlrnVersions()
                Return versions.RegisterdVersions.Count > 0

            End If
        Catch ex As System.Exception
        End Try
        Return False
    End Function


    ''' <summary>
    '''     >>> Überprüft, ob die PC-DMIS-Anwendungsschnittstelle aktiv ist<<<
    ''' </summary>
    Function PcdIsRunning() As Boolean
        ' Checking the process first avoids the slower COM lookup when nothing is running, which
        ' would otherwise only fail into the catch.
        If Not ProcesRunning("PCDLRN") Then
            Return False
        End If
        Try
            ' GetObject with an empty path attaches to the already running application instance
            ' rather than starting a new one, and stores it in the shared Pcd.App used by every
            ' other method here.
            Pcd.App = CType(GetObject("", "PCDLRN.Application"), PCDLRN.Application)
            ' Blocks for up to 30 units until the application reports ready, so that later calls
            ' for ActivePartProgram and commands do not hit a busy instance.
            Pcd.App.WaitUntilReady(30)

            Return Pcd.App IsNot Nothing 'nicht null  - wahr  nicht 0 - wahr
        Catch ex As System.Exception
            If Debugger.IsAttached Then Debugger.Break()
            WriteErrorMessage(ex, True, NameOf(PcdIsRunning), MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

    Public Function EqualUserPrivileg(Optional showMsg As Boolean = True) As Boolean

        Try
            IsAdmin()
            ' Privileges are compared only while the application window is found; with no window
            ' there is nothing to compare and the check passes as True.
            If WindowPcd() > 0 Then
                Dim tmp = New Engine_PCDLRN.CSWZ.WinAPI("PCDLRN", showMsg)
                Return tmp.EqualUserPrivileg
            End If

            Return True
        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(EqualUserPrivileg), MessageBoxIcon.Hand)
        End Try
        ' Reached only after an exception has been reported, so failures count as unequal
        ' privileges.
        Return False
    End Function

    ''' <summary>
    '''     >>> ist eine Routine geladen <<<
    ''' </summary>
    Public Function RoutineIsOpen() As Boolean
        Try
            ' The null-conditional yields Nothing when no application is attached, so the function
            ' returns False instead of throwing.
            Pcd.Part = Pcd.App?.ActivePartProgram
        Catch ex As System.Exception
            Pcd.Part = Nothing
            WriteErrorMessage(ex, True, NameOf(RoutineIsOpen), MessageBoxIcon.Hand)
        End Try
        Return Pcd.Part IsNot Nothing
    End Function


    ''' <summary>
    '''     >>> wurde die DLL erfolgreich geladen <<<
    ''' </summary>
    Public Function DllConnected() As Boolean
        Try
            ' Creates the dimension parser in the shared PcdDimPar; the result depends only on
            ' whether construction succeeded.
            PcdDimPar = New Engine_PCDLRN.PCDMIS
        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(DllConnected), MessageBoxIcon.Hand)
        End Try
        Return PcdDimPar IsNot Nothing
    End Function


    ''' <summary>
    ''' Einstellungen darauf basierend wiederherstellen
    ''' </summary>
    Public Sub ResetListsUsingPcDmis()
        Try
            ' Part metadata is read again here, so the list header always reflects the part
            ' program that is active at reset time.
            Pcd.Part = Pcd.App?.ActivePartProgram
            If Pcd.Part IsNot Nothing Then
                ListIndex = 0
                ' AllDimensions is rebuilt with exactly one entry; other methods always read and
                ' write AllDimensions(0), and ListIndex 0 points at it.
                AllDimensions = New BindingList(Of CharacteristicsList) From {
                    New CharacteristicsList With {.DFileName = Pcd.Part.FullName,
                                                  .DPartDescript = Pcd.Part.PartName,
                                                  .DPartAmendment = Pcd.Part.RevisionNumber,
                                                  .DPartNumber = Pcd.Part.SerialNumber}
                    }

                ' Clears the per-import buffers as well, so commands, comments and
                ' position-reporting state from a previous import do not carry over.
                ResetAllPcDmisLists()
            End If
        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(ResetListsUsingPcDmis), MessageBoxIcon.Hand)
        End Try
    End Sub


    Public Sub ResetAllPcDmisLists()
        ' PcdDimCmd is indexed by AddPcdDimensions through its n argument, so it must be filled in
        ' step with the command reading that follows a reset.
        PcdDimCmd = New List(Of ClassDimension)
        PcdTraceFieldCmd = New ClassTracefield
        PcdAssignments = New BindingList(Of ClsAssignment)
        PcdTraces = New BindingList(Of ClsTrace)
        PcdComments = New List(Of String)
        PosReporting = New ClsPosReporting
    End Sub


    Public Sub GetSystemDateTime()
        Dim method = New StackTrace().GetFrame(0).GetMethod().Name

        ' Date and time are formatted with the operating system culture patterns; AddPcdDimensions
        ' copies these strings into every new characteristic, so this must run before entries are
        ' added.
        SystemDate = Now.ToString(OSCulture.DateTimeFormat.ShortDatePattern)
        SystemTime = Now.ToString(OSCulture.DateTimeFormat.LongTimePattern)
        FirstPcdCmdReaded = True

        If DebugMode Then
            WriteLogFile(New List(Of String) From {String.Format("PRC: {0}", method), String.Format("OS Culture = {0}", OSCulture), String.Format("OS DateTime ShortDatePattern = {0}", OSCulture.DateTimeFormat.ShortDatePattern), String.Format("OS DateTime LongTimePattern = {0}", OSCulture.DateTimeFormat.LongTimePattern), String.Format("System date and time = {0} {1}", SystemDate, SystemTime)}, NameOf(GetSystemDateTime))
        End If
    End Sub


    ''' <summary>
    ''' Import order matters: RoutineIsOpen sets Pcd.Part, DllConnected creates PcdDimPar, and
    ''' ResetListsUsingPcDmis creates AllDimensions(0), all of which the command reading relies on.
    ''' </summary>
    Public Sub PcdImport(s_St As StatusStrip)
        Try
            If Not RoutineIsOpen() Then Return
            If Not DllConnected() Then Return
            ResetListsUsingPcDmis()
            Dim stl As ToolStripStatusLabel = CType(s_St.Items(0), ToolStripStatusLabel)
            Pcd.Cmds = Pcd.Part.Commands '03.09.2020

            ' ExecutedCommands holds only the commands the run has executed, while Commands holds
            ' the whole part program.
            Pcd.ExCmds = Pcd.Part.ExecutedCommands

            If Not AppSettings.Advanced.ShowProgress Then UpdateStatusLabel(LangString("Status_PcdMRRead", False).Replace("{0}", Pcd.App.ActivePartProgram.Name), stl, False)
            ' Mode 2 reads every command with index and extra flags into a temporary list and then
            ' sorts it into the characteristics; mode 1 prefers executed commands; any other value
            ' reads all commands unflagged.
            Select Case AppSettings.PCDMIS.PcdCmdMode
                Case 2
                    PrepareTmpDimList()
                    ' The command collections are 1-based, so the loop runs from 1 through Count
                    ' inclusive.
                    For ic As Int32 = 1 To Pcd.Cmds.Count
                        ReadPcdCommand(Pcd.Cmds.Item(ic), True, ic, True)
                        If AppSettings.Advanced.ShowProgress Then UpdateProgressBar(s_St, Pcd.Cmds.Count)
                    Next
                    AllDimensions(0).Characteristics = SortedDimensions(stl)
                Case 1
                    ' If nothing has been executed yet, mode 1 falls back to reading the full
                    ' command list so the import is not empty.
                    Dim checkCond As Boolean = (Pcd.ExCmds.Count > 0)
                    Select Case checkCond
                        Case True
                            For ic As Int32 = 1 To Pcd.ExCmds.Count
                                If Pcd.ExCmds.Item(ic) IsNot Nothing Then
                                    ReadPcdCommand(Pcd.ExCmds.Item(ic), False, 0, False)
                                    If AppSettings.Advanced.ShowProgress Then UpdateProgressBar(s_St, Pcd.ExCmds.Count)
                                End If
                            Next
                        Case Else
                            For ic As Int32 = 1 To Pcd.Cmds.Count
                                ReadPcdCommand(Pcd.Cmds.Item(ic), False, 0, False)
                                If AppSettings.Advanced.ShowProgress Then UpdateProgressBar(s_St, Pcd.Cmds.Count)
                            Next
                    End Select
                Case Else
                    For ic As Int32 = 1 To Pcd.Cmds.Count
                        ReadPcdCommand(Pcd.Cmds.Item(ic), False, 0, False)
                        If AppSettings.Advanced.ShowProgress Then UpdateProgressBar(s_St, Pcd.Cmds.Count)
                    Next
            End Select

        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(PcdImport), MessageBoxIcon.Hand)
        End Try
    End Sub


    ''' <summary>
    ''' Collects commands that reference other features: datums are mapped by their ID, all other
    ''' commands are keyed by a running number in InvalidFeat.
    ''' </summary>
    Public Sub AddInvalidFeat(pcdCmd As PCDLRN.Command)
        Dim id As String
        Dim refID As String = ""
        Try
            If pcdCmd Is Nothing Then Return
            If String.IsNullOrEmpty(pcdCmd.ID) Then Return


            ' The referenced ID is then looked up among the program commands; a reference that
            ' finds no command adds no InvalidFeat entry.
            refID = pcdCmd.GetTextValue(PCDLRN.ENUM_FIELD_TYPES.REF_ID)
            Dim cmd = Pcd.Cmds?.Item(refID)
            Dim allDims = AllDimensions(0)
            Select Case pcdCmd.Type
                Case PCDLRN.CmdType.PCM_CMD_DATUM
                    id = pcdCmd.ID
                    ' A datum ID is stored once with its reference text; IsSkipped later resolves
                    ' datum names through this map.
                    If Not allDims.DatumList.Keys.Contains(id) Then
                        allDims.DatumList.Add(id, pcdCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.REF_ID))
                    End If
                Case Else
                    ' The key is the current entry count, so with three entries already stored the
                    ' next key is "3", which keeps keys unique while entries are only added.
                    id = allDims.InvalidFeat.Count.ToString
            End Select

            If cmd Is Nothing Then        'Datum 
            Else
                If Not cmd.Skipped OrElse (Not cmd.Skipped AndAlso Not cmd.Marked) Then
                    ' Both key and reference are checked so the same referenced feature is never
                    ' listed twice under different keys.
                    If Not allDims.InvalidFeat.Keys.Contains(id) AndAlso Not allDims.InvalidFeat.Values.Contains(refID) Then
                        allDims.InvalidFeat.Add(id, refID)
                    End If
                End If
            End If

        Catch ex As System.Exception
            WriteErrorMessage(ex, True, $"{pcdCmd.Type}: {pcdCmd.ID} / {refID}", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Turns one parsed dimension into a Characteristic, appends it to the main list or, when cmdEx
    ''' is set, to CharacteristicsEx, then numbers it and attaches comments.
    ''' </summary>
    Public Sub AddPcdDimensions(pcdDim As ClassDimension, n As Int32, Optional cmdEx As Boolean = False, Optional setComment As Boolean = True)
        Dim testlauf As Boolean = True ' Datum Unterdrücken
        Try
            ' Entries without a dimension type or ID are ignored silently.
            If pcdDim?.DimensionType Is Nothing OrElse pcdDim?.ID Is Nothing Then Return

            Dim dimList = If(cmdEx, CharacteristicsEx, AllDimensions(0).Characteristics)
            Dim axiLetterEx As String = pcdDim.AxisLetterExtended
            ' A bracketed extended axis letter is reduced by removing the "(*)" marker and
            ' bracketed segments, e.g. "X[2]" becomes "X".
            If pcdDim.AxisLetterExtended.EndsWith("]") Then axiLetterEx = ContentWithoutBrackets(axiLetterEx)

            Dim newID As String = pcdDim.ID.Replace("(*)", "")
            ' FullID joins the cleaned ID and axis, e.g. ID "POS1(*)" with axis letter "X" gives
            ' "POS1.X".
            Dim dimFullId As String = If(axiLetterEx IsNot Nothing, $"{newID}.{axiLetterEx}", $"{newID}.{pcdDim.AxisLetter}")
            Dim strSymbol = pcdDim.Symbol

            ' In cmdEx mode an entry with the same FullID and Symbol is not added a second time.
            If cmdEx AndAlso dimList.Any(Function(x) x.FullID.Equals(dimFullId) AndAlso x.Symbol.Equals(strSymbol)) Then
                If Debugger.IsAttached Then Debugger.Break()
                Return
            End If

            ' The lower tolerance of PcdDimCmd(n) has its sign flipped only for FCF commands when
            ' the part program shows minus tolerances as negative.
            If PcdDimCmd(n).IsFCFCommand AndAlso Pcd.Part.PartProgramSettings?.MinusTolerancesShowNegative = True Then
                PcdDimCmd(n).LTol *= -1 ' Change the sign for Lower Tolerance if "minus tolerances show as negative" option is 'ON
            End If

            Dim newDimension As New Characteristic With {
                .ID = newID,
                .FullID = dimFullId,
                 .PcdDisplayID = pcdDim.ID,
                .DimType = pcdDim.DimensionType,
                .AxLetter = pcdDim.AxisLetter,
                .AxLetterEx = axiLetterEx,
                .NOM = pcdDim.Nominal,
                .MEAS = pcdDim.Measured,
                .UTOL = pcdDim.UTol,
                .LTOL = pcdDim.LTol,
                .DEV = pcdDim.Deviation,
                .OOT = pcdDim.OutOfTol,
                .BONUS = pcdDim.Bonus,
                .MIN = pcdDim.Min,
                .MAX = pcdDim.Max,
                .MMC = pcdDim.Modifikator,
                .Feat1 = ContentWithoutBrackets(pcdDim.Feat1),
                .Feat2 = ContentWithoutBrackets(pcdDim.Feat2),
                .Feat3 = ContentWithoutBrackets(pcdDim.Feat3),
                .Datum1 = pcdDim.Datum1,
                .Datum2 = pcdDim.Datum2,
                .Datum3 = pcdDim.Datum3,
                .Unit = pcdDim.Unit,
                .OutType = pcdDim.OutputType,
                .Marked = pcdDim.Marked,
                .Skipped = pcdDim.Skipped,
                .Symbol = pcdDim.Symbol,
                .IsFcfCommand = pcdDim.IsFCFCommand,
                .IsSizeCommand = pcdDim.IsSIZECommand,
                .IsGeoTolCommand = pcdDim.IsGEOTOLCommand,
                .IsLegacyCommand = pcdDim.IsLegacyCommand,
                .IsTruePosition = pcdDim.IsTruePosition,
                .UniqueID = pcdDim.UIDHigh & pcdDim.UIDLow,
                .LoopIndex = DimensionLoopIndex(pcdDim),
                .StrDate = SystemDate,
                .StrTime = SystemTime
            }

            ' The display ID is derived from the already filled characteristic, so it must be set
            ' after the initializer above.
            newDimension.DisplayID = GetDisplayID(newDimension) '05.10.2020

            ' The skip state is re-evaluated only when the command itself is not skipped;
            ' IsSkipped also checks the referenced features and datums.
            If Not pcdDim.Skipped Then
                newDimension.Skipped = IsSkipped(newDimension)
            End If

            'check if pos reporoting
            If PosReporting?.Use Then
                ' Application-side positive reporting is applied before the snapshot below, so the
                ' stored original values already carry the sign changes.
                newDimension = ChangeValuesPcdPosReporting(newDimension)
            End If
            ' Stores original and positive value sets in Clone; ChangeValuesInternalPosReporting
            ' later switches between them and needs this snapshot.
            GetValuesInternalPosReporting(newDimension)
            'Use method to calculate quantity for list
            newDimension.Quantity = GetQuantity(newDimension)
            newDimension.Selected = newDimension.IsSelected
            dimList.Add(newDimension)
            'Grundnummerierung für neu hinzugefügte Elemente aufbauen.
            'Vergleicht immer die aktuelle daten die im der Binding list mit der Vorgänger auf IDs
            Dim lCount As Int32 = dimList.Count - 1
            ' Items of the same base ID are counted in a row: IDs "POS1", "POS1[2]", "POS2" give
            ' counters 1, 2, 1, because bracket and "(*)" parts are removed before comparing.
            If dimList.Count = 1 Then
                Dim_ItemCounter = 1
            ElseIf dimList.Count > 1 Then
                Dim currentId = Regex.Replace(dimList(lCount).ID, "\([*]\)|\[[^\s\]]*\]", "")
                Dim prevId = Regex.Replace(dimList(lCount - 1).ID, "\([*]\)|\[[^\s\]]*\]", "")
                Dim resoult = currentId.Equals(prevId)
                ' testlauf is always True here, so the counter grows only when the current ID
                ' equals the previous one.
                If resoult = testlauf Then
                    Dim_ItemCounter += 1
                Else
                    Dim_ItemCounter = 1
                End If
            End If
            ' DimNumber is the 1-based position in the list, e.g. the fifth added entry gets 5.
            dimList(lCount).DimNumber = dimList.Count
            dimList(lCount).DimItemCounter = Dim_ItemCounter
            ' Follow-on items of the same ID inherit the previous item's comments; the first item
            ' takes the pending PcdComments buffer, which is then replaced so those comments
            ' attach only once.
            If dimList(lCount).DimItemCounter > 1 Then
                dimList(lCount).Comments = dimList(lCount - 1).Comments
            ElseIf PcdComments?.Count > 0 Then
                dimList(lCount).Comments = PcdComments
                PcdComments = New List(Of String)
            End If
            If setComment Then dimList(lCount).Comm = GetComment(dimList(lCount))
            newDimension.SymbolShort = GetPcdShortSymbol(newDimension)
        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(AddPcdDimensions), MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the literal "(*)" marker and bracketed segments matched by the pattern, e.g.
    ''' "CIR1[3]" becomes "CIR1"; Nothing input or an error returns Nothing.
    ''' </summary>
    Private Function ContentWithoutBrackets(originalString As String) As String
        Try
            If originalString IsNot Nothing Then
                Return Regex.Replace(originalString, "\([*]\)|\[[^\s\]]*\]", "")
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(ContentWithoutBrackets), MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True when the characteristic itself is skipped, unmarked or shown with a trailing
    ''' "*", or when any referenced feature or datum is skipped or unmarked at the same loop
    ''' position.
    ''' </summary>
    Public Function IsSkipped(pcdDim As Characteristic, <System.Runtime.CompilerServices.CallerMemberName> Optional fromPrc As String = "") As Boolean
        Dim method = New StackTrace().GetFrame(0).GetMethod().Name
        Try
            If pcdDim.Skipped OrElse Not pcdDim.Marked OrElse pcdDim.PcdDisplayID.EndsWith("*") Then Return True
            If Pcd.Cmds IsNot Nothing Then
                Debug.Print($"{pcdDim.ID} : Checking if characteristic skipped")
                ' LoopIndex selects which loop pass of each referenced command is checked, so the
                ' result matches the pass that produced this characteristic.
                Dim DimPos As Int32 = pcdDim.LoopIndex

                'check primary features
                Dim list As New List(Of String) From {pcdDim.Feat1, pcdDim.Feat2, pcdDim.Feat3}
                For Each item In list.Where(Function(x) Not String.IsNullOrEmpty(x)).ToArray
                    ' Feature-Namensteil von Symbolen trennen
                    'get full Feature-Name with Symbol
                    item = Regex.Replace(item, "\([*]\)|\[[^\s\]]*\]", "")
                    ' Suffixes such as " - MIN" are removed to get the plain feature name, e.g.
                    ' "PLN1 - MAX" becomes "PLN1"; only the first matching suffix is removed.
                    For Each n In {" - MIN", " - MAX", " - LS"}
                        If item.EndsWith(n) Then
                            item = item.Replace(n, "")
                            Exit For
                        End If
                    Next
                    Dim pcdCmd = Pcd.Cmds.Item(item)?.Item(DimPos)
                    ' When the feature is not found, the null-conditional results are Nothing,
                    ' which If treats as false, so a missing feature does not mark the
                    ' characteristic skipped.
                    If pcdCmd?.Skipped OrElse Not pcdCmd?.Marked Then
                        Debug.Print($"{pcdDim.ID} : Characteristic {item} is skipped")
                        Return True
                    End If
                Next
                'check datums
                Dim list2 As New List(Of String) From {pcdDim.Datum1, pcdDim.Datum2, pcdDim.Datum3}
                For Each datum In list2.Where(Function(x) Not String.IsNullOrEmpty(x)).ToArray
                    'get name to Datum-Name
                    datum = Regex.Replace(datum, "\([*]\)|\[[^\s\]]*\]", "")
                    ' Datum names are resolved through DatumList, filled by AddInvalidFeat, to the
                    ' referenced command name; unknown datums are not checked.
                    If AllDimensions(0).DatumList.Keys.Contains(datum) Then
                        Dim value = AllDimensions(0).DatumList(datum)
                        Dim pcdCmd = Pcd.Cmds.Item(value)?.Item(DimPos)
                        If pcdCmd?.Skipped OrElse Not pcdCmd?.Marked Then
                            Debug.Print($"{pcdDim.ID} : Characteristic {datum} is skipped")
                            Return True
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            If Pcd.App?.ActivePartProgram Is Nothing Then
                WriteErrorMessage(ex, True, $"{method}> from <{fromPrc}>: {LangString("Msg_RoutineNotConnected", False)}", MessageBoxIcon.Hand)
            Else
                WriteErrorMessage(ex, True, NameOf(IsSkipped), MessageBoxIcon.Hand)
            End If
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Reads the loop pass from a bracketed ID suffix: "DIM1[3,2]" yields "3,2" between the
    ''' brackets, the first part "3", and returns 3.
    ''' </summary>
    Public Function DimensionLoopIndex(pcdDim As ClassDimension) As Int32
        Try
            If pcdDim?.ID.Contains("[") Then
                Dim strloopPosition As String
                Dim reStr As String = "(?<=\[).+?(?=\])"
                strloopPosition = Regex.Match(pcdDim.ID.Substring(pcdDim.ID.IndexOf("["c)), reStr).ToString.Split(CChar(","))(0)
                If Integer.TryParse(strloopPosition, 0) Then
                    Debug.Print($"{pcdDim.ID}")
                    Return Integer.Parse(strloopPosition)
                End If
            End If
        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(DimensionLoopIndex), MessageBoxIcon.Hand)
        End Try

        ' IDs without brackets or with a non-numeric first value fall back to pass 1.
        Return 1 '- Start with first element, old values will no be read anyway
    End Function


    ''' <summary>
    ''' Reads the positive-reporting option and the three axis texts from the command; Use becomes
    ''' True when at least one axis text is not blank.
    ''' </summary>
    Public Function PcdPositiveReporting(pcdCmd As PCDLRN.Command) As ClsPosReporting
        Try
            Dim rep As New ClsPosReporting With {
                .Data = CByte(pcdCmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.POS_REPT_DISPLAY_OPTION)),
                .Axes = {pcdCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.POS_REPORT_AXIS_X), pcdCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.POS_REPORT_AXIS_Y), pcdCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.POS_REPORT_AXIS_Z)}
            }
            rep.Use = rep.Axes.Any(Function(x) Not String.IsNullOrWhiteSpace(x))
            Return rep
        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(PcdPositiveReporting), MessageBoxIcon.Hand)
        End Try
        ' On an exception a new default ClsPosReporting is returned instead of the partly built
        ' one.
        Return New ClsPosReporting
    End Function

    Private Function ChangeValuesPcdPosReporting(item As Characteristic) As Characteristic
        Try
            ' Applies only to X, Y and Z characteristics whose axis letter appears in the
            ' configured reporting axes; other entries are returned unchanged.
            If PosReporting IsNot Nothing AndAlso New String() {"X", "Y", "Z"}.Contains(item.AxLetter) AndAlso PosReporting.Axes.Contains(item.AxLetter) Then
                Dim tmpItem = item
                Select Case PosReporting.Data
                    Case 1 'PcdDlrnRepOption.Beide
                        ' Option 1 makes measured, nominal and deviation non-negative, e.g. MEAS
                        ' -12.5 becomes 12.5; rounding to 8 decimals leaves tiny values like
                        ' -1E-10 unchanged.
                        If Math.Round(item.MEAS, 8) < 0.0 Then tmpItem.MEAS *= -1
                        If Math.Round(item.NOM, 8) < 0.0 Then tmpItem.NOM *= -1
                        If Math.Round(item.DEV, 8) < 0.0 Then tmpItem.DEV *= -1
                    Case 2 'PcdDlrnRepOption.Umgekehrt
                        ' Option 2 changes only the sign of a negative deviation and leaves
                        ' nominal and measured as they are.
                        If Math.Round(item.DEV, 8) < 0.0 Then tmpItem.DEV *= -1
                End Select
                Return tmpItem
            End If
        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(ChangeValuesPcdPosReporting), MessageBoxIcon.Hand)
        End Try
        Return item
    End Function

    ''' <summary>
    ''' The positive set mirrors a negative nominal: signs flip and the bounds swap, so NOM -10,
    ''' UTOL 0.05, LTOL -0.02, MIN -10.03, MAX -10.01 become NOM 10, UTOL 0.02, LTOL -0.05, MIN
    ''' 10.01, MAX 10.03.
    ''' </summary>
    Private Sub GetValuesInternalPosReporting(item As Characteristic)
        Try
            ' The nominal is rounded to 8 decimals, so a nominal that is negative only through
            ' floating-point noise keeps its original signs.
            Dim DN As Double = Math.Round(item.NOM, 8)
            item.Clone = New Clone With {.Original = New OriginalValues With {
                .NOM = item.NOM,
                .MEAS = item.MEAS,
                .UTOL = item.UTOL,
                .LTOL = item.LTOL,
                .DEV = item.DEV,
                .MIN = item.MIN,
                .MAX = item.MAX
            }, .Positive = New PositiveValues With {
                .NOM = If(DN < 0.0, -item.NOM, item.NOM),
                .MEAS = If(DN < 0.0, -item.MEAS, item.MEAS),
                .LTOL = If(DN < 0.0, -item.UTOL, item.LTOL),
                .UTOL = If(DN < 0.0, -item.LTOL, item.UTOL),
                .DEV = If(DN < 0.0, -item.DEV, item.DEV),
                .MIN = If(DN < 0.0, -item.MAX, item.MIN),
                .MAX = If(DN < 0.0, -item.MIN, item.MAX)
            }}
        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(GetValuesInternalPosReporting), MessageBoxIcon.Hand)
        End Try
    End Sub

    Public Sub ChangeValuesInternalPosReporting(item As Characteristic)
        Try
            ' Values are switched only for PCD imports, and item.Clone must have been filled by
            ' GetValuesInternalPosReporting during AddPcdDimensions.
            If AppSettings.Import = ImportType.PCD Then
                Dim oldValues = item.Clone
                Dim positiveReportinToUse = AppSettings.PCDMIS.InternalPositiveReporting
                ' Each call writes the whole value set from the snapshot, so switching the setting
                ' back and forth restores the values without errors building up.
                item.NOM = If(positiveReportinToUse, oldValues.Positive.NOM, oldValues.Original.NOM)
                item.MEAS = If(positiveReportinToUse, oldValues.Positive.MEAS, oldValues.Original.MEAS)
                item.UTOL = If(positiveReportinToUse, oldValues.Positive.UTOL, oldValues.Original.UTOL)
                item.LTOL = If(positiveReportinToUse, oldValues.Positive.LTOL, oldValues.Original.LTOL)
                item.DEV = If(positiveReportinToUse, oldValues.Positive.DEV, oldValues.Original.DEV)
                item.MIN = If(positiveReportinToUse, oldValues.Positive.MIN, oldValues.Original.MIN)
                item.MAX = If(positiveReportinToUse, oldValues.Positive.MAX, oldValues.Original.MAX)
            End If
        Catch ex As System.Exception
            WriteErrorMessage(ex, True, NameOf(ChangeValuesInternalPosReporting), MessageBoxIcon.Hand)
        End Try
    End Sub
End Module
