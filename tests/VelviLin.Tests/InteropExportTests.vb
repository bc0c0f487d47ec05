' These tests drive the main window's private Excel export by reflection, with Excel automation
' switched on in the design, and write into template workbooks created in a temporary folder. Each
' test first builds a report design with UseDesign, then loads a part of three characteristics
' through LoadPart or ImportPart, and then calls Export once or several times. Between runs it
' changes measured values so that each run's cells can be told apart. The saved workbooks are then
' read back with NPOI and checked cell by cell. The design, part lists, license and environment
' variable are shared program-wide values, so the constructor resets them and Dispose clears what
' the import sets.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel
Imports VelviLin

''' <summary>
''' Excel reports written through Excel automation (src/Interop, here the Excel stand-in), started
''' from the main window's export as the export button does once the file dialog has given a
''' workbook. The program takes this path when the design's UseExcelInterop is set, which it keeps
''' on a machine with Excel; each test reads the saved workbook back with NPOI.
''' </summary>
Public Class InteropExportTests
    Implements IDisposable

    ''' <summary>
    ''' The main window, built anew for each test; its private file list and export method are
    ''' reached by reflection, and Dispose releases it.
    ''' </summary>
    Private ReadOnly form As FormFirst
    ''' <summary>
    ''' A fresh temporary folder holding the template, the part program and every workbook the
    ''' export generates; tests search it for generated file names.
    ''' </summary>
    Private ReadOnly folder As String

    ''' <summary>
    ''' The working path is ensured before the window is built. Program state is reset after that
    ''' and before the license and export type are set, so those two settings are what every test
    ''' starts from.
    ''' </summary>
    Public Sub New()
        EnsureWorkingPath()
        form = New FormFirst()
        ResetProgramState()
        LicenseValid = True
        AppSettings.Export = ExportType.EXCEL
        folder = NewTempFolder()
    End Sub

    ''' <summary>
    ''' The environment variable, LicenseInfo and Options are process-wide values that ImportPart
    ''' sets; clearing them keeps a later test from importing this test's part program.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Environment.SetEnvironmentVariable("PCDLRN_PARTPROGRAM", Nothing)
        LicenseInfo = Nothing
        Options = Nothing
    End Sub

