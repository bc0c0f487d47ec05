Imports System.Reflection
Imports System.Windows.Forms
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel
Imports VelviLin

''' <summary>
''' Runs started with start parameters: the arguments parsed as ClsStartParameter parses them, the
''' main window's Load (with the licence gate closed it applies nothing), then, licensed from test
''' code, the program's own CalculateStartArgs and start timer, up to the export and the close.
''' </summary>
Public Class StartParameterTests
    Implements IDisposable

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Private ReadOnly folder As String
    Private ReadOnly boxes As New List(Of String)
    Private ReadOnly boxWatch As New Timer With {.Interval = 200}
    Private form As FormFirst
    Private pcdlrn As Integer

    Public Sub New()
        ResetProgramState()
        folder = NewTempFolder()
        ' A message box would wait for a click: any that opens is closed, and the test fails.
        AddHandler boxWatch.Tick, Sub() CloseMessageBoxes(boxes)
        boxWatch.Start()
    End Sub

    <Fact>
    Public Sub QdasFileToAscii()
        Dim output = Path.Combine(folder, "out")

        Start("Import:QDAS", $"QdasFile:{QdasFile()}", "Export:ASCII", $"AsciiConfig:{AsciiConfig()}", $"OutputPath:{output}", "AutoExit")

        Dim lines = File.ReadAllLines(Directory.GetFiles(output).Single())
        Assert.Equal({"D1;10.050", "L1;20.300"}, lines.Skip(1))
        Assert.True(form.IsDisposed)
        Assert.Empty(boxes)
    End Sub

    ''' <summary>
    ''' QdasMeasNum 1-2 of three series: the third series' values stay out of the second part.
    ''' </summary>
    <Fact>
    Public Sub QdasMeasNumLeavesTheOtherSeriesOut()
        Dim file = QdasFile()
        IO.File.AppendAllLines(file, {"K0001/1 10.02", "K0001/2 20.1", "K0001/1 10.08", "K0001/2 20.9"})

        Start("Import:QDAS", $"QdasFile:{file}", "QdasMeasNum:1-2", "AutoExit")

        Assert.Equal({10.02, 20.1}, AllDimensions(1).Characteristics.Select(Function(c) c.MEAS))
        Assert.True(form.IsDisposed)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub QdasFileToExcelWithJsonConfig()
        Dim template = Workbook("template.xlsx")
        Dim target = Path.Combine(folder, "report.xlsx")
        Dim config = Path.Combine(folder, "excel.json")
        JsonHandling.WriteJsonFile(config, ExcelConfig())

        Start("Import:QDAS", $"QdasFile:{QdasFile()}", "Export:EXCEL", $"ExcelFile:{template}|{target}", $"ExcelConfig:{config}", "SecondResultType:OOT", "AutoExit")

        Dim report = ReadBook(target).GetSheet("Excel_Report_1.1")
        Assert.Equal({"D1", "10", "10.05"}, Cells(report, 5, "B", "D"))
        Assert.Equal({"L1", "20", "20.3"}, Cells(report, 6, "B", "D"))
        ' The second workbook, beside the template, holds only the out-of-tolerance result.
        Dim second = ReadBook(Directory.GetFiles(folder, "Second_template*.xlsx").Single()).GetSheet("Master")
        Assert.Equal({"L1", "20", "20.3"}, Cells(second, 5, "B", "D"))
        Assert.Null(second.GetRow(5))
        Assert.True(form.IsDisposed)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub QdasFileWithCfgConfigUsesItsConvertedDesign()
        Dim config = Path.Combine(folder, "excel.cfg")
        ' The older line layout: flag 0 on line 12, characteristics from row 5 to 9 (lines 11 and
        ' 10), the measured values in column D (lines 6 and 7).
        Dim lines = Enumerable.Repeat("NOTUSED", 23).ToArray()
        lines(6) = "D" : lines(7) = "D" : lines(10) = "9" : lines(11) = "5" : lines(12) = "0"
        File.WriteAllLines(config, lines)

        Start("Import:QDAS", $"QdasFile:{QdasFile()}", "Export:EXCEL", $"ExcelFile:{Path.Combine(folder, "report.xlsx")}", $"ExcelConfig:{config}", "AutoExit")

        ' Converted to the .json beside it, and that file read as the design.
        Dim json = Path.Combine(folder, "excel.json")
        Assert.Equal(json, AppSettings.EXCEL.ExcelConfigFile)
        Assert.Equal(XlDirection.Column, ExcelReport.ReportFormat)
        Assert.Equal("5-9", ExcelReport.Report(XlPropName.Skipped).Row)
        Assert.Equal("D", ExcelReport.Report(XlPropName.Actual).Column)
        Assert.True(form.IsDisposed)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub QuindosFolderToAscii()
        Dim quindos = Path.Combine(folder, "quindos")
        Directory.CreateDirectory(quindos)
        File.WriteAllLines(Path.Combine(quindos, "run.txt"), {"Housing ! Part description Fld=$D",
            "12.X;10;10.05;0.1;-0.1;0;0;mm;2;", "13.Y;20;20.3;0.2;-0.2;0;0.1;mm;2;"})
        File.WriteAllText(Path.Combine(quindos, "notes.doc"), "not a result")
        Dim output = Path.Combine(folder, "out")

        Start("Import:QUINDOS", $"QuindosFile:{quindos}", "Export:ASCII", $"AsciiConfig:{AsciiConfig()}", $"OutputPath:{output}", "AutoExit")

        Dim lines = File.ReadAllLines(Directory.GetFiles(output).Single())
        Assert.Equal({"12.X;10.050", "13.Y;20.300"}, lines.Skip(1))
        Assert.True(form.IsDisposed)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub PcDmisToAscii()
        PcDmis()
        Dim output = Path.Combine(folder, "out")

        Start("Import:PCD", "Export:ASCII", $"AsciiConfig:{AsciiConfig()}", $"OutputPath:{output}", "AutoExit")

        Dim lines = File.ReadAllLines(Directory.GetFiles(output).Single())
        Assert.Equal({"D1.D;10.050", "L1.X;20.300"}, lines.Skip(1))
        Assert.True(form.IsDisposed)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub OnlineExportsAfterThePcDmisRun()
        PcDmis()
        ' The stand-in executes the part program a second after the program has gone online.
        Environment.SetEnvironmentVariable("PCDLRN_EXECUTE_AFTER", "1")
        Dim output = Path.Combine(folder, "out")

        Start("Online", "Export:ASCII", $"AsciiConfig:{AsciiConfig()}", $"OutputPath:{output}", "AutoExit")

        Dim lines = File.ReadAllLines(Directory.GetFiles(output).Single())
        Assert.Equal({"D1.D;10.050", "L1.X;20.300"}, lines.Skip(1))
        Assert.True(form.IsDisposed)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub SlashSyntax()
        PcDmis()
        Dim target = Path.Combine(folder, "report.xlsx")
        Dim config = Path.Combine(folder, "excel.json")
        JsonHandling.WriteJsonFile(config, ExcelConfig())

        ' Mode, Excel file, configuration, result option, filter; /M reads PC-DMIS and closes.
        Start("/M", $"/{target}", $"/{config}", "/ALL", "/2")

        Assert.Equal(FilterType.REPORT, CType(ExcelReport.FeatureFilter, FilterType))
        Dim report = ReadBook(target).GetSheet("Excel_Report_1.1")
        Assert.Equal({"D1.D", "10", "10.05"}, Cells(report, 5, "B", "D"))
        Assert.True(form.IsDisposed)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub OutputPathWithoutAsciiConfigLeavesTheRestApplied()
        Launch("Import:QDAS", $"QdasFile:{QdasFile()}", "Export:ASCII", $"OutputPath:{folder}", "AutoExit")
        ' In a licensed start CalculateStartArgs runs before LoadSettings has loaded a design.
        AsciiReport = Nothing

        Invoke("CalculateStartArgs")

        Assert.Equal(ImportType.QDAS, AppSettings.Import)
        Assert.True(AppSettings.AutoExit)
        Assert.Empty(boxes)
    End Sub

    <Theory>
    <InlineData("/A", ImportType.PCD, False)>
    <InlineData("/M", ImportType.PCD, False)>
    <InlineData("/O", ImportType.Null, True)>
    <InlineData("/Q", ImportType.QDAS, False)>
    Public Sub SlashModeAloneExportsAscii(mode As String, import As ImportType, online As Boolean)
        Dim sp = Parse({mode})

        Assert.Equal(import, sp.Import)
        Assert.Equal(online, sp.PcdOnline)
        Assert.Equal(ExportType.ASCII, sp.Export)
        Assert.Equal(mode <> "/Q", sp.AutoExit)
        Assert.True(sp.Use)
    End Sub

    <Fact>
    Public Sub SettingsOpensTheSettingsPage()
        Start("Settings", "Import:QDAS", $"QdasFile:{QdasFile()}", "Export:ASCII")

        Assert.False(AppStartParameter.Use)
        Assert.True(form.SplitContSettings.Visible)
        Assert.False(form.TimerStartArgs.Enabled)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub MissingFileAndUnknownParameterExportNothing()
        Dim target = Path.Combine(folder, "report.xlsx")
        Dim config = Path.Combine(folder, "excel.json")
        JsonHandling.WriteJsonFile(config, ExcelConfig())

        Start("Import:QDAS", $"QdasFile:{Path.Combine(folder, "missing.dfq")}", "Colour:blue", "Export:EXCEL", $"ExcelFile:{target}", $"ExcelConfig:{config}", "AutoExit")

        Assert.Empty(AllDimensions)
        Assert.False(File.Exists(target))
        Assert.True(form.IsDisposed)
        Assert.Empty(boxes)
    End Sub

