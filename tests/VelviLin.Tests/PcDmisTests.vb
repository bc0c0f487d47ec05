Imports System.Reflection
Imports System.Windows.Forms
Imports VelviLin

''' <summary>
''' Starts the PC-DMIS stand-in's executable as a user starts it beside the program: through a
''' shell, so that it is not a child of the test process (Mono names the processes it starts after
''' their file's full path, and the program looks for a process named PCDLRN). Ends it after the
''' tests.
''' </summary>
Public Class PcdlrnProcess
    Implements IDisposable

    Private ReadOnly id As Integer

    Public Sub New()
        Using shell = Process.Start(New ProcessStartInfo("sh", $"-c 'mono ""{StandIn}"" >/dev/null 2>&1 & echo $!'") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            id = CInt(shell.StandardOutput.ReadLine())
            shell.WaitForExit()
        End Using
        WaitFor(Function() Running(), "The PCDLRN stand-in did not start.")
    End Sub

    Public Shared ReadOnly Property StandIn As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PCDLRN.exe")

    Private Function Running() As Boolean
        Return Process.GetProcessesByName("PCDLRN").Any(Function(p) p.Id = id)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.GetProcessById(id).Kill()
        WaitFor(Function() Not Running(), "The PCDLRN stand-in did not end.")
    End Sub

    ''' <summary>Waits for condition, handling the window's messages meanwhile.</summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean), failure As String)
        Dim deadline As Date = Now.AddSeconds(30)
        While Not condition()
            If Now > deadline Then Throw New TimeoutException(failure)
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub
End Class

''' <summary>
''' The PC-DMIS jobs with the stand-in running: import of the active part program in each command
''' mode, online mode that ends in the end-of-run result, close in loop, and the registration the
''' program looks for.
''' </summary>
Public Class PcDmisTests
    Implements IClassFixture(Of PcdlrnProcess), IDisposable

    ' Before the loop: a location with a comment and a datum-based position; in the loop (two
    ' passes): two diameters; after it: an unmarked location and one on a skipped feature.
    Private Const Housing As String = "PART_HEADER PARTNAME=""Housing 4711"" REVISIONNUMBER=B SERIALNUMBER=0815
TRACEFIELD TRACE_NAME=Operator TRACE_VALUE=""J. Smith""
ASSIGNMENT LEFT=V1 RIGHT=""\""OK\""""
FEATURE ID=PLN1
FEATURE ID=CIR1
DATDEF_COMMAND ID=A REF_ID=PLN1
COMMENT COMMENTTYPE=0 COMMENT=""Bore position""
DIMENSION ID=LOC1 DIM_TYPE=LOCATION FEATURE=CIR1 AXIS=X NOMINAL=10 MEASURED=10.02 PLUS_TOL=0.1 MINUS_TOL=-0.1 AXIS=Y NOMINAL=5 MEASURED=4.97 PLUS_TOL=0.1 MINUS_TOL=-0.1
ASME_TOLERANCE_COMMAND ID=FCF1 DIM_TYPE=POSITION FEATURE=CIR1 DATUM=A AXIS=TP NOMINAL=0 MEASURED=0.05 PLUS_TOL=0.2 MINUS_TOL=0
LOOP_START ID=LOOP1 DEST_EXPR=V2 START_NUM=1 END_NUM=2
FEATURE ID=CIR2
+
DIMENSION ID=DIA2 DIM_TYPE=DIAMETER FEATURE=CIR2 AXIS=D NOMINAL=8 MEASURED=8.01 PLUS_TOL=0.05 MINUS_TOL=-0.05
+ MEASURED=8.03
DIMENSION ID=DIA3 DIM_TYPE=DIAMETER FEATURE=CIR2 AXIS=D NOMINAL=6 MEASURED=6.02 PLUS_TOL=0.05 MINUS_TOL=-0.05
+ MEASURED=6.04
LOOP_END
DIMENSION ID=LOC3 DIM_TYPE=LOCATION FEATURE=PLN1 MARKED=0 AXIS=Z NOMINAL=0 MEASURED=0.001 PLUS_TOL=0.01 MINUS_TOL=-0.01
FEATURE ID=CIR4 SKIPPED=1
DIMENSION ID=LOC4 DIM_TYPE=LOCATION FEATURE=CIR4 AXIS=Z NOMINAL=0 MEASURED=0.002 PLUS_TOL=0.01 MINUS_TOL=-0.01
"

    Public Sub New(standIn As PcdlrnProcess)
        ResetProgramState()
        ' The designs as the window's Load leaves them when none is configured.
        AsciiReport = GetAsciiReport(AppSettings.ASCII.AsciiConfigFile)
        ExcelReport = GetExcelReport(AppSettings.EXCEL.ExcelConfigFile)
        LicenseValid = True
        LicenseInfo = New Engine_PCDLRN.License.LicenseInfos With {.AdditionalOptions = New List(Of String) From {"0"}}
        Options = New Available.Options
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each name In {"PCDLRN_PARTPROGRAM", "PCDLRN_EXECUTE_AFTER", "PCDLRN_EXECUTE_STEP"}
            Environment.SetEnvironmentVariable(name, Nothing)
        Next
        LicenseValid = False
        LicenseInfo = Nothing
        Options = Nothing
        UsePcdOnline = False
    End Sub

    Private Shared Sub OpenPartProgram(text As String)
        Dim file As String = Path.Combine(NewTempFolder(), "part.prg")
        IO.File.WriteAllText(file, text)
        Environment.SetEnvironmentVariable("PCDLRN_PARTPROGRAM", file)
    End Sub

    Friend Shared Sub LeftClick(box As PictureBox)
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
    End Sub

    ''' <summary>The characteristics read, by full ID, a skipped one marked with *.</summary>
    Private Shared Function Read() As String
        Return String.Join(" ", AllDimensions(0).Characteristics.Select(Function(c) c.FullID & If(c.Skipped, "*", "")))
    End Function

    ''' <summary>
    ''' Goes online and waits for the execution the stand-in starts a second later to end in the
    ''' end-of-run result. The window's handle lets the execution's thread hand its calls to it.
    ''' </summary>
    Private Shared Sub RunOnline(form As FormFirst)
        Environment.SetEnvironmentVariable("PCDLRN_EXECUTE_AFTER", "1")
        Dim handle = form.Handle
        LeftClick(form.PbPcdOnline)
        Assert.True(UsePcdOnline)
        PcdlrnProcess.WaitFor(Function() Not UsePcdOnline, "The execution did not end.")
    End Sub

    ' Mode 0 reads every command once, mode 1 (nothing executed yet) falls back to the same, mode 2
    ' reads each loop pass and sorts them pass by pass.
    <Theory>
    <InlineData(0, "LOC1.X LOC1.Y FCF1.TP DIA2[1].D DIA3[1].D LOC3.Z* LOC4.Z*")>
    <InlineData(1, "LOC1.X LOC1.Y FCF1.TP DIA2[1].D DIA3[1].D LOC3.Z* LOC4.Z*")>
    <InlineData(2, "LOC1.X LOC1.Y FCF1.TP DIA2[1].D DIA3[1].D DIA2[2].D DIA3[2].D LOC3.Z* LOC4.Z*")>
    Public Sub ImportReadsTheActivePartProgram(mode As Integer, expected As String)
        OpenPartProgram(Housing)
        AppSettings.PCDMIS.PcdCmdMode = mode
        ExcelReport.TraceFields.GeneralTraceFields.BookName = "OPERATOR"
        Using form As New FormFirst
            LeftClick(form.PbImportPcd)

            Assert.Equal(expected, Read())
            Assert.Equal({"Housing 4711", "B", "0815"}, {form.TbPartDescription.Text, form.TbPartAmendmentStatus.Text, form.TbPartNumber.Text})
            Dim part = AllDimensions(0)
            Dim loc1x = part.Characteristics(0)
            Assert.Equal({10, 10.02, 0.1, -0.1}, {loc1x.NOM, loc1x.MEAS, loc1x.UTOL, loc1x.LTOL})
            Assert.Equal("Bore position", loc1x.Comm)
            Assert.Equal("A", part.Characteristics(2).Datum1)
            Assert.Equal("Operator=J. Smith", String.Join(" ", PcdTraces.Select(Function(t) $"{t.Name}={t.Value}")))
            Assert.Equal("J. Smith", AppStartParameter.ExcelFile) ' the trace named as the workbook's book name
            Assert.Equal("V1=OK", String.Join(" ", PcdAssignments.Select(Function(a) $"{a.Name}={a.Value}")))
            Assert.Equal(part.Characteristics.Count, form.DgvCharacteristics.RowCount)
            Assert.Equal(LangString("Status_PcdMRWasRead"), form.StatusFirst.Text)
        End Using
    End Sub

    ' A While (IF_GOTO mode 1 to GOTO mode 1) or Do-Until loop (GOTO mode 2 to IF_GOTO mode 2) that
    ' follows a dimension is read pass by pass in mode 2, like a counted loop.
    <Theory>
    <InlineData("IF_GOTO_COMMAND MODE_TYPE=1", "GOTO_COMMAND MODE_TYPE=1")>
    <InlineData("GOTO_COMMAND MODE_TYPE=2", "IF_GOTO_COMMAND MODE_TYPE=2")>
    Public Sub ImportReadsEachPassOfAWhileOrDoLoop(loopStart As String, loopEnd As String)
        OpenPartProgram($"PART_HEADER PARTNAME=Plate
FEATURE ID=CIR1
DIMENSION ID=LOC1 DIM_TYPE=LOCATION FEATURE=CIR1 AXIS=X NOMINAL=10 MEASURED=10.02 PLUS_TOL=0.1 MINUS_TOL=-0.1
{loopStart}
FEATURE ID=CIR2
+
DIMENSION ID=DIA2 DIM_TYPE=DIAMETER FEATURE=CIR2 AXIS=D NOMINAL=8 MEASURED=8.01 PLUS_TOL=0.05 MINUS_TOL=-0.05
+ MEASURED=8.03
{loopEnd}
")
        AppSettings.PCDMIS.PcdCmdMode = 2
        Using form As New FormFirst
            LeftClick(form.PbImportPcd)

            Assert.Equal("LOC1.X DIA2[1].D DIA2[2].D", Read())
        End Using
    End Sub

    ' The minus tolerance comes with its sign, for a dimension and, with minus tolerances shown as
    ' negative, for an FCF size command: 10.02 for 10 +0.1/-0.1 (or +0.05/-0.05) is good (class 1),
    ' 4.85 for 5 +0.1/-0.1 and 9.9 for 10 +0.05/-0.05 lie 0.05 below their lower limit (class 3).
    <Theory>
    <InlineData("PART_HEADER PARTNAME=Plate
DIMENSION ID=LOC1 DIM_TYPE=LOCATION AXIS=X NOMINAL=10 MEASURED=10.02 PLUS_TOL=0.1 MINUS_TOL=-0.1 AXIS=Y NOMINAL=5 MEASURED=4.85 PLUS_TOL=0.1 MINUS_TOL=-0.1
")>
    <InlineData("PART_HEADER PARTNAME=Plate MINUSTOLERANCESSHOWNEGATIVE=1
ASME_SIZE_COMMAND ID=SIZE1 DIM_TYPE=DIAMETER AXIS=D NOMINAL=10 MEASURED=10.02 PLUS_TOL=0.05 MINUS_TOL=-0.05
ASME_SIZE_COMMAND ID=SIZE2 DIM_TYPE=DIAMETER AXIS=D NOMINAL=10 MEASURED=9.9 PLUS_TOL=0.05 MINUS_TOL=-0.05
")>
    Public Sub SignedMinusToleranceGivesTheToleranceClass(partProgram As String)
        OpenPartProgram(partProgram)
        Using form As New FormFirst
            LeftClick(form.PbImportPcd)

            Dim chars = AllDimensions(0).Characteristics
            Assert.Equal({0, -0.05}, chars.Select(Function(c) Math.Round(c.OOT, 9)))
            Assert.Equal({1, 3}, chars.Select(Function(c) c.Quantity))
        End Using
    End Sub

    ' After an execution, mode 1 reads what it ran: each pass, not the unmarked one.
    <Fact>
    Public Sub ImportInExecutedModeReadsTheLastExecution()
        OpenPartProgram(Housing)
        AppSettings.PCDMIS.PcdCmdMode = 1
        Using form As New FormFirst
            RunOnline(form)
            LeftClick(form.PbImportPcd)

            Assert.Equal("LOC1.X LOC1.Y FCF1.TP DIA2[1].D DIA3[1].D DIA2[2].D DIA3[2].D LOC4.Z*", Read())
            Assert.Equal(8.03, AllDimensions(0).Characteristics.Single(Function(c) c.FullID = "DIA2[2].D").MEAS)
        End Using
    End Sub

    ' Online, each executed command is read as it runs; at the end mode 2 compares them with the
    ' part program and adds what did not run as skipped.
    <Theory>
    <InlineData(0, "LOC1.X LOC1.Y FCF1.TP DIA2[1].D DIA3[1].D DIA2[2].D DIA3[2].D LOC4.Z*")>
    <InlineData(2, "LOC1.X LOC1.Y FCF1.TP DIA2[1].D DIA3[1].D DIA2[2].D DIA3[2].D LOC3.Z* LOC4.Z*")>
    Public Sub OnlineExecutionEndsInTheEndOfRunResult(mode As Integer, expected As String)
        OpenPartProgram(Housing)
        AppSettings.PCDMIS.PcdCmdMode = mode
        Using form As New FormFirst
            RunOnline(form)

            Assert.Equal(expected, Read())
            Assert.Equal(AllDimensions(0).Characteristics.Count, form.DgvCharacteristics.RowCount)
            Assert.Equal(LangString("Status_PcdEndExecution"), form.StatusFirst.Text)
            Assert.True(form.PbImportPcd.Enabled)
        End Using
    End Sub

    ' In mode 2 a dimension that did not run is added as skipped also when it is not the first of
    ' its stretch of the part program: its one run is read.
    <Fact>
    Public Sub OnlineAddsEachDimensionThatDidNotRun()
        OpenPartProgram("PART_HEADER PARTNAME=Plate
FEATURE ID=CIR1
DIMENSION ID=LOC1 DIM_TYPE=LOCATION FEATURE=CIR1 AXIS=X NOMINAL=10 MEASURED=10.02 PLUS_TOL=0.1 MINUS_TOL=-0.1
DIMENSION ID=LOC2 DIM_TYPE=LOCATION FEATURE=CIR1 MARKED=0 AXIS=Y NOMINAL=5 MEASURED=5.01 PLUS_TOL=0.1 MINUS_TOL=-0.1
")
        AppSettings.PCDMIS.PcdCmdMode = 2
        Using form As New FormFirst
            RunOnline(form)

            Assert.Equal("LOC1.X LOC2.Y*", Read())
        End Using
    End Sub

    ' A second click leaves online mode before the run: the run that follows is not read.
    <Fact>
    Public Sub SecondClickLeavesOnlineMode()
        OpenPartProgram("PART_HEADER PARTNAME=Plate
FEATURE ID=PLN1
DIMENSION ID=FLAT1 DIM_TYPE=FLATNESS FEATURE=PLN1 AXIS=M NOMINAL=0 MEASURED=0.01 PLUS_TOL=0.02 MINUS_TOL=0
")
        Environment.SetEnvironmentVariable("PCDLRN_EXECUTE_AFTER", "1")
        Using form As New FormFirst
            Dim handle = form.Handle
            LeftClick(form.PbPcdOnline)
            Assert.False(form.PbImportPcd.Enabled)
            LeftClick(form.PbPcdOnline)
            PcdlrnProcess.WaitFor(Function() Pcd.Part.ExecutedCommands.Count = 3, "The part program did not run.")

            Assert.False(UsePcdOnline)
            Assert.True(form.PbImportPcd.Enabled)
            Assert.Empty(AllDimensions(0).Characteristics)
        End Using
    End Sub

    ' Once a marked UCE trace field has run, the run's result is taken without waiting for its end:
    ' what had not run yet counts as skipped, and the export and the exit follow.
    <Fact>
    Public Sub CloseInLoopEndsTheRunAndExports()
        OpenPartProgram("PART_HEADER PARTNAME=Loop
FEATURE ID=CIR1
DIMENSION ID=LOC1 FEATURE=CIR1 AXIS=X NOMINAL=10 MEASURED=10.02 PLUS_TOL=0.1 MINUS_TOL=-0.1
TRACEFIELD TRACE_NAME=UCE TRACE_VALUE=1
DIMENSION ID=LOC2 FEATURE=CIR1 AXIS=Y NOMINAL=5 MEASURED=5.01 PLUS_TOL=0.1 MINUS_TOL=-0.1
")
        AppSettings.PCDMIS.PcdCmdMode = 2
        Environment.SetEnvironmentVariable("PCDLRN_EXECUTE_STEP", "1000")
        Using form As New FormFirst
            Dim exported As Boolean = False
            AddHandler form.TimerExport.Tick, Sub() exported = True
            RunOnline(form)
            PcdlrnProcess.WaitFor(Function() exported, "The export did not start.")
            PcdlrnProcess.WaitFor(Function() Pcd.Part.ExecutedCommands.Count = 5, "The part program did not run to its end.")

            Assert.Equal("LOC1.X LOC2.Y*", Read())
            Assert.True(AppSettings.AutoExit)
        End Using
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(2)>
    Public Sub PartProgramWithoutDimensionsGivesNoCharacteristics(mode As Integer)
        OpenPartProgram("PART_HEADER PARTNAME=Plate
TRACEFIELD TRACE_NAME=Operator TRACE_VALUE=Smith
LOOP_START ID=LOOP1 DEST_EXPR=V1 START_NUM=1 END_NUM=2
FEATURE ID=PLN1
+
LOOP_END
COMMENT COMMENTTYPE=0 COMMENT=""Nothing to measure""
")
        AppSettings.PCDMIS.PcdCmdMode = mode
        Using form As New FormFirst
            LeftClick(form.PbImportPcd)

            Assert.Equal("", Read())
            Assert.Equal("Plate", form.TbPartDescription.Text)
            Assert.Single(PcdTraces)
            Assert.Equal(0, form.DgvCharacteristics.RowCount)
        End Using
    End Sub

    ' With no part program open in PC-DMIS, neither the import nor online mode reads anything.
    <Fact>
    Public Sub WithoutAnOpenPartProgramNothingIsRead()
        Using form As New FormFirst
            LeftClick(form.PbImportPcd)
            Assert.Empty(AllDimensions)
            Assert.Equal(LangString("Status_PcdMRNotLoaded"), form.StatusFirst.Text)

            Dim handle = form.Handle
            LeftClick(form.PbPcdOnline)
            Assert.False(UsePcdOnline)
            Assert.Equal(LangString("Status_PcdMRNotLoaded"), form.StatusFirst.Text)
        End Using
    End Sub

    ' Without the PC-DMIS licence option, a click on either picture does nothing.
    <Fact>
    Public Sub WithoutThePcDmisOptionNothingIsRead()
        OpenPartProgram(Housing)
        LicenseInfo.AdditionalOptions = New List(Of String) From {"1"}
        Options = New Available.Options
        Using form As New FormFirst
            LeftClick(form.PbImportPcd)
            LeftClick(form.PbPcdOnline)
            Assert.Empty(AllDimensions)
            Assert.False(UsePcdOnline)
        End Using
    End Sub

    ' The stand-in's registration is what the program reads for the installed PC-DMIS versions;
    ' the NoPcDmis start parameter skips the look-up. A registration there before is left as it was.
    <Fact>
    Public Sub RegisteredStandInCountsAsInstalled()
        Dim registeredBefore As Boolean = PcdInstalled()
        RunStandIn("/regserver")
        Dim installed As Boolean = New Available.Options().Pcd.Installed
        AppStartParameter.NoPcDmis = True
        Dim skipped As Boolean = New Available.Options().Pcd.Installed
        AppStartParameter.NoPcDmis = False
        If Not registeredBefore Then RunStandIn("/unregserver")

        Assert.True(installed)
        Assert.False(skipped)
        If Not registeredBefore Then Assert.False(PcdInstalled())
    End Sub

    Private Shared Sub RunStandIn(arguments As String)
        Using registration = Process.Start(New ProcessStartInfo("mono", $"""{PcdlrnProcess.StandIn}"" {arguments}") With {.UseShellExecute = False})
            registration.WaitForExit()
            Assert.Equal(0, registration.ExitCode)
        End Using
    End Sub
End Class