#Region "Default design (J15)"

    ''' <summary>
    ''' Row direction: IDs go in column B, the Skipped rows 5-9 give the report rows, and Actual D-F
    ''' gives three run columns. So D1.X, D2.Y and D3.D land on rows 5, 6 and 7, and the first run
    ''' goes to column D. The output goes to page Excel_Report_1.1, Master stays empty, and the ID
    ''' sheet records ID, NOM, UTOL and LTOL under a header row, which puts D2.Y on row 3.
    ''' </summary>
    <Fact>
    Public Sub DefaultDesignByRowWritesReportPage()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Row, XlDesignType.Default,
                  {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5-9"},
                  {XlPropName.NOM, "C", ""}, {XlPropName.Actual, "D-F", ""})
        LoadPart()

        Export(book)

        Dim wb = ReadBook(book)
        Dim page = wb.GetSheet("Excel_Report_1.1")
        Assert.Equal("Inspection report", Text(page, "A1"))
        Assert.Equal({"D1.X", "D2.Y", "D3.D"}, {Text(page, "B5"), Text(page, "B6"), Text(page, "B7")})
        Assert.Equal({10.0, 20.0, 5.0}, {Number(page, "C5"), Number(page, "C6"), Number(page, "C7")})
        Assert.Equal({10.05, 20.3, 4.98}, {Number(page, "D5"), Number(page, "D6"), Number(page, "D7")})
        Assert.Null(Cell(wb.GetSheet("Master"), "B5"))
        Dim ids = wb.GetSheet("ID")
        Assert.Equal({"ID", "NOM", "UTOL", "LTOL"}, {Text(ids, "A1"), Text(ids, "B1"), Text(ids, "C1"), Text(ids, "D1")})
        Assert.Equal("D2.Y", Text(ids, "A3"))
        Assert.Equal({20.0, 0.2, -0.2}, {Number(ids, "B3"), Number(ids, "C3"), Number(ids, "D3")})
    End Sub

    ''' <summary>
    ''' Column direction mirrors the row case: IDs run along row 3 from column B (the Skipped
    ''' columns B-F), nominals along row 4, and the first run fills row 6 of the run rows 6-8.
    ''' </summary>
    <Fact>
    Public Sub DefaultDesignByColumnWritesReportPage()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Column, XlDesignType.Default,
                  {XlPropName.ID, "", "3"}, {XlPropName.Skipped, "B-F", "5"},
                  {XlPropName.NOM, "", "4"}, {XlPropName.Actual, "", "6-8"})
        LoadPart()

        Export(book)

        Dim page = ReadBook(book).GetSheet("Excel_Report_1.1")
        Assert.Equal({"D1.X", "D2.Y", "D3.D"}, {Text(page, "B3"), Text(page, "C3"), Text(page, "D3")})
        Assert.Equal({10.0, 20.0, 5.0}, {Number(page, "B4"), Number(page, "C4"), Number(page, "D4")})
        Assert.Equal({10.05, 20.3, 4.98}, {Number(page, "B6"), Number(page, "C6"), Number(page, "D6")})
    End Sub

    ''' <summary>
    ''' The second export finds the first run slot taken and moves on by one slot: column E in the
    ''' row direction, row 7 in the column direction.
    ''' </summary>
    <Theory>
    <InlineData(XlDirection.Row, "D5", "E5")>
    <InlineData(XlDirection.Column, "B6", "B7")>
    Public Sub DefaultDesignNextRunTakesNextFreeSlot(format As XlDirection, first As String, second As String)
        Dim book As String = NewTemplate("Report.xlsx")
        If format = XlDirection.Row Then
            UseDesign(format, XlDesignType.Default, {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5-9"}, {XlPropName.Actual, "D-F", ""})
        Else
            UseDesign(format, XlDesignType.Default, {XlPropName.ID, "", "3"}, {XlPropName.Skipped, "B-F", "5"}, {XlPropName.Actual, "", "6-8"})
        End If
        LoadPart()
        Export(book)
        ' Only the first characteristic changes, so its cell alone shows which slot the second run
        ' took.
        UsedCharList(0).MEAS = 10.07

        Export(book)

        Dim page = ReadBook(book).GetSheet("Excel_Report_1.1")
        Assert.Equal(10.05, Number(page, first))
        Assert.Equal(10.07, Number(page, second))
    End Sub

    ''' <summary>
    ''' Skipped rows 5-6 leave room for only two characteristics. The third continues on page 1.2,
    ''' which starts again at row 5 and carries the template's title in A1.
    ''' </summary>
    <Fact>
    Public Sub DefaultDesignContinuesOnNextPage()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Row, XlDesignType.Default,
                  {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5-6"}, {XlPropName.Actual, "D-F", ""})
        LoadPart()

        Export(book)

        Dim wb = ReadBook(book)
        Assert.Equal("D2.Y", Text(wb.GetSheet("Excel_Report_1.1"), "B6"))
        Dim nextPage = wb.GetSheet("Excel_Report_1.2")
        Assert.Equal("Inspection report", Text(nextPage, "A1"))
        Assert.Equal("D3.D", Text(nextPage, "B5"))
        Assert.Equal(4.98, Number(nextPage, "D5"))
    End Sub

    ''' <summary>
    ''' Run columns D-E give two slots per report. Over five runs, runs 1 and 2 fill report 1, runs
    ''' 3 and 4 fill report 2, and run 5 opens report 3. F5 stays empty because the run area ends at
    ''' column E.
    ''' </summary>
    <Fact>
    Public Sub DefaultDesignStartsNextReportWhenRunColumnsAreFull()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Row, XlDesignType.Default,
                  {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5-9"}, {XlPropName.Actual, "D-E", ""})
        LoadPart()
        For run As Integer = 1 To 5
            ' Run 1 writes 10.01 and run 5 writes 10.05, so each value names its run.
            UsedCharList(0).MEAS = 10 + run / 100
            Export(book)
        Next

        Dim wb = ReadBook(book)
        Assert.Equal({10.01, 10.02}, {Number(wb.GetSheet("Excel_Report_1.1"), "D5"), Number(wb.GetSheet("Excel_Report_1.1"), "E5")})
        Assert.Equal({10.03, 10.04}, {Number(wb.GetSheet("Excel_Report_2.1"), "D5"), Number(wb.GetSheet("Excel_Report_2.1"), "E5")})
        Assert.Null(Cell(wb.GetSheet("Excel_Report_2.1"), "F5"))
        Assert.Equal(10.05, Number(wb.GetSheet("Excel_Report_3.1"), "D5"))
    End Sub

    ''' <summary>
    ''' Run rows 6-7 and deviation rows 9-10 give two slots per report. The third run starts report
    ''' 2 at row 6, with its deviation on row 9 and its date in column A of that run row. Rows 8 and
    ''' 11 stay empty.
    ''' </summary>
    <Fact>
    Public Sub DefaultDesignByColumnStartsNextReportWhenRunRowsAreFull()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Column, XlDesignType.Default,
                  {XlPropName.ID, "", "3"}, {XlPropName.Skipped, "B-F", "5"}, {XlPropName.Date, "A", ""},
                  {XlPropName.Actual, "", "6-7"}, {XlPropName.DEV, "", "9-10"})
        LoadPart()
        For run As Integer = 1 To 3
            UsedCharList(0).MEAS = 10 + run / 100
            UsedCharList(0).DEV = run / 100
            Export(book)
        Next

        Dim wb = ReadBook(book)
        Assert.Equal({10.01, 10.02}, {Number(wb.GetSheet("Excel_Report_1.1"), "B6"), Number(wb.GetSheet("Excel_Report_1.1"), "B7")})
        Dim nextReport = wb.GetSheet("Excel_Report_2.1")
        Assert.Equal(New Date(2025, 3, 24), Cell(nextReport, "A6").DateCellValue.Value)
        Assert.Equal({10.03, 0.03}, {Number(nextReport, "B6"), Number(nextReport, "B9")})
        Assert.Null(Cell(nextReport, "B8"))
        Assert.Null(Cell(nextReport, "B11"))
    End Sub

    ''' <summary>
    ''' After one export, the nominal of D2.Y differs from the 20 recorded on the ID sheet, so the
    ''' program counts as changed. The old workbook gets no second run (E6 empty), and exactly one
    ''' new Report_ID_ workbook takes the new nominal and the run.
    ''' </summary>
    <Fact>
    Public Sub DefaultDesignChangedProgramStartsNewWorkbook()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Row, XlDesignType.Default,
                  {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5-9"}, {XlPropName.Actual, "D-F", ""})
        LoadPart()
        Export(book)
        UsedCharList(1).NOM = 21

        Export(book)

        Dim old = ReadBook(book)
        Assert.Equal(20.0, Number(old.GetSheet("ID"), "B3"))
        Assert.Null(Cell(old.GetSheet("Excel_Report_1.1"), "E6"))
        Dim renewed = ReadBook(Assert.Single(Directory.GetFiles(folder, "Report_ID_*.xlsx")))
        Assert.Equal(21.0, Number(renewed.GetSheet("ID"), "B3"))
        Assert.Equal(20.3, Number(renewed.GetSheet("Excel_Report_1.1"), "D6"))
    End Sub

    ''' <summary>
    ''' X and Y of one position share nominal and tolerances; the next program lists Y first. The
    ''' report rows keep their IDs, so the program counts as changed and goes to a new workbook.
    ''' </summary>
    <Fact>
    Public Sub DefaultDesignReorderedProgramStartsNewWorkbook()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Row, XlDesignType.Default,
                  {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5-9"}, {XlPropName.Actual, "D-F", ""})
        LoadPart()
        ' D2.Y is given D1.X's nominal and tolerances, so after the swap only the order of the IDs
        ' differs.
        With UsedCharList(1) : .NOM = 10 : .UTOL = 0.1 : .LTOL = -0.1 : End With
        Export(book)
        ' The swap reverses D1.X and D2.Y in both the part and UsedCharList.
        Swap(0, 1)

        Export(book)

        Assert.Null(Cell(ReadBook(book).GetSheet("Excel_Report_1.1"), "E5"))
        Dim renewed = ReadBook(Assert.Single(Directory.GetFiles(folder, "Report_ID_*.xlsx")))
        Assert.Equal({"D2.Y", "D1.X"}, {Text(renewed.GetSheet("Excel_Report_1.1"), "B5"), Text(renewed.GetSheet("Excel_Report_1.1"), "B6")})
    End Sub

#End Region

#Region "Design 1 (J17, J24)"

    ''' <summary>
    ''' Design 1 in the row direction gives each run a block of two columns, Actual then DEV: run 1
    ''' fills D-E and run 2 fills F-G. The date sits on row 3 above each block's actual column (D3,
    ''' then F3), and the header trace field named Operator is written to B2 from PcdTraces.
    ''' </summary>
    <Fact>
    Public Sub Design1ByRowFillsNextFreeBlock()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Row, XlDesignType.XlDesign1,
                  {XlPropName.ID, "B", ""}, {XlPropName.Date, "D", "3"}, {XlPropName.Skipped, "A", "5"},
                  {XlPropName.NOM, "C", ""}, {XlPropName.Actual, "D", ""}, {XlPropName.DEV, "E", ""})
        ExcelReport.TraceFields.HeaderTraceFields.Add(New XlHeaderTraceField With {.Name = "Operator", .XlColumn = "B", .XlRow = "2", .Use = True})
        PcdTraces = New BindingList(Of ClsTrace) From {New ClsTrace With {.Name = "Operator", .Value = "Smith"}}
        LoadPart()
        Export(book)
        UsedCharList(0).MEAS = 10.07
        UsedCharList(0).DEV = 0.07

        Export(book)

        Dim sheet = ReadBook(book).GetSheet("Master")
        Assert.Equal("Smith", Text(sheet, "B2"))
        Assert.Equal(New Date(2025, 3, 24), Cell(sheet, "D3").DateCellValue.Value)
        Assert.Equal({"D1.X", "D2.Y", "D3.D"}, {Text(sheet, "B5"), Text(sheet, "B6"), Text(sheet, "B7")})
        Assert.Equal({10.0, 20.0, 5.0}, {Number(sheet, "C5"), Number(sheet, "C6"), Number(sheet, "C7")})
        Assert.Equal({10.05, 20.3, 4.98}, {Number(sheet, "D5"), Number(sheet, "D6"), Number(sheet, "D7")})
        ' The deviation is 20.3 - 20, compared to 9 decimals because the floating-point difference
        ' is not exactly 0.3.
        Assert.Equal(0.3, Number(sheet, "E6"), 9)
        Assert.Equal(New Date(2025, 3, 24), Cell(sheet, "F3").DateCellValue.Value)
        Assert.Equal({10.07, 20.3}, {Number(sheet, "F5"), Number(sheet, "F6")})
        Assert.Equal(0.07, Number(sheet, "G5"), 9)
    End Sub

    ''' <summary>
    ''' In the column direction a block is two rows: run 1 uses rows 6 (actual) and 7 (deviation),
    ''' and run 2 uses rows 8 and 9.
    ''' </summary>
    <Fact>
    Public Sub Design1ByColumnFillsNextFreeBlock()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Column, XlDesignType.XlDesign1,
                  {XlPropName.ID, "", "3"}, {XlPropName.Skipped, "C", "5"}, {XlPropName.NOM, "", "4"},
                  {XlPropName.Actual, "", "6"}, {XlPropName.DEV, "", "7"})
        LoadPart()
        Export(book)
        UsedCharList(0).MEAS = 10.07
        UsedCharList(0).DEV = 0.07

        Export(book)

        Dim sheet = ReadBook(book).GetSheet("Master")
        Assert.Equal({"D1.X", "D2.Y", "D3.D"}, {Text(sheet, "C3"), Text(sheet, "D3"), Text(sheet, "E3")})
        Assert.Equal({10.0, 20.0, 5.0}, {Number(sheet, "C4"), Number(sheet, "D4"), Number(sheet, "E4")})
        Assert.Equal({10.05, 20.3, 4.98}, {Number(sheet, "C6"), Number(sheet, "D6"), Number(sheet, "E6")})
        Assert.Equal(0.3, Number(sheet, "D7"), 9)
        Assert.Equal({10.07, 20.3}, {Number(sheet, "C8"), Number(sheet, "D8")})
        Assert.Equal(0.07, Number(sheet, "C9"), 9)
    End Sub

    ''' <summary>
    ''' The sheet name comes from the LOT trace and the measurement number from the RUN trace. The
    ''' program spells them in lower case and they still match. Number 2 puts the block in columns
    ''' F-G, so the first block's D5 stays empty.
    ''' </summary>
    <Fact>
    Public Sub Design1TakesSheetAndNumberFromTraces()
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Row, XlDesignType.XlDesign1,
                  {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5"}, {XlPropName.Actual, "D", ""}, {XlPropName.DEV, "E", ""})
        ExcelReport.TraceFields.GeneralTraceFields.SheetName = "LOT"
        ExcelReport.TraceFields.GeneralTraceFields.MeasNumber = "RUN"
        ImportPart("TRACEFIELD TRACE_NAME=lot TRACE_VALUE=""Lot 7""
TRACEFIELD TRACE_NAME=run TRACE_VALUE=2")

        Export(book)

        Dim sheet = ReadBook(book).GetSheet("Lot 7")
        Assert.Equal("D1.X", Text(sheet, "B5"))
        Assert.Null(Cell(sheet, "D5"))
        Assert.Equal({10.05, 20.3, 4.98}, {Number(sheet, "F5"), Number(sheet, "F6"), Number(sheet, "F7")})
    End Sub

    ''' <summary>
    ''' Measurement number 1 is taken, so the dialog asks for another: 3 writes the third block
    ''' (columns H and I), Cancel writes nothing.
    ''' </summary>
    <Theory>
    <InlineData("3", "H5")>
    <InlineData(Nothing, Nothing)>
    Public Sub Design1OccupiedNumberAsksForAnother(answer As String, written As String)
        ' Both runs carry trace RUN=1 and write to the existing Master sheet, so the second export
        ' finds number 1 already used.
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Row, XlDesignType.XlDesign1,
                  {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5"}, {XlPropName.Actual, "D", ""}, {XlPropName.DEV, "E", ""})
        ExcelReport.TraceFields.GeneralTraceFields.SheetName = "LOT"
        ExcelReport.TraceFields.GeneralTraceFields.MeasNumber = "RUN"
        ImportPart("TRACEFIELD TRACE_NAME=LOT TRACE_VALUE=Master
TRACEFIELD TRACE_NAME=RUN TRACE_VALUE=1")
        Export(book)
        UsedCharList(0).MEAS = 10.07

        ' The number dialog must be answered while the export is blocked in it; AnswerNumberDialog
        ' does that with a timer.
        Dim asked As Boolean = AnswerNumberDialog(Sub() Export(book), answer)

        Assert.True(asked)
        Dim sheet = ReadBook(book).GetSheet("Master")
        Assert.Equal(10.05, Number(sheet, "D5"))
        If written Is Nothing Then
            Assert.Null(Cell(sheet, "F5"))
            Assert.Null(Cell(sheet, "H5"))
        Else
            Assert.Equal(10.07, Number(sheet, written))
        End If
    End Sub

    ''' <summary>
    ''' The sheet's IDs stand in another order than the characteristics: the warning is shown and
    ''' nothing is written beside the wrong IDs.
    ''' </summary>
    <Fact>
    Public Sub Design1RefusesIdsInAnotherOrder()
        ' After the first export the sheet lists D1.X before D2.Y, and the swap makes the
        ' characteristics list them the other way round.
        Dim book As String = NewTemplate("Report.xlsx")
        UseDesign(XlDirection.Row, XlDesignType.XlDesign1,
                  {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5"}, {XlPropName.Actual, "D", ""}, {XlPropName.DEV, "E", ""})
        LoadPart()
        Export(book)
        Swap(0, 1)

        ' Exactly one message box is expected, the wrong-sequence text, and the sheet keeps its
        ' first-run IDs.
        Dim boxes = MessageBoxesDuring(Sub() Export(book))

        Assert.Equal({LangString("Msg_WrongSequence", False)}, boxes)
        Dim sheet = ReadBook(book).GetSheet("Master")
        Assert.Equal({"D1.X", "D2.Y"}, {Text(sheet, "B5"), Text(sheet, "B6")})
        Assert.Null(Cell(sheet, "F5"))
    End Sub

#End Region

#Region "Design 2 (J19)"

    ''' <summary>
    ''' Design 2 leaves the template untouched and writes a copy named by the output-file settings.
    ''' With the part number P-100 and the counter on, that copy is P-100_0001.xlsx.
    ''' </summary>
    <Theory>
    <InlineData(XlDirection.Row, "B5", "C5", "D5", "D6")>
    <InlineData(XlDirection.Column, "C3", "C4", "C6", "D6")>
    Public Sub Design2WritesNamedCopyOfTemplate(format As XlDirection, id1 As String, nom1 As String, meas1 As String, meas2 As String)
        Dim book As String = NewTemplate("Report.xlsx")
        If format = XlDirection.Row Then
            UseDesign(format, XlDesignType.XlDesign2, {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5"},
                      {XlPropName.NOM, "C", ""}, {XlPropName.Actual, "D", ""}, {XlPropName.DEV, "E", ""})
        Else
            UseDesign(format, XlDesignType.XlDesign2, {XlPropName.ID, "", "3"}, {XlPropName.Skipped, "C", "5"},
                      {XlPropName.NOM, "", "4"}, {XlPropName.Actual, "", "6"}, {XlPropName.DEV, "", "7"})
        End If
        ' Name part 1 is the part number; the counter makes it P-100_0001.
        ExcelReport.OutputFile = New XlOutFile With {.Name = New List(Of String) From {LangString("CbXlOutputFileNameItem1")}, .UseCounter = True}
        LoadPart()

        Export(book)

        Assert.Null(Cell(ReadBook(book).GetSheet("Master"), id1))
        Dim sheet = ReadBook(Path.Combine(folder, "P-100_0001.xlsx")).GetSheet("Master")
        Assert.Equal("Inspection report", Text(sheet, "A1"))
        Assert.Equal("D1.X", Text(sheet, id1))
        Assert.Equal(10.0, Number(sheet, nom1))
        Assert.Equal({10.05, 20.3}, {Number(sheet, meas1), Number(sheet, meas2)})
    End Sub

#End Region

#Region "Second-result workbook (J21)"

    ''' <summary>
    ''' Started with the second result type OOT,CRIT (as /ALO sets it), each design also writes a
    ''' Second_ copy of the workbook whose master sheet holds the one out-of-tolerance result.
    ''' </summary>
    <Theory>
    <InlineData(XlDesignType.Default, XlDirection.Row, "B5", "D5", "B6")>
    <InlineData(XlDesignType.Default, XlDirection.Column, "C3", "C6", "D3")>
    <InlineData(XlDesignType.XlDesign1, XlDirection.Row, "B5", "D5", "B6")>
    <InlineData(XlDesignType.XlDesign1, XlDirection.Column, "C3", "C6", "D3")>
    <InlineData(XlDesignType.XlDesign2, XlDirection.Row, "B5", "D5", "B6")>
    <InlineData(XlDesignType.XlDesign2, XlDirection.Column, "C3", "C6", "D3")>
    Public Sub SecondResultWorkbookHoldsOnlyThoseResults(type As XlDesignType, format As XlDirection, id As String, meas As String, empty As String)
        ' D2.Y (20.3 against 20 ± 0.2) is the only out-of-tolerance result, so the Second_
        ' workbook's master sheet has D2.Y in the first ID slot and nothing in the second.
        Dim book As String = NewTemplate("Report.xlsx")
        If format = XlDirection.Row Then
            UseDesign(format, type, {XlPropName.ID, "B", ""}, {XlPropName.Skipped, "A", "5-9"}, {XlPropName.Actual, "D-F", ""})
        Else
            UseDesign(format, type, {XlPropName.ID, "", "3"}, {XlPropName.Skipped, "C-F", "5"}, {XlPropName.Actual, "", "6"})
        End If
        ' Design 2 needs an output-file name for its copy; the part number is used here, without
        ' the counter.
        If type = XlDesignType.XlDesign2 Then ExcelReport.OutputFile = New XlOutFile With {.Name = New List(Of String) From {LangString("CbXlOutputFileNameItem1")}}
        ' These start parameters are what make the export also write the second-result workbook.
        AppStartParameter.Use = True
        AppStartParameter.SecondResultType = "OOT,CRIT"
        LoadPart()

        Export(book)

        ' Exactly one file must match, which also fails the test if several Second_ copies are
        ' written.
        Dim second As String = Assert.Single(Directory.GetFiles(folder, "Second_Report_*.xlsx"))
        Dim sheet = ReadBook(second).GetSheet("Master")
        Assert.Equal("D2.Y", Text(sheet, id))
        Assert.Equal(20.3, Number(sheet, meas))
        Assert.Null(Cell(sheet, empty))
    End Sub

#End Region

#Region "Program state"

    ''' <summary>
    ''' The template holds only a Master sheet with the title in A1; tests check that title to see
    ''' that generated pages copy the template.
    ''' </summary>
    Private Function NewTemplate(name As String) As String
        Dim file As String = Path.Combine(folder, name)
        Dim wb As New XSSFWorkbook()
        wb.CreateSheet("Master").CreateRow(0).CreateCell(0).SetCellValue("Inspection report")
        Using stream As New FileStream(file, FileMode.Create)
            wb.Write(stream)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' A design as the design grid makes it: one row per report property, entry 7 in use, and the
    ''' given rows placed at {property, column, row}. The direction buttons set both the design's
    ''' format and the column-format setting the writers read.
    ''' </summary>
    Private Sub UseDesign(format As XlDirection, type As XlDesignType, ParamArray placed As Object()())
        ' One Report entry is added per XlPropName value in enum order, so a property cast to
        ' Integer serves as its index. This relies on the enum values running in that order from
        ' zero.
        ExcelReport = New ExcelDesign With {.ConfigType = ConfigType.EXCEL, .ReportFormat = format, .DesignType = type, .UseExcelInterop = True}
        For Each prop As XlPropName In [Enum].GetValues(GetType(XlPropName))
            ExcelReport.Report.Add(New Excel_Report With {.Name = prop, .Description = prop.ToString})
        Next
        ' Entry 7 is always switched on, whatever the placed rows say.
        ExcelReport.Report(7).Use = True
        ' Each placed row is {property, column, row}; an empty string leaves that coordinate
        ' unset, as the row direction does for rows and the column direction for columns.
        For Each p In placed
            With ExcelReport.Report(CInt(p(0)))
                .Use = True
                .Column = CStr(p(1))
                .Row = CStr(p(2))
            End With
        Next
        ' The writers read the column-format setting rather than ReportFormat, so both must agree.
        AppSettings.EXCEL.ExcelColumnFormat = (format = XlDirection.Column)
    End Sub

    ''' <summary>
    ''' A PC-DMIS part of three characteristics (D2.Y out of tolerance), the current entry of the
    ''' file list, with the lists PrepareData makes from it (the grid it fills is not shown here).
    ''' </summary>
    Private Sub LoadPart()
        ' Characteristic nominals, tolerances and measurements are given directly, so no import
        ' takes place here.
        AppSettings.Import = ImportType.PCD
        Dim part As New CharacteristicsList With {.DFileName = Path.Combine(folder, "Part.PRG"), .DPartNumber = "P-100"}
        part.Characteristics.Add(NewChar("D1.X", 10, 10.05, 0.1, -0.1, 1))
        part.Characteristics.Add(NewChar("D2.Y", 20, 20.3, 0.2, -0.2, 3))
        part.Characteristics.Add(NewChar("D3.D", 5, 4.98, 0.05, -0.05, 1))
        ' CbFileName is a private property of the window, so it is read by reflection. Selecting
        ' index 0 makes the part's program path the current entry of the file list.
        Dim files = CType(GetType(FormFirst).GetProperty("CbFileName", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), ComboBox)
        files.Items.Add(part.DFileName)
        files.SelectedIndex = 0
        AllDimensions.Add(part)
        ' UsedDimensions and UsedCharList are new lists holding the same objects, so a test's
        ' change to UsedCharList(0).MEAS also changes the part's characteristic.
        UsedDimensions = AllDimensions.ToList
        UsedCharList = part.Characteristics.ToList
    End Sub

    ''' <summary>
    ''' The part of LoadPart as the PC-DMIS import reads it from the stand-in's part program, after
    ''' the given trace field lines.
    ''' </summary>
    Private Sub ImportPart(traceFields As String)
        ' The part program text uses the same IDs, nominals, measurements and tolerances as
        ' LoadPart, with the trace field lines inserted after the header.
        Dim program As String = Path.Combine(folder, "Part.PRG")
        File.WriteAllText(program, $"PART_HEADER SERIALNUMBER=P-100
{traceFields}
DIMENSION ID=D1 AXIS=X NOMINAL=10 MEASURED=10.05 PLUS_TOL=0.1 MINUS_TOL=-0.1
DIMENSION ID=D2 AXIS=Y NOMINAL=20 MEASURED=20.3 PLUS_TOL=0.2 MINUS_TOL=-0.2
DIMENSION ID=D3 AXIS=D NOMINAL=5 MEASURED=4.98 PLUS_TOL=0.05 MINUS_TOL=-0.05
")
        ' The import finds the part program through this environment variable, which Dispose
        ' clears.
        Environment.SetEnvironmentVariable("PCDLRN_PARTPROGRAM", program)
        LicenseInfo = New Engine_PCDLRN.License.LicenseInfos With {.AdditionalOptions = New List(Of String) From {"0"}}
        Options = New Available.Options
        ' The import button is clicked while the PcdlrnProcess exists and before it is disposed.
        Using standIn As New PcdlrnProcess
            PcDmisTests.LeftClick(form.PbImportPcd)
        End Using
    End Sub

    ''' <summary>
    ''' DEV is derived as meas minus nom, and AxLetter is the last character of the ID; for example
    ''' "D2.Y" with 20 and 20.3 gives axis Y and a deviation of about 0.3.
    ''' </summary>
    Private Shared Function NewChar(id As String, nom As Double, meas As Double, utol As Double, ltol As Double, quantity As Integer) As Characteristic
        Return New Characteristic With {
            .ID = id, .DisplayID = id, .FullID = id, .OutType = "BOTH", .Unit = "mm", .AxLetter = id.Substring(id.Length - 1),
            .NOM = nom, .MEAS = meas, .UTOL = utol, .LTOL = ltol, .DEV = meas - nom,
            .Marked = True, .Selected = True, .Quantity = quantity, .StrDate = "24.03.2025", .StrTime = "10:15:00"}
    End Function

    ''' <summary>Swaps two characteristics of the part, as a program that lists them the other way.</summary>
    Private Shared Sub Swap(i As Integer, j As Integer)
        ' Swapping in the part's own list and then rebuilding UsedCharList keeps both views in the
        ' same order.
        Dim chars = AllDimensions(0).Characteristics
        Dim c As Characteristic = chars(i)
        chars(i) = chars(j)
        chars(j) = c
        UsedCharList = chars.ToList
    End Sub

    ''' <summary>What UseExcelFile does once the file dialog has given the workbook.</summary>
    Private Sub Export(file As String)
        ' The private ExportExcel is invoked by reflection with the workbook path and False.
        GetType(FormFirst).GetMethod("ExportExcel", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {file, False})
    End Sub

    ''' <summary>
    ''' Runs export and answers the measurement-number dialog it shows as a user would: types
    ''' answer and presses OK, or presses Cancel when answer is Nothing. True when it was shown.
    ''' </summary>
    Private Shared Function AnswerNumberDialog(export As Action, answer As String) As Boolean
        ' A Windows Forms timer ticks on the UI thread. The modal dialog runs its own message loop
        ' while export() is blocked inside it, so the tick handler can still find and answer the
        ' dialog. If no dialog appears the timer keeps ticking until it is disposed, and asked
        ' stays False.
        Dim asked As Boolean = False
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog = Application.OpenForms.OfType(Of FormSetNumber).FirstOrDefault(Function(f) f.Visible)
                    If dialog Is Nothing Then Return
                    ' Stopping first keeps a later tick from answering the same dialog twice.
                    timer.Stop()
                    asked = True
                    ' The answer is typed only for OK; with Cancel the text box is left as it is.
                    If answer IsNot Nothing Then dialog.Controls.Find("TbMeasNumber", True)(0).Text = answer
                    CType(dialog.Controls.Find(If(answer Is Nothing, "BtCancel", "BtOk"), True)(0), Button).PerformClick()
                End Sub
            timer.Start()
            export()
        End Using
        Return asked
    End Function

    Private Shared Function ReadBook(file As String) As IWorkbook
        ' Reading the bytes into memory closes the file at once, so a later Export can write the
        ' same workbook again.
        Using stream As New MemoryStream(IO.File.ReadAllBytes(file))
            Return WorkbookFactory.Create(stream)
        End Using
    End Function

    ''' <summary>The cell at an A1 address; Nothing when it is missing or blank.</summary>
    Private Shared Function Cell(sheet As ISheet, address As String) As ICell
        ' The A1 address becomes zero-based row and column indexes; a missing row or cell yields
        ' Nothing.
        Dim ref As New NPOI.SS.Util.CellReference(address)
        Dim found As ICell = sheet.GetRow(ref.Row)?.GetCell(ref.Col)
        ' Blank cells count as missing, so Assert.Null also holds for cells that exist only with
        ' formatting.
        Return If(found?.CellType = CellType.Blank, Nothing, found)
    End Function

    Private Shared Function Text(sheet As ISheet, address As String) As String
        ' Returns Nothing for a missing cell; reading StringCellValue of a numeric cell makes NPOI
        ' throw.
        Return Cell(sheet, address)?.StringCellValue
    End Function

    Private Shared Function Number(sheet As ISheet, address As String) As Double
        ' A missing cell makes this throw, failing the test rather than returning zero.
        Return Cell(sheet, address).NumericCellValue
    End Function

#End Region

End Class