#Region "Program run"

    ''' <summary>
    ''' As a start with these arguments, from behind the licence gate: the parameters applied, the
    ''' start timer's run, and the messages handled until the program has closed.
    ''' </summary>
    Private Sub Start(ParamArray args As String())
        Launch(args)
        If AppStartParameter.Settings Then Return
        Invoke("CalculateStartArgs")
        Invoke("TimerStartArgs_Tick", form.TimerStartArgs, EventArgs.Empty)
        Dim watch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop Until form.IsDisposed OrElse watch.ElapsedMilliseconds > 15000
    End Sub

    ''' <summary>
    ''' The main window made and loaded for these arguments; Load checks the licence, and with none
    ''' leaves the parameters unapplied. Then licensed, with the PC-DMIS and Quindos options.
    ''' </summary>
    Private Sub Launch(ParamArray args As String())
        ' The main window as the application makes it, the default instance other code reaches.
        Dim app As New VelviLin.My.MyApplication()
        GetType(VelviLin.My.MyApplication).GetMethod("OnCreateMainForm", Flags).Invoke(app, Nothing)
        form = CType(GetType(ApplicationServices.WindowsFormsApplicationBase).GetProperty("MainForm", Flags).GetValue(app), FormFirst)
        AppStartParameter = Parse(args)
        AsciiReport = Nothing
        ExcelReport = Nothing
        form.Show()
        ' Started by Load unless the settings page was asked for; the test runs its tick itself.
        If Not AppStartParameter.Settings Then form.TimerStartArgs.Stop()

        LicenseValid = True
        LicenseInfo = New Engine_PCDLRN.License.LicenseInfos With {.AdditionalOptions = New List(Of String) From {"0", "1"}}
        Options = New Available.Options
    End Sub

    ''' <summary>
    ''' As GetAppStartParameters parses the command line: slash arguments with the older parser,
    ''' Key:Value ones with the newer.
    ''' </summary>
    Private Shared Function Parse(args As String()) As ClsStartParameter
        Dim parser = If(args(0).StartsWith("/"), "OldParameters", "NewParameters")
        Dim sp = CType(GetType(ClsStartParameter).GetMethod(parser, Flags).Invoke(New ClsStartParameter, {args}), ClsStartParameter)
        sp.Use = sp.HasStartParameter(sp)
        Return sp
    End Function

    Private Function Invoke(name As String, ParamArray args As Object()) As Object
        Return GetType(FormFirst).GetMethod(name, Flags).Invoke(form, args)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        boxWatch.Dispose()
        If form IsNot Nothing AndAlso Not form.IsDisposed Then form.Dispose()
        TakeEndOfLoopMessage()
        If pcdlrn <> 0 Then
            Process.GetProcessById(pcdlrn).Kill()
            WaitFor(Function() Process.GetProcessesByName("PCDLRN").All(Function(p) p.Id <> pcdlrn))
        End If
        Environment.SetEnvironmentVariable("PCDLRN_PARTPROGRAM", Nothing)
        Environment.SetEnvironmentVariable("PCDLRN_EXECUTE_AFTER", Nothing)
    End Sub

    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim watch = Stopwatch.StartNew()
        While Not condition() AndAlso watch.ElapsedMilliseconds < 10000
            Threading.Thread.Sleep(50)
        End While
    End Sub

