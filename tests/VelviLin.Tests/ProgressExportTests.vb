Imports System.ComponentModel
Imports System.Reflection
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel
Imports VelviLin
Imports VelviLin.Progress

''' <summary>
''' The Excel export through the spreadsheet library (Excel is not installed here), started as the
''' main window's export does once the user has picked the workbook: FormFirst.ExportExcel with the
''' workbook's path. Each test makes its template with NPOI and reads the written workbook back
''' cell by cell.
''' </summary>
Public Class ProgressExportTests

#Region "Program state, template and read-back"

    ''' <summary>
    ''' The main window, with the globals as the program's start leaves them and the licence valid.
    ''' The Excel export button sets the export type before the export runs.
    ''' </summary>
    Private Shared Function NewForm() As FormFirst
        EnsureWorkingPath()
        Dim form As New FormFirst
        ResetProgramState()
        LicenseValid = True
        AppSettings.Import = ImportType.QDAS
        AppSettings.Export = ExportType.EXCEL
        Return form
    End Function

    ''' <summary>
    ''' An Excel design as CreateEmptyReportData makes it (one unused row per description, the
    ''' characteristic row in use), for the library path, as the program leaves it where Excel is
    ''' not installed. The layout radio buttons set ExcelColumnFormat with the direction.
    ''' </summary>
    Private Shared Sub NewDesign(design As XlDesignType, format As XlDirection)
        ExcelReport = New ExcelDesign With {.ConfigType = ConfigType.EXCEL, .ReportFormat = format, .DesignType = design,
                                            .UseExcelInterop = False, .Report = New BindingList(Of Excel_Report)}
        Dim keys As List(Of String) = DescriptXlReportDesign.Values.ToList
        For i = 0 To keys.Count - 1
            ExcelReport.Report.Add(New Excel_Report With {.Name = CType(i, XlPropName), .Description = keys(i), .Use = False, .Column = String.Empty, .Row = String.Empty})
        Next
        ExcelReport.Report(7).Use = True
        AppSettings.EXCEL.ExcelColumnFormat = (format = XlDirection.Column)
    End Sub

    Private Shared Sub Place(name As XlPropName, column As String, row As String)
        With ExcelReport.Report(CInt(name))
            .Use = True
            .Column = column
            .Row = row
        End With
    End Sub

    ''' <summary>
    ''' One imported part of three characteristics with the values a Q-DAS import leaves (D2 is out
    ''' of tolerance), its trace fields, and the file list with the part selected, as the import
    ''' and the file list's selection leave them.
    ''' </summary>
    Private Shared Sub LoadPart(form As FormFirst)
        Dim part As New CharacteristicsList With {.DFileName = "part.dfq", .DPartDescript = "Shaft", .DPartNumber = "P-100", .DPartAmendment = "B"}
        For Each v In {({"D1", 10.0, 0.1, -0.1, 10.05}), ({"D2", 20.0, 0.2, -0.2, 20.3}), ({"D3", 5.0, 0.05, -0.05, 4.99})}
            Dim c As New Characteristic With {.ID = v(0), .DisplayID = v(0), .FullID = v(0), .NOM = v(1), .UTOL = v(2), .LTOL = v(3), .MEAS = v(4),
                                              .DEV = v(4) - v(1), .MIN = v(1) + v(3), .MAX = v(1) + v(2), .Marked = True, .Selected = True,
                                              .StrDate = "2024-05-06", .StrTime = "10:20:30"}
            c.OOT = If(c.MEAS > c.MAX, c.MEAS - c.MAX, If(c.MEAS < c.MIN, c.MEAS - c.MIN, 0))
            c.Quantity = GetQuantity(c)
            part.Characteristics.Add(c)
        Next
        ' Selected while the part list is still empty, so the selection does not redraw the view.
        form.CbFileName.Items.Add(part.DFileName)
        form.CbFileName.SelectedIndex = 0
        AllDimensions.Add(part)
        FileTraces.Add(New List(Of ClsTrace) From {New ClsTrace With {.Name = "Operator", .Value = "Ann"}, New ClsTrace With {.Name = "Machine", .Value = "CMM-1"}})
        UsedDimensions = AllDimensions.ToList
        UsedCharList = part.Characteristics.ToList
    End Sub

    ''' <summary>
    ''' Report.xlsx in folder, with one sheet that holds "Part" in A1.
    ''' </summary>
    Private Shared Function MakeTemplate(folder As String, sheetName As String) As String
        Dim file As String = Path.Combine(folder, "Report.xlsx")
        Dim wb As New XSSFWorkbook
        wb.CreateSheet(sheetName).CreateRow(0).CreateCell(0).SetCellValue("Part")
        Using fs As New FileStream(file, FileMode.Create)
            wb.Write(fs)
        End Using
        Return file
    End Function

    Private Shared Sub ExportExcel(form As FormFirst, file As String, Optional all As Boolean = False)
        GetType(FormFirst).GetMethod("ExportExcel", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, New Object() {file, all})
    End Sub

    Private Shared Function ReadBook(file As String) As IWorkbook
        Using fs As New FileStream(file, FileMode.Open, FileAccess.Read)
            Return New XSSFWorkbook(fs)
        End Using
    End Function

    Private Shared Function SheetNames(wb As IWorkbook) As String()
        Return Enumerable.Range(0, wb.NumberOfSheets).Select(Function(i) wb.GetSheetName(i)).ToArray
    End Function

    ''' <summary>
    ''' The value of the cell at address ("B5"): a Double, a Date, a String, or Nothing when empty.
    ''' </summary>
    Private Shared Function Value(sheet As ISheet, address As String) As Object
        Dim ref As New NPOI.SS.Util.CellReference(address)
        Dim c As ICell = sheet.GetRow(ref.Row)?.GetCell(ref.Col)
        If c Is Nothing Then Return Nothing
        Select Case c.CellType
            Case CellType.Numeric
                If DateUtil.IsCellDateFormatted(c) Then Return c.DateCellValue
                Return c.NumericCellValue
            Case CellType.String
                Return c.StringCellValue
            Case Else
                Return Nothing
        End Select
    End Function

    Private Shared Function Values(sheet As ISheet, ParamArray addresses As String()) As Object()
        Return addresses.Select(Function(a) Value(sheet, a)).ToArray
    End Function

    Private Shared Function ReportSheet(report As Integer, page As Integer) As String
        Return $"{LangString("Excel_ReportName", False)}_{report}.{page}"
    End Function

