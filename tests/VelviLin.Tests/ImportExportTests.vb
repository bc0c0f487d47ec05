Imports System.Reflection
Imports VelviLin

''' <summary>
''' The file jobs: Q-DAS and Quindos files read into AllDimensions by the main window's ImportData,
''' the ASCII report written from them by its ExportAscii, and the ASCII and Excel design files
''' (an old .cfg converted to JSON).
''' </summary>
Public Class ImportExportTests

    ''' <summary>
    ''' The main window with the globals as its start leaves them: LoadSettings gives QdasIdFrom
    ''' its three empty slots.
    ''' </summary>
    Private Shared Function NewMainWindow() As FormFirst
        EnsureWorkingPath()
        Dim form As New FormFirst()
        ResetProgramState()
        AppSettings.QDAS.QdasIdFrom = New List(Of String) From {"", "", ""}
        Return form
    End Function

    Private Shared Sub CallPrivate(form As FormFirst, name As String, ParamArray args As Object())
        GetType(FormFirst).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, args)
    End Sub

    ''' <summary>
    ''' What OpenFile does once the files are chosen in the dialog of the import icon.
    ''' </summary>
    Private Shared Sub Import(form As FormFirst, type As ImportType, ParamArray files As String())
        AppSettings.Import = type
        CallPrivate(form, "ImportData", New Object() {files})
    End Sub

    Private Shared ReadOnly QdasHeader As String() = {
        "K0100 2", "K1001 Bracket", "K1002 Rev B", "K1004 A-123",
        "K2001/1 D1", "K2002/1 Diameter", "K2101/1 10.0", "K2112/1 -0,1", "K2113/1 0.2", "K2142/1 mm",
        "K2001/2 L1", "K2002/2 Length", "K2101/2 25.0", "K2112/2 -0.05", "K2113/2 0.05"}

    ''' <summary>
    ''' A value row: per characteristic the value, its attribute (K0002) and date/time (K0004),
    ''' apart by Chr(20); characteristics apart by Chr(15).
    ''' </summary>
    Private Shared Function QdasValues(ParamArray values As String()) As String
        Return String.Join(ChrW(15), values.Select(Function(v) String.Join(ChrW(20), v, "0", "01.03.2024/10:15:00")))
    End Function

    ''' <summary>
    ''' A .dfq holds keys and values; a .dfd holds the keys and its sibling .dfx the values.
    ''' </summary>
    <Theory>
    <InlineData(".dfq")>
    <InlineData(".dfd")>
    Public Sub QdasFileIsImported(extension As String)
        Using form = NewMainWindow()
            Dim file = Path.Combine(NewTempFolder(), "part" & extension)
            Dim values = QdasValues("10.05", "25.08")
            If extension = ".dfq" Then
                IO.File.WriteAllLines(file, QdasHeader.Concat({values}))
            Else
                IO.File.WriteAllLines(file, QdasHeader)
                IO.File.WriteAllLines(Path.ChangeExtension(file, ".dfx"), {values})
            End If

            Import(form, ImportType.QDAS, file)

            Assert.Equal(1, AllDimensions.Count)
            With AllDimensions(0)
                Assert.Equal(file, .DFileName)
                Assert.Equal("Bracket", .DPartDescript)
                Assert.Equal("Rev B", .DPartAmendment)
                Assert.Equal("A-123", .DPartNumber)
                Dim d1 = .Characteristics(0), l1 = .Characteristics(1)
                Assert.Equal({"D1", "L1"}, {d1.DisplayID, l1.DisplayID})
                Assert.Equal({10.0, -0.1, 0.2, 10.05}, {d1.NOM, d1.LTOL, d1.UTOL, d1.MEAS})
                Assert.Equal({25.0, -0.05, 0.05, 25.08}, {l1.NOM, l1.LTOL, l1.UTOL, l1.MEAS})
                Assert.Equal("mm", d1.Unit)
                Assert.Equal("Diameter", d1.Feat1)
                Assert.Equal("01.03.2024", d1.StrDate)
                Assert.Equal("10:15:00", d1.StrTime)
                ' Within tolerance (grade 1) and 0.03 above it (grade 3); both selected.
                Assert.Equal(0.0, d1.OOT)
                Assert.Equal(0.03, l1.OOT, 6)
                Assert.Equal({1, 3}, {d1.Quantity, l1.Quantity})
                Assert.True(d1.Selected AndAlso l1.Selected)
            End With
            ' The header keys and the measured values are the file's traces.
            Dim traces = FileTraces(0)
            Assert.Contains(traces, Function(t) t.Name = "K1001" AndAlso t.Value = "Bracket")
            Assert.Contains(traces, Function(t) t.Name = "K0004/2" AndAlso t.Value = "01.03.2024/10:15:00")
            ' Binding the file list selected the file, and PrepareData took its characteristics.
            Assert.Equal(0, ListIndex)
            Assert.Equal(2, UsedCharList.Count)
        End Using
    End Sub

    <Fact>
    Public Sub QdasFileWithTwoMeasurementsGivesTwoParts()
        Using form = NewMainWindow()
            Dim file = Path.Combine(NewTempFolder(), "part.dfq")
            IO.File.WriteAllLines(file, QdasHeader.Concat({"K0001/1 10.05", "K0001/2 25.08", "K0001/1 10.12", "K0001/2 25.01"}))

            Import(form, ImportType.QDAS, file)

            Assert.Equal({"part_(001).dfq", "part_(002).dfq"}, AllDimensions.Select(Function(d) Path.GetFileName(d.DFileName)))
            Assert.Equal({10.05, 25.08}, AllDimensions(0).Characteristics.Select(Function(c) c.MEAS))
            Assert.Equal({10.12, 25.01}, AllDimensions(1).Characteristics.Select(Function(c) c.MEAS))
            ' The second measurement takes the part header and the characteristics' design data.
            Assert.Equal("A-123", AllDimensions(1).DPartNumber)
            Assert.Equal({25.0, -0.05, 0.05}, {AllDimensions(1).Characteristics(1).NOM, AllDimensions(1).Characteristics(1).LTOL, AllDimensions(1).Characteristics(1).UTOL})
            Assert.Equal("L1", AllDimensions(1).Characteristics(1).DisplayID)
            Assert.Equal(2, FileTraces.Count)
            Assert.Contains(FileTraces(1), Function(t) t.Name = "K0001/2" AndAlso t.Value = "25.01")
        End Using
    End Sub

    ''' <summary>
    ''' On a system whose culture writes decimals with a comma, the dot of the file's keyed values
    ''' is still the decimal point.
    ''' </summary>
    <Fact>
    Public Sub QdasKeyValuesAreReadUnderACommaCulture()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Using form = NewMainWindow()
                Dim file = Path.Combine(NewTempFolder(), "part.dfq")
                IO.File.WriteAllLines(file, QdasHeader.Concat({"K0001/1 10.05", "K0001/2 25.08"}))

                Import(form, ImportType.QDAS, file)

                Dim d1 = AllDimensions(0).Characteristics(0)
                Assert.Equal({10.0, -0.1, 0.2, 10.05}, {d1.NOM, d1.LTOL, d1.UTOL, d1.MEAS})
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>
    ''' K2004 = 1 shifts the fields after the value by two; a value row whose piece has no such
    ''' fields still gives every characteristic its value, without an error box.
    ''' </summary>
    <Fact>
    Public Sub QdasValueRowWithK2004IsReadWhole()
        Using form = NewMainWindow()
            Dim file = Path.Combine(NewTempFolder(), "part.dfq")
            IO.File.WriteAllLines(file, QdasHeader.Concat({"K2004/1 1", QdasValues("10.05", "25.08")}))

            Dim boxes = MessageBoxesDuring(Sub() Import(form, ImportType.QDAS, file))

            Assert.Empty(boxes)
            Assert.Equal({10.05, 25.08}, AllDimensions(0).Characteristics.Select(Function(c) c.MEAS))
        End Using
    End Sub

    <Fact>
    Public Sub QuindosFileIsImported()
        Using form = NewMainWindow()
            Dim file = Path.Combine(NewTempFolder(), "part.txt")
            IO.File.WriteAllLines(file, {
                "2024-03-01 ! Date Fld=$f", "10:15:00 ! Time Fld=$g",
                "A-123 ! Part number Fld=$C", "Bracket ! Part name Fld=$D", "Rev B ! Amendment Fld=$A", "Smith ! Operator Fld=$O",
                "12.X;10.000;10.050;0.200;-0.100;0;0.000;mm;109;hole",
                "12.Y;20.000;20.300;0.200;-0.100;0;0.100;mm;109;hole",
                "13.D;5.000;4.950;0.020;-0.020;0;-0.030;mm;0;pin"})

            Import(form, ImportType.QUINDOS, file)

            Assert.Equal(1, AllDimensions.Count)
            With AllDimensions(0)
                Assert.Equal("A-123", .DPartNumber)
                Assert.Equal("Bracket", .DPartDescript)
                Assert.Equal("Rev B", .DPartAmendment)
                Assert.Equal({"12.X", "12.Y", "13.D"}, .Characteristics.Select(Function(c) c.DisplayID))
                Assert.Equal({1, 2, 1}, .Characteristics.Select(Function(c) c.DimItemCounter))
                Dim y = .Characteristics(1)
                Assert.Equal({20.0, 20.3, 0.2, -0.1, 0.1}, {y.NOM, y.MEAS, y.UTOL, y.LTOL, y.OOT})
                Assert.Equal(0.3, y.DEV, 6)
                Assert.Equal("mm", y.Unit)
                Assert.Equal("POSITN", y.DimType)
                Assert.Equal("hole", y.Comm)
                Assert.Equal("2024-03-01", y.StrDate)
                Assert.Equal("10:15:00", y.StrTime)
            End With
            Assert.Contains(FileTraces(0), Function(t) t.Name = "$O" AndAlso t.Value = "Smith" AndAlso t.Descr = "Operator")
            Assert.Equal(3, UsedCharList.Count)
        End Using
    End Sub

    ''' <summary>
    ''' A .dfd is read only together with its .dfx; without it nothing is imported and no message
    ''' is shown.
    ''' </summary>
    <Fact>
    Public Sub DfdWithoutDfxIsNotImported()
        ResetProgramState()
        Dim file = Path.Combine(NewTempFolder(), "part.dfd")
        IO.File.WriteAllLines(file, QdasHeader)

        Assert.False(ImportQdasFile(file, Nothing))
        Assert.Empty(AllDimensions)
    End Sub

    <Fact>
    Public Sub AsciiReportIsWrittenFromImportedData()
        Using form = NewMainWindow()
            Dim file = Path.Combine(NewTempFolder(), "part.dfq")
            IO.File.WriteAllLines(file, QdasHeader.Concat({QdasValues("10.05", "25.08")}))
            Import(form, ImportType.QDAS, file)

            ' The program writes only below a drive (CanCreatePath wants ":\"); under Mono that is
            ' a folder whose name holds the drive.
            Dim outFolder = Path.Combine(NewTempFolder(), "X:\out")
            Directory.CreateDirectory(outFolder)
            Dim columns = DescriptAscReportDesign()
            AsciiReport = New AsciiDesign With {.ConfigType = ConfigType.ASCII}
            With AsciiReport
                .OutputFile.Path = outFolder
                ' Part description and part number make the name.
                .OutputFile.Name = New List(Of String) From {LangString("CbAscOutputFileNameItem0"), LangString("CbAscOutputFileNameItem1")}
                .HeaderTraceFields.eg.Add(New Asc_Header With {.Name = "K1001", .Description = "Part"})
                For Each column In {"ID", "NOM", "MEAS", "OOT"}
                    .OutputValues.AscValue.Add(New Asc_Values With {.ID = columns(column)})
                Next
            End With
            LicenseValid = True
            AppSettings.Export = ExportType.ASCII

            CallPrivate(form, "ExportAscii", False)

            Dim written = Path.Combine(outFolder, "Bracket_A-123.csv")
            Assert.Equal({
                "Part;Bracket",
                String.Join(";", columns("ID"), columns("NOM"), columns("MEAS"), columns("OOT")),
                "D1;10.000;10.050;0.000",
                "L1;25.000;25.080;0.030"}, IO.File.ReadAllLines(written))
        End Using
    End Sub

    ''' <summary>
    ''' Exports the ID column of the imported part, licensed, as an ASCII report into outFolder, its
    ''' name made of names and a counter; returns the texts of the message boxes shown.
    ''' </summary>
    Private Shared Function ExportCountedAscii(form As FormFirst, outFolder As String, ParamArray names As String()) As List(Of String)
        AsciiReport = New AsciiDesign With {.ConfigType = ConfigType.ASCII}
        AsciiReport.OutputFile.Path = outFolder
        AsciiReport.OutputFile.Name = names.ToList
        AsciiReport.OutputFile.UseCounter = True
        AsciiReport.OutputValues.AscValue.Add(New Asc_Values With {.ID = DescriptAscReportDesign()("ID")})
        LicenseValid = True
        AppSettings.Export = ExportType.ASCII
        Return MessageBoxesDuring(Sub() CallPrivate(form, "ExportAscii", False))
    End Function

    ''' <summary>
    ''' With the counter on, the next report follows the highest one already in the folder, in
    ''' whatever order the folder lists them, and overwrites none.
    ''' </summary>
    <Fact>
    Public Sub AsciiReportCounterFollowsHighestReportInFolder()
        Using form = NewMainWindow()
            Dim file = Path.Combine(NewTempFolder(), "part.dfq")
            IO.File.WriteAllLines(file, QdasHeader.Concat({QdasValues("10.05", "25.08")}))
            Import(form, ImportType.QDAS, file)
            Dim outFolder = Path.Combine(NewTempFolder(), "X:\out")
            Directory.CreateDirectory(outFolder)
            For Each n In {"0001", "0002", "0005", "0003", "0004"}
                IO.File.WriteAllText(Path.Combine(outFolder, $"Bracket_A-123_{n}.csv"), n)
            Next

            ExportCountedAscii(form, outFolder, LangString("CbAscOutputFileNameItem0"), LangString("CbAscOutputFileNameItem1"))

            Assert.Equal("0005", IO.File.ReadAllText(Path.Combine(outFolder, "Bracket_A-123_0005.csv")))
            Assert.True(IO.File.Exists(Path.Combine(outFolder, "Bracket_A-123_0006.csv")))
        End Using
    End Sub

    ''' <summary>
    ''' A part number with a character that file names can't hold continues the series of its
    ''' cleaned name, and a name entry that no language knows adds nothing.
    ''' </summary>
    <Fact>
    Public Sub AsciiReportCounterFollowsCleanedNameBesideUnknownEntry()
        Using form = NewMainWindow()
            Dim file = Path.Combine(NewTempFolder(), "part.dfq")
            IO.File.WriteAllLines(file, QdasHeader.Select(Function(l) l.Replace("A-123", "A/123")).Concat({QdasValues("10.05", "25.08")}))
            Import(form, ImportType.QDAS, file)
            Dim outFolder = Path.Combine(NewTempFolder(), "X:\out")
            Directory.CreateDirectory(outFolder)
            IO.File.WriteAllText(Path.Combine(outFolder, "Bracket_A_123_0001.csv"), "0001")

            Dim boxes = ExportCountedAscii(form, outFolder, LangString("CbAscOutputFileNameItem0"), "Unknown", LangString("CbAscOutputFileNameItem1"))

            Assert.Empty(boxes)
            Assert.Equal("0001", IO.File.ReadAllText(Path.Combine(outFolder, "Bracket_A_123_0001.csv")))
            Assert.True(IO.File.Exists(Path.Combine(outFolder, "Bracket_A_123_0002.csv")))
        End Using
    End Sub

    <Fact>
    Public Sub AsciiDesignIsSavedAndLoaded()
        ResetProgramState()
        Dim file = Path.Combine(NewTempFolder(), "report.json")
        Dim design As New AsciiDesign With {.Separator = vbTab, .SkippedChar = "-", .FeatureFilter = 1}
        design.OutputFile.Name = New List(Of String) From {"Complete", "Name"}
        design.OutputFile.FileExtension = "txt"
        design.OutputFile.UseCounter = True
        design.OutputValues.AscValue.Add(New Asc_Values With {.Num = 1, .ID = "first"})
        design.HeaderTraceFields.eg.Add(New Asc_Header With {.Name = "$C", .Description = "Part number"})

        ' BtSaveAscConfig stamps the type, LoadAsciiConfig reads the file and keeps it when the
        ' type is ASCII.
        design.ConfigType = ConfigType.ASCII
        JsonHandling.WriteJsonFile(file, design, False)
        Dim loaded = GetAsciiReport(file)

        Assert.Equal(ConfigType.ASCII, loaded.ConfigType)
        Assert.Equal(vbTab, loaded.Separator)
        Assert.Equal("-", loaded.SkippedChar)
        Assert.Equal(1, loaded.FeatureFilter)
        Assert.Equal({"Complete", "Name"}, loaded.OutputFile.Name)
        Assert.Equal(".txt", loaded.OutputFile.FileExtension)
        Assert.True(loaded.OutputFile.UseCounter)
        Assert.Equal("first", loaded.OutputValues.AscValue.Single().ID)
        Assert.Equal("Part number", loaded.HeaderTraceFields.eg.Single().Description)
    End Sub

    <Fact>
    Public Sub ExcelDesignIsSavedAndLoaded()
        ResetProgramState()
        Dim file = Path.Combine(NewTempFolder(), "sheet.json")
        Dim design As New ExcelDesign With {.ReportFormat = XlDirection.Column, .SheetName = "Report", .DesignType = XlDesignType.XlDesign1}
        For Each name As XlPropName In [Enum].GetValues(GetType(XlPropName))
            design.Report.Add(New Excel_Report With {.Name = name, .Description = name.ToString, .Use = name = XlPropName.NOM, .Column = "C", .Row = "5"})
        Next
        design.TraceFields.HeaderTraceFields.Add(New XlHeaderTraceField With {.Name = "K1001", .XlColumn = "B", .XlRow = "2", .Use = True})

        design.ConfigType = ConfigType.EXCEL
        JsonHandling.WriteJsonFile(file, design, False)
        Dim loaded = GetExcelReport(file)

        Assert.Equal(ConfigType.EXCEL, loaded.ConfigType)
        Assert.Equal(XlDirection.Column, loaded.ReportFormat)
        Assert.Equal(XlDesignType.XlDesign1, loaded.DesignType)
        Assert.Equal("Report", loaded.SheetName)
        Assert.Equal(design.Report.Count, loaded.Report.Count)
        Assert.True(loaded.Report(XlPropName.NOM).Use)
        Assert.Equal("K1001", loaded.TraceFields.HeaderTraceFields.Single().Name)
    End Sub

    ''' <summary>
    ''' A design saved before the Axis and BON rows existed gets them at their places.
    ''' </summary>
    <Fact>
    Public Sub OlderExcelDesignGetsAxisAndBonusRows()
        ResetProgramState()
        Dim file = Path.Combine(NewTempFolder(), "old.json")
        Dim design As New ExcelDesign With {.ConfigType = ConfigType.EXCEL}
        For Each name As XlPropName In [Enum].GetValues(GetType(XlPropName))
            If name <> XlPropName.Axis AndAlso name <> XlPropName.BON Then design.Report.Add(New Excel_Report With {.Name = name, .Use = True})
        Next
        JsonHandling.WriteJsonFile(file, design, False)

        Dim loaded = GetExcelReport(file)

        Assert.Equal([Enum].GetNames(GetType(XlPropName)), loaded.Report.Select(Function(r) r.Name.ToString))
        Assert.False(loaded.Report(XlPropName.Axis).Use)
        Assert.False(loaded.Report(XlPropName.BON).Use)
    End Sub

    ''' <summary>
    ''' An old Excel configuration: fixed line places for the report rows (line 12 the direction),
    ''' then for n header fields n rows and n columns from line 22, report 0 and the plot and sort
    ''' pairs, and after [KOPFDATEN] the field names.
    ''' </summary>
    Private Shared Function CfgLines(direction As String) As String()
        Dim lines = Enumerable.Repeat("NOTUSED", 35).ToArray()
        lines(2) = "B"                                  ' output file (report 1)
        lines(10) = "3" : lines(11) = "20"              ' recording (report 7 or 11)
        lines(12) = direction
        lines(13) = "4"                                 ' variants (report 5), on the crossing axis
        lines(15) = "E" : lines(16) = "F"               ' class hits (report 16)
        lines(22) = "VM1" : lines(23) = "2"             ' rows of the two header fields
        lines(24) = "H" : lines(25) = "I"               ' their columns
        lines(27) = "30" : lines(28) = "K"              ' plot peak (report 18): row, column
        Return lines.Concat({"[KOPFDATEN]", "Operator", "Machine"}).ToArray()
    End Function

    <Theory>
    <InlineData("0", XlDirection.Column)>
    <InlineData("-1", XlDirection.Row)>
    Public Sub CfgIsConvertedToJsonDesign(directionLine As String, direction As XlDirection)
        ResetProgramState()
        Dim cfg = Path.Combine(NewTempFolder(), "sheet.cfg")
        File.WriteAllLines(cfg, CfgLines(directionLine))

        ' LoadExcelConfig converts a .cfg and reads the design from the .json beside it.
        CfgToJson.Convert(cfg)
        Dim design = GetExcelReport(Path.ChangeExtension(cfg, ".json"))

        Dim cell = Function(r As Excel_Report) If(r.Use, r.Row & "|" & r.Column, "unused")
        Assert.Equal(ConfigType.EXCEL, design.ConfigType)
        Assert.Equal(direction, design.ReportFormat)
        Assert.Equal(DescriptXlReportDesign().Count, design.Report.Count)
        Assert.Equal("unused", cell(design.Report(0)))
        Assert.Equal("unused", cell(design.Report(8)))
        Assert.Equal("30|K", cell(design.Report(18)))
        If direction = XlDirection.Column Then
            Assert.Equal("|B", cell(design.Report(1)))
            Assert.Equal("4|", cell(design.Report(5)))
            Assert.Equal("20-3|", cell(design.Report(7)))
            Assert.Equal("|E,F", cell(design.Report(16)))
        Else
            Assert.Equal("B|", cell(design.Report(1)))
            Assert.Equal("|4", cell(design.Report(5)))
            Assert.Equal("20-3|", cell(design.Report(11)))
            Assert.Equal("E,F|", cell(design.Report(16)))
        End If
        Dim fields = design.TraceFields.HeaderTraceFields
        Assert.Equal({"Operator", "Machine"}, fields.Select(Function(f) f.Name))
        Assert.Equal({"*1", "2"}, fields.Select(Function(f) f.XlRow))
        Assert.Equal({"H", "I"}, fields.Select(Function(f) f.XlColumn))
    End Sub

    ''' <summary>
    ''' The measured values' column (line 7) is taken only when line 7 itself is in use, and a
    ''' class-hit line marked notused in lower case is left out.
    ''' </summary>
    <Fact>
    Public Sub CfgLinesNotInUseAreLeftOut()
        ResetProgramState()
        Dim cfg = Path.Combine(NewTempFolder(), "sheet.cfg")
        Dim lines = CfgLines("0")
        lines(6) = "D" : lines(17) = "notused"
        File.WriteAllLines(cfg, lines)

        Dim design = CfgToJson.Convert(cfg)

        Assert.False(design.Report(XlPropName.Actual).Use)
        Assert.Equal("E,F", design.Report(16).Column)
    End Sub

    ''' <summary>
    ''' An empty .cfg or one with an unknown direction gives an empty design and no .json.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub UnusableCfgIsNotConverted(hasLines As Boolean)
        ResetProgramState()
        Dim cfg = Path.Combine(NewTempFolder(), "sheet.cfg")
        File.WriteAllLines(cfg, If(hasLines, CfgLines("1"), {}))

        Dim design = CfgToJson.Convert(cfg)

        Assert.Empty(design.Report)
        Assert.False(File.Exists(Path.ChangeExtension(cfg, ".json")))
    End Sub

End Class