#End Region

#Region "Test files"

    Private Function QdasFile() As String
        Dim file = Path.Combine(folder, "part.dfq")
        IO.File.WriteAllLines(file, {"K0100 2", "K1001 Housing", "K1002 A", "K1004 4711",
            "K2001/1 D1", "K2002/1 Diameter", "K2101/1 10", "K2112/1 -0.1", "K2113/1 0.1",
            "K2001/2 L1", "K2002/2 Length", "K2101/2 20", "K2112/2 -0.2", "K2113/2 0.2",
            "K0001/1 10.05", "K0002/1 0", "K0001/2 20.3", "K0002/2 0"})
        Return file
    End Function

    ''' <summary>
    ''' The PC-DMIS stand-in running, its part program two dimensions, the second out of tolerance.
    ''' </summary>
    Private Sub PcDmis()
        Dim program = Path.Combine(folder, "part.prg")
        File.WriteAllLines(program, {"PART_HEADER PARTNAME=Housing REVISIONNUMBER=B SERIALNUMBER=4711 MINUSTOLERANCESSHOWNEGATIVE=1",
            "FEATURE ID=CIR1",
            "DIMENSION ID=D1 DIM_TYPE=DIAMETER FEATURE=CIR1 UNIT=MM OUTPUT_TYPE=BOTH AXIS=D NOMINAL=10 MEASURED=10.05 PLUS_TOL=0.1 MINUS_TOL=-0.1",
            "DIMENSION ID=L1 DIM_TYPE=LOCATION FEATURE=CIR1 UNIT=MM OUTPUT_TYPE=BOTH AXIS=X NOMINAL=20 MEASURED=20.3 PLUS_TOL=0.2 MINUS_TOL=-0.2"})
        Environment.SetEnvironmentVariable("PCDLRN_PARTPROGRAM", program)
        ' Started through a shell, so that it isn't this process's own child: Mono names its own
        ' children after their file's full path, and the program looks for the name PCDLRN.
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PCDLRN.exe")
        Using starter = Process.Start(New ProcessStartInfo("/bin/sh", $"-c ""mono '{exe}' >/dev/null 2>&1 & echo $!""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            pcdlrn = CInt(starter.StandardOutput.ReadLine())
            starter.WaitForExit()
        End Using
        WaitFor(Function() Process.GetProcessesByName("PCDLRN").Length > 0)
    End Sub

    ''' <summary>An ASCII design as the settings page saves it: the ID and measured value columns.</summary>
    Private Function AsciiConfig() As String
        Dim columns = DescriptAscReportDesign()
        Dim design As New AsciiDesign With {.ConfigType = ConfigType.ASCII}
        design.OutputFile.Name = New List(Of String) From {"", "", "", "", ""}
        design.OutputValues.AscValue.Add(New Asc_Values With {.Num = AscPropName.ID, .ID = columns(AscPropName.ID.ToString)})
        design.OutputValues.AscValue.Add(New Asc_Values With {.Num = AscPropName.MEAS, .ID = columns(AscPropName.MEAS.ToString)})
        Dim file = Path.Combine(folder, "ascii.json")
        JsonHandling.WriteJsonFile(file, design)
        Return file
    End Function

    ''' <summary>
    ''' The default design, characteristics in rows 5 to 9: the ID in column B, the nominal in C and
    ''' the measured value in D. It has an output file, so a template|target pair is split.
    ''' </summary>
    Private Shared Function ExcelConfig() As ExcelDesign
        Dim design As New ExcelDesign With {.ConfigType = ConfigType.EXCEL, .ReportFormat = XlDirection.Row, .DesignType = XlDesignType.Default, .OutputFile = New XlOutFile}
        For Each prop As XlPropName In [Enum].GetValues(GetType(XlPropName))
            design.Report.Add(New Excel_Report With {.Name = prop, .Description = prop.ToString})
        Next
        For Each placed In {(XlPropName.Skipped, "A"), (XlPropName.ID, "B"), (XlPropName.NOM, "C"), (XlPropName.Actual, "D")}
            design.Report(placed.Item1).Use = True
            design.Report(placed.Item1).Column = placed.Item2
        Next
        design.Report(XlPropName.Skipped).Row = "5-9"
        Return design
    End Function

    ''' <summary>A workbook with the master sheet the reports are copied from.</summary>
    Private Function Workbook(name As String) As String
        Dim file = Path.Combine(folder, name)
        Dim book As New XSSFWorkbook()
        book.CreateSheet("Master").CreateRow(0).CreateCell(0).SetCellValue("Inspection report")
        Using stream As New FileStream(file, FileMode.Create)
            book.Write(stream)
        End Using
        Return file
    End Function

    Private Shared Function ReadBook(file As String) As IWorkbook
        Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
            Return New XSSFWorkbook(stream)
        End Using
    End Function

    ''' <summary>The texts of one row's cells from column first to column last.</summary>
    Private Shared Function Cells(sheet As ISheet, row As Integer, first As String, last As String) As String()
        Dim cols = Enumerable.Range(AscW(first) - AscW("A"), AscW(last) - AscW(first) + 1)
        Return cols.Select(Function(c) sheet.GetRow(row - 1)?.GetCell(c)?.ToString()).ToArray()
    End Function

#End Region

End Class