#End Region

    <Fact>
    Public Sub DefaultAppendsReportSheetByRowAndKeepsIdSheet()
        Dim form = NewForm()
        NewDesign(XlDesignType.Default, XlDirection.Row)
        Place(XlPropName.Skipped, "A", "5-9")
        Place(XlPropName.Number, "A", "")
        Place(XlPropName.ID, "B", "")
        Place(XlPropName.NOM, "C", "")
        Place(XlPropName.Actual, "F-H", "")
        Place(XlPropName.DPartDescription, "B", "1")
        LoadPart(form)
        Dim folder = NewTempFolder()
        Dim file = MakeTemplate(folder, "Master")

        ExportExcel(form, file)
        AllDimensions(0).Characteristics(0).MEAS = 10.02
        ExportExcel(form, file)

        ' Both runs went into the chosen workbook: its ID sheet was found unchanged.
        Assert.Equal({file}, Directory.GetFiles(folder))
        Assert.Equal(LangString("Status_ExcelFileWritten", False).Replace("{0}", file), form.StatusFirst.Text)
        Dim wb = ReadBook(file)
        Assert.Equal({"ID", "Master", ReportSheet(1, 1)}, SheetNames(wb))
        Dim ids = wb.GetSheet("ID")
        Assert.Equal(New Object() {"ID", "NOM", "UTOL", "LTOL"}, Values(ids, "A1", "B1", "C1", "D1"))
        Assert.Equal(New Object() {"D2", 20.0, 0.2, -0.2}, Values(ids, "A3", "B3", "C3", "D3"))
        Assert.Null(Value(ids, "A5"))
        Dim rep = wb.GetSheet(ReportSheet(1, 1))
        Assert.Equal("Part", Value(rep, "A1"))
        Assert.Equal("Shaft", Value(rep, "B1"))
        Assert.Equal(New Object() {1.0, 2.0, 3.0}, Values(rep, "A5", "A6", "A7"))
        Assert.Equal(New Object() {"D1", "D2", "D3"}, Values(rep, "B5", "B6", "B7"))
        Assert.Equal(New Object() {10.0, 20.0, 5.0}, Values(rep, "C5", "C6", "C7"))
        Assert.Equal(New Object() {10.05, 20.3, 4.99}, Values(rep, "F5", "F6", "F7"))
        Assert.Equal(New Object() {10.02, 20.3, 4.99}, Values(rep, "G5", "G6", "G7"))
        Assert.Null(Value(rep, "H5"))
        Assert.Null(Value(rep, "A8"))
        Assert.Null(Value(wb.GetSheet("Master"), "F5"))
    End Sub

    <Fact>
    Public Sub DefaultAppendsReportSheetByColumn()
        Dim form = NewForm()
        NewDesign(XlDesignType.Default, XlDirection.Column)
        Place(XlPropName.Skipped, "B-E", "2")
        Place(XlPropName.ID, "", "3")
        Place(XlPropName.NOM, "", "4")
        Place(XlPropName.Date, "A", "")
        Place(XlPropName.Actual, "", "6-8")
        LoadPart(form)
        Dim file = MakeTemplate(NewTempFolder(), "Master")

        ExportExcel(form, file)

        Dim wb = ReadBook(file)
        Assert.Equal({"ID", "Master", ReportSheet(1, 1)}, SheetNames(wb))
        Dim rep = wb.GetSheet(ReportSheet(1, 1))
        Assert.Equal(New Object() {"D1", "D2", "D3"}, Values(rep, "B3", "C3", "D3"))
        Assert.Equal(New Object() {10.0, 20.0, 5.0}, Values(rep, "B4", "C4", "D4"))
        Assert.Equal(New Object() {10.05, 20.3, 4.99}, Values(rep, "B6", "C6", "D6"))
        Assert.Equal(#5/6/2024#, Value(rep, "A6"))
        Assert.Null(Value(rep, "E6"))
        Assert.Null(Value(rep, "B7"))
    End Sub

    ''' <summary>
    ''' By column, the ID row given with the characteristics' columns (B-D, row 3) takes the IDs in
    ''' that row.
    ''' </summary>
    <Fact>
    Public Sub DefaultByColumnWritesIdsIntoTheRowGivenWithTheirColumns()
        Dim form = NewForm()
        NewDesign(XlDesignType.Default, XlDirection.Column)
        Place(XlPropName.Skipped, "B-E", "2")
        Place(XlPropName.ID, "B-D", "3")
        Place(XlPropName.Actual, "", "6-8")
        LoadPart(form)
        Dim file = MakeTemplate(NewTempFolder(), "Master")

        ExportExcel(form, file)

        Dim rep = ReadBook(file).GetSheet(ReportSheet(1, 1))
        Assert.Equal(New Object() {"D1", "D2", "D3"}, Values(rep, "B3", "C3", "D3"))
        Assert.Null(Value(rep, "B4"))
    End Sub

    ''' <summary>
    ''' By column, a run that finds every run row taken opens the next report sheet and writes its
    ''' date and values into that sheet's first run rows.
    ''' </summary>
    <Fact>
    Public Sub DefaultByColumnOpensNextReportSheetWhenTheRunsAreTaken()
        Dim form = NewForm()
        NewDesign(XlDesignType.Default, XlDirection.Column)
        Place(XlPropName.Skipped, "B-E", "2")
        Place(XlPropName.Date, "A", "")
        Place(XlPropName.Actual, "", "6-7")
        Place(XlPropName.DEV, "", "9-10")
        LoadPart(form)
        Dim file = MakeTemplate(NewTempFolder(), "Master")

        For run As Integer = 1 To 3
            AllDimensions(0).Characteristics(0).MEAS = 10 + run / 100
            AllDimensions(0).Characteristics(0).DEV = run / 100
            ExportExcel(form, file)
        Next

        Dim wb = ReadBook(file)
        Assert.Equal(New Object() {10.01, 10.02}, Values(wb.GetSheet(ReportSheet(1, 1)), "B6", "B7"))
        Dim rep = wb.GetSheet(ReportSheet(2, 1))
        Assert.Equal(New Object() {#5/6/2024#, 10.03, Nothing, 0.03, Nothing}, Values(rep, "A6", "B6", "B8", "B9", "B11"))
    End Sub

    ''' <summary>
    ''' A run that finds every run column of the last report taken opens the next report sheet;
    ''' the next export starts from the last report, not from the first.
    ''' </summary>
    <Fact>
    Public Sub DefaultOpensNextReportSheetWhenTheRunsAreTaken()
        Dim form = NewForm()
        NewDesign(XlDesignType.Default, XlDirection.Row)
        Place(XlPropName.Skipped, "A", "5-9")
        Place(XlPropName.ID, "B", "")
        Place(XlPropName.Actual, "F", "")
        LoadPart(form)
        Dim file = MakeTemplate(NewTempFolder(), "Master")

        For run As Integer = 1 To 3
            AllDimensions(0).Characteristics(0).MEAS = run
            ExportExcel(form, file)
        Next

        Dim wb = ReadBook(file)
        Assert.Equal({"ID", "Master", ReportSheet(1, 1), ReportSheet(2, 1), ReportSheet(3, 1)}, SheetNames(wb))
        For run As Integer = 1 To 3
            Dim rep = wb.GetSheet(ReportSheet(run, 1))
            Assert.Equal(CDbl(run), Value(rep, "F5"))
            Assert.Equal(20.3, Value(rep, "F6"))
            Assert.Null(Value(rep, "G5"))
        Next
    End Sub

    ''' <summary>
    ''' The export of all loaded files, the second with another nominal: its ID sheet differs, so
    ''' its values go into a copy of the workbook, on a report sheet of their own.
    ''' </summary>
    <Fact>
    Public Sub DefaultExportOfAllFilesWritesChangedPartIntoCopy()
        Dim form = NewForm()
        NewDesign(XlDesignType.Default, XlDirection.Row)
        Place(XlPropName.Skipped, "A", "5-9")
        Place(XlPropName.NOM, "C", "")
        Place(XlPropName.Actual, "F-H", "")
        LoadPart(form)
        LoadPart(form)
        AllDimensions(1).Characteristics(1).NOM = 21
        form.CbFileName.SelectedIndex = 1
        Dim folder = NewTempFolder()
        Dim file = MakeTemplate(folder, "Master")

        ' An error box would wait for a click: any that opens is closed, and the test fails.
        Dim boxes = MessageBoxesDuring(Sub() ExportExcel(form, file, True))

        Assert.Empty(boxes)
        Dim first = ReadBook(file).GetSheet(ReportSheet(1, 1))
        Assert.Equal(New Object() {10.0, 20.0, 5.0}, Values(first, "C5", "C6", "C7"))
        Assert.Equal(New Object() {10.05, 20.3, 4.99}, Values(first, "F5", "F6", "F7"))
        Assert.Null(Value(first, "G5"))
        Dim copy = ReadBook(Directory.GetFiles(folder, "Report_ID_*.xlsx").Single)
        Assert.Equal({"ID", "Master", ReportSheet(1, 1)}, SheetNames(copy))
        Dim second = copy.GetSheet(ReportSheet(1, 1))
        Assert.Equal(New Object() {10.0, 21.0, 5.0}, Values(second, "C5", "C6", "C7"))
        Assert.Equal(New Object() {10.05, 20.3, 4.99}, Values(second, "F5", "F6", "F7"))
    End Sub

    ''' <summary>
    ''' A template without the master sheet: the master is added empty after the ID sheet, the
    ''' user's sheet stays, the report sheet is made from the new master, and the status label
    ''' reports the written file (no message box).
    ''' </summary>
    <Fact>
    Public Sub DefaultAddsMissingMasterSheet()
        Dim form = NewForm()
        NewDesign(XlDesignType.Default, XlDirection.Row)
        Place(XlPropName.Skipped, "A", "5-9")
        Place(XlPropName.ID, "B", "")
        Place(XlPropName.Actual, "F-H", "")
        LoadPart(form)
        Dim file = MakeTemplate(NewTempFolder(), "Sheet1")

        ExportExcel(form, file)

        Assert.Equal(LangString("Status_ExcelFileWritten", False).Replace("{0}", file), form.StatusFirst.Text)
        Dim wb = ReadBook(file)
        Assert.Equal({"ID", "Master", "Sheet1", ReportSheet(1, 1)}, SheetNames(wb))
        Assert.Equal(0, wb.GetSheet("Master").PhysicalNumberOfRows)
        Assert.Equal("Part", Value(wb.GetSheet("Sheet1"), "A1"))
        Dim rep = wb.GetSheet(ReportSheet(1, 1))
        Assert.Null(Value(rep, "A1"))
        Assert.Equal(New Object() {"D1", "D2", "D3"}, Values(rep, "B5", "B6", "B7"))
        Assert.Equal(New Object() {10.05, 20.3, 4.99}, Values(rep, "F5", "F6", "F7"))
    End Sub

    ''' <summary>
    ''' Header trace fields in use are filled from the part's traces of that name (any case): "*"
    ''' stands for the run's column; a field not in use is left out.
    ''' </summary>
    <Fact>
    Public Sub HeaderTraceFieldsAreWritten()
        Dim form = NewForm()
        NewDesign(XlDesignType.Default, XlDirection.Row)
        Place(XlPropName.Skipped, "A", "5-9")
        Place(XlPropName.ID, "B", "")
        Place(XlPropName.Actual, "F-H", "")
        With ExcelReport.TraceFields.HeaderTraceFields
            .Add(New XlHeaderTraceField With {.Name = "OPERATOR", .XlColumn = "*", .XlRow = "2", .Use = True})
            .Add(New XlHeaderTraceField With {.Name = "Machine", .XlColumn = "B", .XlRow = "3", .Use = True})
            .Add(New XlHeaderTraceField With {.Name = "Machine", .XlColumn = "C", .XlRow = "3", .Use = False})
        End With
        LoadPart(form)
        Dim file = MakeTemplate(NewTempFolder(), "Master")

        ExportExcel(form, file)

        Dim rep = ReadBook(file).GetSheet(ReportSheet(1, 1))
        Assert.Equal("Ann", Value(rep, "F2"))
        Assert.Equal("CMM-1", Value(rep, "B3"))
        Assert.Null(Value(rep, "C3"))
        Assert.Null(Value(rep, "G2"))
    End Sub

    ''' <summary>
    ''' A header trace holding a date and time is written as that date and time.
    ''' </summary>
    <Fact>
    Public Sub DateTraceIsWrittenAsItsDate()
        Dim form = NewForm()
        NewDesign(XlDesignType.Default, XlDirection.Row)
        Place(XlPropName.Skipped, "A", "5-9")
        Place(XlPropName.ID, "B", "")
        Place(XlPropName.Actual, "F", "")
        ExcelReport.TraceFields.HeaderTraceFields.Add(New XlHeaderTraceField With {.Name = "Date", .XlColumn = "B", .XlRow = "2", .Use = True})
        LoadPart(form)
        FileTraces(0).Add(New ClsTrace With {.Name = "Date", .Value = "01/03/2024 10h15"})
        Dim file = MakeTemplate(NewTempFolder(), "Master")

        ExportExcel(form, file)

        Assert.Equal(New Date(2024, 3, 1, 10, 15, 0), Date.FromOADate(CDbl(Value(ReadBook(file).GetSheet(ReportSheet(1, 1)), "B2"))))
    End Sub

    ''' <summary>
    ''' Design 1 without date and time, by row: the IDs are written once, and each export takes the
    ''' next free measurement slot (two columns: MEAS and DEV) in the user's own sheet.
    ''' </summary>
    <Fact>
    Public Sub Design1WritesIntoNextFreeSlotByRow()
        Dim form = NewForm()
        NewDesign(XlDesignType.XlDesign1, XlDirection.Row)
        ExcelReport.SheetName = "Measures"
        Place(XlPropName.Skipped, "A", "4")
        Place(XlPropName.ID, "A", "")
        Place(XlPropName.NOM, "B", "")
        Place(XlPropName.Actual, "C", "")
        Place(XlPropName.DEV, "D", "")
        LoadPart(form)
        Dim folder = NewTempFolder()
        Dim file = MakeTemplate(folder, "Measures")

        ExportExcel(form, file)
        AllDimensions(0).Characteristics(2).MEAS = 5.01
        ExportExcel(form, file)

        Assert.Equal({file}, Directory.GetFiles(folder))
        Dim wb = ReadBook(file)
        Assert.Equal({"Measures"}, SheetNames(wb))
        Dim sh = wb.GetSheet("Measures")
        Assert.Equal("Part", Value(sh, "A1"))
        Assert.Equal(New Object() {"D1", "D2", "D3"}, Values(sh, "A4", "A5", "A6"))
        Assert.Equal(New Object() {10.0, 20.0, 5.0}, Values(sh, "B4", "B5", "B6"))
        Assert.Equal(New Object() {10.05, 20.3, 4.99}, Values(sh, "C4", "C5", "C6"))
        Assert.Equal(20.3 - 20.0, Value(sh, "D5"))
        Assert.Equal(New Object() {10.05, 20.3, 5.01}, Values(sh, "E4", "E5", "E6"))
        Assert.Equal(20.3 - 20.0, Value(sh, "F5"))
        Assert.Null(Value(sh, "G4"))
        Assert.Null(Value(sh, "A7"))
    End Sub

    ''' <summary>
    ''' The next part lists D2 before D1: the sheet's IDs stand in another order, so the warning is
    ''' shown and nothing is written beside the wrong IDs.
    ''' </summary>
    <Fact>
    Public Sub Design1RefusesIdsInAnotherOrder()
        Dim form = NewForm()
        NewDesign(XlDesignType.XlDesign1, XlDirection.Row)
        ExcelReport.SheetName = "Measures"
        Place(XlPropName.Skipped, "A", "4")
        Place(XlPropName.ID, "A", "")
        Place(XlPropName.Actual, "C", "")
        LoadPart(form)
        Dim file = MakeTemplate(NewTempFolder(), "Measures")
        ExportExcel(form, file)
        Dim chars = AllDimensions(0).Characteristics
        chars.Insert(0, chars(1))
        chars.RemoveAt(2)
        UsedCharList = chars.ToList

        Dim boxes = MessageBoxesDuring(Sub() ExportExcel(form, file))

        Assert.Equal({LangString("Msg_WrongSequence", False)}, boxes)
        Dim sh = ReadBook(file).GetSheet("Measures")
        Assert.Equal(New Object() {"D1", "D2"}, Values(sh, "A4", "A5"))
        Assert.Null(Value(sh, "D4"))
    End Sub

    <Fact>
    Public Sub Design1WritesIntoFreeSlotByColumn()
        Dim form = NewForm()
        NewDesign(XlDesignType.XlDesign1, XlDirection.Column)
        ExcelReport.SheetName = "Measures"
        Place(XlPropName.Skipped, "B", "1")
        Place(XlPropName.ID, "", "2")
        Place(XlPropName.NOM, "", "3")
        Place(XlPropName.Date, "A", "")
        Place(XlPropName.Actual, "", "5")
        Place(XlPropName.DEV, "", "6")
        LoadPart(form)
        Dim file = MakeTemplate(NewTempFolder(), "Measures")

        ExportExcel(form, file)

        Dim sh = ReadBook(file).GetSheet("Measures")
        Assert.Equal(New Object() {"D1", "D2", "D3"}, Values(sh, "B2", "C2", "D2"))
        Assert.Equal(New Object() {10.0, 20.0, 5.0}, Values(sh, "B3", "C3", "D3"))
        Assert.Equal(#5/6/2024#, Value(sh, "A5"))
        Assert.Equal(New Object() {10.05, 20.3, 4.99}, Values(sh, "B5", "C5", "D5"))
        Assert.Equal(20.3 - 20.0, Value(sh, "C6"))
        Assert.Null(Value(sh, "B7"))
    End Sub

    ''' <summary>
    ''' The measurement-number dialog's check, as OK runs it (the dialog is not shown): a number
    ''' whose slot is taken is refused with a warning naming it and the number asked before, the
    ''' same number again overwrites, and a free slot is taken at once.
    ''' </summary>
    <Fact>
    Public Sub SetNumberRefusesTakenSlotUnlessRepeated()
        Dim form = NewForm()
        NewDesign(XlDesignType.XlDesign1, XlDirection.Row)
        ExcelReport.SheetName = "Measures"
        Place(XlPropName.Skipped, "A", "4")
        Place(XlPropName.ID, "A", "")
        Place(XlPropName.Actual, "C", "")
        Place(XlPropName.DEV, "D", "")
        LoadPart(form)
        Dim file = MakeTemplate(NewTempFolder(), "Measures")
        ExportExcel(form, file)
        ExportExcel(form, file)
        ' Slots 1 (C:D) and 2 (E:F) are taken; the export asked for slot 1, as Design 1 sets it.
        Dim xl As New ExcelPro With {.Book = New ExcelPro().OpenExcelBook(file, "Measures")}
        xl.Sheet = xl.Book.Worksheets("Measures")
        MeasNumber = New ClsMeasNum With {.SRow = 3, .SCol = 2, .Item = 2, .CurNum = 1, .NewNum = 1, .Offs0 = 2, .Offset = 2, .ColType = False}
        Dim dialog As New FormSetNumber(xl)
        GetType(Form).GetMethod("OnLoad", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dialog, New Object() {EventArgs.Empty})
        Dim template As String = New ComponentResourceManager(GetType(FormSetNumber)).GetString("LblMsg.Text")
        Dim ok = Function(number As String) As DialogResult
                     dialog.TbMeasNumber.Text = number
                     Return CType(GetType(FormSetNumber).GetMethod("ResultOk", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dialog, Nothing), DialogResult)
                 End Function

        Assert.Equal(DialogResult.None, ok("2"))
        Assert.Equal(template.Replace("{0}", "2").Replace("{1}", "1"), dialog.LblMsg.Text)
        Assert.Equal(DialogResult.OK, ok("2"))
        Assert.Equal(4, MeasNumber.Offs0)
        Assert.Equal(DialogResult.OK, ok("3"))
        Assert.Equal(6, MeasNumber.Offs0)
    End Sub

    ''' <summary>
    ''' Design 2 by row: a new workbook beside the template, named from the configured name parts
    ''' (part description and part number), holds the values; the template is left as it was.
    ''' </summary>
    <Fact>
    Public Sub Design2CopiesTemplateToNamedWorkbookByRow()
        Dim form = NewForm()
        NewDesign(XlDesignType.XlDesign2, XlDirection.Row)
        ExcelReport.OutputFile = New XlOutFile With {.Name = New List(Of String) From {LangString("CbXlOutputFileNameItem0"), LangString("CbXlOutputFileNameItem1")}}
        Place(XlPropName.Skipped, "A", "4-20")
        Place(XlPropName.Number, "A", "")
        Place(XlPropName.ID, "B", "")
        Place(XlPropName.NOM, "C", "")
        Place(XlPropName.Actual, "D", "")
        Place(XlPropName.DPartNumber, "B", "1")
        LoadPart(form)
        Dim folder = NewTempFolder()
        Dim file = MakeTemplate(folder, "Master")

        ExportExcel(form, file)

        Dim target As String = Path.Combine(folder, "Shaft_P-100.xlsx")
        Assert.Equal({file, target}.OrderBy(Function(f) f), Directory.GetFiles(folder).OrderBy(Function(f) f))
        Assert.Null(Value(ReadBook(file).GetSheet("Master"), "B4"))
        Dim sh = ReadBook(target).GetSheet("Master")
        Assert.Equal("Part", Value(sh, "A1"))
        Assert.Equal("P-100", Value(sh, "B1"))
        Assert.Equal(New Object() {1.0, 2.0, 3.0}, Values(sh, "A4", "A5", "A6"))
        Assert.Equal(New Object() {"D1", "D2", "D3"}, Values(sh, "B4", "B5", "B6"))
        Assert.Equal(New Object() {10.0, 20.0, 5.0}, Values(sh, "C4", "C5", "C6"))
        Assert.Equal(New Object() {10.05, 20.3, 4.99}, Values(sh, "D4", "D5", "D6"))
        Assert.Null(Value(sh, "B7"))
    End Sub

    ''' <summary>
    ''' Design 2 by column, the name from the part description with the counter.
    ''' </summary>
    <Fact>
    Public Sub Design2CopiesTemplateToNamedWorkbookByColumn()
        Dim form = NewForm()
        NewDesign(XlDesignType.XlDesign2, XlDirection.Column)
        ExcelReport.OutputFile = New XlOutFile With {.Name = New List(Of String) From {LangString("CbXlOutputFileNameItem0")}, .UseCounter = True}
        Place(XlPropName.Skipped, "B", "1")
        Place(XlPropName.ID, "", "2")
        Place(XlPropName.NOM, "", "3")
        Place(XlPropName.Actual, "", "5")
        LoadPart(form)
        Dim folder = NewTempFolder()
        Dim file = MakeTemplate(folder, "Master")

        ExportExcel(form, file)

        Dim sh = ReadBook(Path.Combine(folder, "Shaft_0001.xlsx")).GetSheet("Master")
        Assert.Equal("Part", Value(sh, "A1"))
        Assert.Equal(New Object() {"D1", "D2", "D3"}, Values(sh, "B2", "C2", "D2"))
        Assert.Equal(New Object() {10.0, 20.0, 5.0}, Values(sh, "B3", "C3", "D3"))
        Assert.Equal(New Object() {10.05, 20.3, 4.99}, Values(sh, "B5", "C5", "D5"))
        Assert.Null(Value(sh, "E5"))
    End Sub

    ''' <summary>
    ''' Started with a second result type (OOT), the export writes a second workbook,
    ''' Second_&lt;template&gt;_&lt;date&gt;_&lt;time&gt;, that holds only the out-of-tolerance
    ''' characteristic; the first workbook holds all three.
    ''' </summary>
    <Fact>
    Public Sub SecondResultWorkbookHoldsOnlyThatResultType()
        Dim form = NewForm()
        NewDesign(XlDesignType.XlDesign2, XlDirection.Row)
        ExcelReport.OutputFile = New XlOutFile With {.Name = New List(Of String) From {LangString("CbXlOutputFileNameItem0")}}
        Place(XlPropName.Skipped, "A", "4-20")
        Place(XlPropName.ID, "A", "")
        Place(XlPropName.Actual, "C", "")
        LoadPart(form)
        Dim folder = NewTempFolder()
        Dim file = MakeTemplate(folder, "Master")
        With AppStartParameter
            .Import = ImportType.QDAS
            .Export = ExportType.EXCEL
            .ExcelFile = file
            .SecondResultType = "OOT"
            .Use = .HasStartParameter(AppStartParameter)
        End With

        ExportExcel(form, file)

        Dim first = ReadBook(Path.Combine(folder, "Shaft.xlsx")).GetSheet("Master")
        Assert.Equal(New Object() {"D1", "D2", "D3"}, Values(first, "A4", "A5", "A6"))
        Dim second As String = Directory.GetFiles(folder, "Second_Report_*.xlsx").Single
        Assert.Matches("^Second_Report_\d{8}_\d{6}\.xlsx$", Path.GetFileName(second))
        Dim sh = ReadBook(second).GetSheet("Master")
        Assert.Equal("Part", Value(sh, "A1"))
        Assert.Equal("D2", Value(sh, "A4"))
        Assert.Equal(20.3, Value(sh, "C4"))
        Assert.Null(Value(sh, "A5"))
    End Sub

End Class
