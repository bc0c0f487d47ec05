' These helpers drive the program's main window through its My.Forms default instance, the same
' one the program's own code reaches by name. Each test first calls ShowMainWindow, which resets
' the program state and points the settings at a temp folder; most tests then call ImportParts and
' fire private handlers through Run, which pumps messages after each call. The tests check the
' grids, the status bar, the settings and the files written. Dispose clears the default instances,
' so the next test's ShowMainWindow builds a new window.
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports VelviLin

''' <summary>
''' The main window as the program shows it: the default instance of FormFirst, which the search
''' box, the search window and the licence service call by that name, after the start state of
''' ResetProgramState. Each window keeps its settings and debug file in a new temp folder.
''' </summary>
Module MainWindow

    ''' <summary>
    ''' Pass settingsFolder to reopen a window on an earlier window's settings, as the restart test
    ''' does; with Nothing, each window gets a new temp folder, so no test reads another test's
    ''' settings.
    ''' </summary>
    Public Function ShowMainWindow(Optional settingsFolder As String = Nothing) As FormFirst
        ResetProgramState()
        ' At the start no file is loaded and the designs are read by LoadSettings.
        AllDimensions = Nothing
        AsciiReport = Nothing
        ExcelReport = Nothing
        ' A My.Forms default instance is created on its first read, so after CloseMainWindow has
        ' cleared it, this runs a new constructor.
        Dim form As FormFirst = VelviLin.My.MyProject.Forms.FormFirst
        ' The constructor points these at the folder next to the program; Load reads the settings.
        WorkingPath = If(settingsFolder, NewTempFolder())
        ' These are set after the constructor and before Show, so Load reads the settings from
        ' here and not from the program's folder.
        SettingsFile = Path.Combine(WorkingPath, "Settings_VelviLin.json")
        ' Show raises Load, and DoEvents handles the queued messages, so the window is ready
        ' before any test checks it.
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' The search and batch windows are cleared too, so a window opened by one test is not reused
    ''' by the next.
    ''' </summary>
    Public Sub CloseMainWindow()
        VelviLin.My.MyProject.Forms.FormSearch = Nothing
        VelviLin.My.MyProject.Forms.FormBatch = Nothing
        VelviLin.My.MyProject.Forms.FormFirst = Nothing
    End Sub

    ''' <summary>
    ''' Calls a handler or routine of the window that the designer or the form joins to its control.
    ''' </summary>
    Public Function Run(target As Object, name As String, ParamArray args() As Object) As Object
        ' GetMethod finds private handlers by name. An unknown name gives Nothing, and the Invoke
        ' call then throws. DoEvents lets messages posted by the handler run before the caller
        ' checks anything.
        Dim result = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
        Application.DoEvents()
        Return result
    End Function

    Public Function LeftClick() As MouseEventArgs
        ' One left click at 0,0 with no wheel movement.
        Return New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
    End Function

    ''' <summary>
    ''' Imports Q-DAS files as the import button does after its file dialog: part "Housing" with
    ''' D1 (good) and D2 (out of tolerance), and with two files also part "Cover" with E1 (good).
    ''' </summary>
    Public Sub ImportParts(form As FormFirst, Optional twoFiles As Boolean = True)
        Dim folder = NewTempFolder()
        Dim housing = Path.Combine(folder, "housing.dfq")
        ' D1 has nominal 10 with deviations -0.1/+0.1, so its limits are 9.9 to 10.1 and the value
        ' 10.02 lies inside. D2 has limits 4.9 to 5.1, so 5.3 is 0.2 above its upper limit.
        File.WriteAllLines(housing, {"K0100 2", "K1001 Housing", "K1002 B", "K1004 4711",
            "K2001/1 D1", "K2101/1 10", "K2112/1 -0.1", "K2113/1 0.1",
            "K2001/2 D2", "K2101/2 5", "K2112/2 -0.1", "K2113/2 0.1",
            "K0001/1 10.02", "K0001/2 5.3"})
        Dim cover = Path.Combine(folder, "cover.dfq")
        File.WriteAllLines(cover, {"K0100 1", "K1001 Cover", "K1002 A", "K1004 0815",
            "K2001/1 E1", "K2101/1 1", "K2112/1 -0.1", "K2113/1 0.1", "K0001/1 1.01"})
        ' The import type is set before ImportData, so the files are read as Q-DAS.
        AppSettings.Import = ImportType.QDAS
        ' CObj makes the file array a single argument; a bare String() would be taken as the
        ' ParamArray itself and spread into two arguments.
        Run(form, "ImportData", CObj(If(twoFiles, {housing, cover}, {housing})))
    End Sub

    Public Function GridIds(form As FormFirst) As String()
        ' The IDs come back in the grid's order and include only the rows the grid currently
        ' shows, so a filter shows up here.
        Return form.DgvCharacteristics.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("DisplayID").Value)).ToArray
    End Function

    ''' <summary>
    ''' The value the property grid shows for the property of key (its DgvCharProp caption).
    ''' </summary>
    Public Function PropertyValue(form As FormFirst, key As Integer) As String
        ' The caption comes from the current language. First throws if no row has that caption,
        ' and ?. returns Nothing for an empty value cell.
        Dim caption = LangString("DgvCharProp" & key)
        Return form.DgvCharacteristicProperties.Rows.Cast(Of DataGridViewRow).
            First(Function(r) CStr(r.Cells(0).Value) = caption).Cells(1).Value?.ToString
    End Function

End Module

''' <summary>
''' The jobs of the Home page, the info page, the tray icon, the keys and the logs.
''' </summary>
Public Class MainWindowTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test and disposes it afterwards, so every test closes
    ''' its window.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMainWindow()
    End Sub

    <Fact>
    Public Sub SwitchingFilesShowsAndEditsThatPartsHeader()
        Dim form = ShowMainWindow()
        ImportParts(form)
        Assert.Equal("Housing", form.TbPartDescription.Text)

        ' Index 1 is Cover. Its header is shown, and an edit to it goes into AllDimensions(1),
        ' which switching back to index 0 leaves Housing's header unchanged.
        form.CbFileName.SelectedIndex = 1
        Assert.Equal({"E1"}, GridIds(form))
        Assert.Equal("Cover", form.TbPartDescription.Text)
        form.TbPartNumber.Text = "0816"
        Assert.Equal("0816", AllDimensions(1).DPartNumber)

        form.CbFileName.SelectedIndex = 0
        Assert.Equal("Housing", form.TbPartDescription.Text)
        Assert.Equal("4711", form.TbPartNumber.Text)
    End Sub

    <Fact>
    Public Sub LampsFilterTheGridUnlessAlwaysAll()
        Dim form = ShowMainWindow()
        ImportParts(form, False)
        ' With one file: All 2, Good 1 (D1), OOT 1 (D2).
        Assert.Equal({"2", "1", "1"}, {form.TbAll.Text, form.TbGood.Text, form.TbOOT.Text})
        form.ChbAlwaysAll.CheckState = CheckState.Unchecked

        ' This lamp sets QuantityIndex to 3, and the grid is filtered to D2 only because AlwaysAll
        ' is unchecked.
        Run(form, "PbAmpel_Click", form.PbOOT, EventArgs.Empty)
        Assert.Equal(3, AppSettings.General.QuantityIndex)
        Assert.Equal({"D2"}, GridIds(form))

        form.ChbAlwaysAll.CheckState = CheckState.Checked
        Assert.Equal({"D1", "D2"}, GridIds(form))
    End Sub

    <Fact>
    Public Sub RowClickArrowKeysAndSelectedBoxShowTheCharacteristic()
        Dim form = ShowMainWindow()
        ImportParts(form, False)
        Dim grid = form.DgvCharacteristics

        ' Column 0 of row 1 is clicked, which is D2.
        Run(form, "DgvCharacteristics_CellMouseClick", grid, New DataGridViewCellMouseEventArgs(0, 1, 0, 0, LeftClick))
        Assert.Equal("D2", PropertyValue(form, 1))

        grid.CurrentCell = grid(grid.Columns("DisplayID").Index, 1)
        ' Up from row 1 moves to row 0, D1.
        Run(form, "DgvCharacteristics_KeyDown", grid, New KeyEventArgs(Keys.Up))
        Assert.Equal("D1", PropertyValue(form, 1))

        Dim selectedColumn = grid.Columns("Selected").Index
        grid.ClearSelection()
        ' A click on the Selected cell of row 0 selects the cell to its right.
        Run(form, "DgvCharacteristics_CellContentClick", grid, New DataGridViewCellEventArgs(selectedColumn, 0))
        Assert.True(grid(selectedColumn + 1, 0).Selected)
    End Sub

    <Fact>
    Public Sub SearchBoxEnterFindsTheCharacteristicOrMarksNoMatch()
        Dim form = ShowMainWindow()
        ImportParts(form)
        Dim box = form.TbSearch

        ' The lowercase "d2" still finds D2, so the match ignores case.
        box.Text = "d2"
        Run(box, "OnKeyPress", New KeyPressEventArgs("2"c))
        Run(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.True(form.DgvCharacteristics.Rows(1).Selected)
        Assert.Equal("D2", PropertyValue(form, 1))

        box.Text = "x"
        Run(box, "OnKeyPress", New KeyPressEventArgs("x"c))
        Run(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        ' Without a match the box keeps its text and turns its border red.
        Assert.Equal(Color.Red, box.BorderColor)

        ' After a switch to the other file the box searches that file's characteristics.
        form.CbFileName.SelectedIndex = 1
        Assert.True(box.Enabled)
        box.Text = "e1"
        Run(box, "OnKeyPress", New KeyPressEventArgs("1"c))
        Run(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Assert.Equal("E1", PropertyValue(form, 1))
    End Sub

    ''' <summary>
    ''' "d" matches several cells of each row; Enter goes D1, D2 and then starts again at D1.
    ''' </summary>
    <Fact>
    Public Sub SearchBoxEnterCyclesThroughTheMatchingRows()
        Dim form = ShowMainWindow()
        ImportParts(form, False)
        Dim box = form.TbSearch

        box.Text = "d"
        Run(box, "OnKeyPress", New KeyPressEventArgs("d"c))
        ' "d" matches both rows, so the third Enter starts again at D1.
        For Each id In {"D1", "D2", "D1"}
            Run(box, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal(id, PropertyValue(form, 1))
        Next
    End Sub

    <Fact>
    Public Sub CtrlFOpensTheSearchWindowWhichFindsTheCharacteristic()
        Dim form = ShowMainWindow()
        Dim ctrlF = New KeyEventArgs(Keys.Control Or Keys.F)
        Run(form, "FormFirst_KeyDown", form, ctrlF)
        ' With nothing loaded, Ctrl+F opens no search window.
        Assert.Empty(Application.OpenForms.OfType(Of FormSearch))

        ImportParts(form, False)
        ' The culture is set before Ctrl+F, and the check afterwards shows the thread's UI culture
        ' follows it.
        UICultureName = "de-DE"
        Run(form, "FormFirst_KeyDown", form, ctrlF)
        Dim search = VelviLin.My.MyProject.Forms.FormSearch
        Assert.True(search.Visible)
        Assert.Equal("de-DE", Threading.Thread.CurrentThread.CurrentUICulture.Name)

        search.TbSearch.Text = "d2"
        search.BtSearch.PerformClick()
        Assert.Contains("D2", form.DgvCharacteristics.SelectedCells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.FormattedValue)))
    End Sub

    <Fact>
    Public Sub HeaderSelectorSwitchesHeaderFieldsAndShownConfiguration()
        Dim form = ShowMainWindow()
        ' A header trace field added before the import makes the header grid show K1001 with
        ' Housing's value.
        AsciiReport.HeaderTraceFields.eg.Add(New Asc_Header With {.Name = "K1001", .Description = "Part"})
        AppSettings.EXCEL.ExcelConfigFile = "design.json"
        ImportParts(form, False)
        Assert.Equal({"K1001", "Housing"}, {form.DgvHeader(0, 0).Value, form.DgvHeader(1, 0).Value})

        ' The Excel choice sets HeaderType to 1, shows the Excel design file and empties the
        ' header grid; going back to ASCII restores 0 and the one row.
        form.RbExcel.Checked = True
        Assert.Equal(1, AppSettings.General.HeaderType)
        Assert.Equal("design.json", form.TbCurrentCfg.Text)
        Assert.Equal(0, form.DgvHeader.RowCount)

        form.RbAscii.Checked = True
        Assert.Equal(0, AppSettings.General.HeaderType)
        Assert.Equal(AppSettings.ASCII.AsciiConfigFile, form.TbCurrentCfg.Text)
        Assert.Equal(1, form.DgvHeader.RowCount)
    End Sub

    ''' <summary>
    ''' The export itself belongs to the ASCII export tests; the window's part is the button and
    ''' the status, which names the target between angle brackets, where the open icons read it.
    ''' </summary>
    <Fact>
    Public Sub AsciiButtonExportsTheFileAndNamesItInTheStatus()
        Dim form = ShowMainWindow()
        ImportParts(form, False)
        UseAsciiDesign()

        Run(form, "PboxExportAscii_MouseDown", form.PbExportAscii, LeftClick)

        ' The pattern asks for angle brackets around a non-empty path ending in .csv.
        Assert.Matches("<[^>]+\.csv>", form.StatusFirst.Text)
    End Sub

    ''' <summary>
    ''' A licence and an ASCII design with one column, the characteristic ID, and a new output
    ''' folder.
    ''' </summary>
    Private Shared Sub UseAsciiDesign()
        LicenseValid = True
        AsciiReport.OutputFile.Path = NewTempFolder()
        AsciiReport.OutputValues = New AscValues
        ' The one column takes the ID found at index 1 of DescriptAscReportDesign().
        AsciiReport.OutputValues.AscValue.Add(New Asc_Values With {.Num = 1, .ID = DescriptAscReportDesign().Values(1)})
    End Sub

    <Fact>
    Public Sub WrittenWorkbookIsNamedForTheOpenIcons()
        Dim form = ShowMainWindow()
        Dim written = Path.Combine(NewTempFolder(), "report.xlsx")
        ' An empty file is enough to give the status a path that exists.
        File.WriteAllText(written, "")

        ' UpdateStatus takes the export result and puts the path into Status_ExcelFileWritten in
        ' place of {0}.
        Run(form, "UpdateStatus", New XlGlobal.XlExport With {.Success = True, .File = written})

        Assert.Equal(LangString("Status_ExcelFileWritten").Replace("{0}", written), form.StatusFirst.Text)
        Assert.Contains($"<{written}>", form.StatusFirst.Text)
        Assert.True(form.PbOpenFolder.Visible)
    End Sub

    <Fact>
    Public Sub ExportMenuOfSeveralFilesExportsTheLastOne()
        Dim form = ShowMainWindow()
        ImportParts(form)
        UseAsciiDesign()

        ' With two files loaded the button opens a menu instead of exporting; its third item
        ' exports the last file, which also selects index 1, Cover.
        Run(form, "PboxExportAscii_MouseDown", form.PbExportAscii, LeftClick)
        Dim menu = OpenMenuOf(form.PbExportAscii)
        Assert.Equal({LangString("RMC_ExportAll"), LangString("RMC_ExportSelected"), LangString("RMC_ExportLast")},
                     menu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)
        menu.Items(2).PerformClick()
        Application.DoEvents()

        Assert.Equal(1, form.CbFileName.SelectedIndex)
        Assert.Matches("<[^>]+\.csv>", form.StatusFirst.Text)
    End Sub

    ''' <summary>
    ''' The context menu shown for control (Mono keeps every tool strip in ToolStripManager).
    ''' </summary>
    Private Shared Function OpenMenuOf(control As Control) As ContextMenuStrip
        ' The private field holds WeakReferences; a collected strip has a Nothing Target and is
        ' dropped by OfType. Last takes the newest visible menu tagged with the control and throws
        ' if there is none.
        Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), List(Of WeakReference))
        Return strips.Select(Function(s) s.Target).OfType(Of ContextMenuStrip).Last(Function(m) m.Visible AndAlso m.Tag Is control)
    End Function

    <Fact>
    Public Sub ExcelButtonWithNoCharacteristicSelectedSaysSo()
        Dim form = ShowMainWindow()
        ImportParts(form, False)
        ' After the All lamp no characteristic is selected, so the Excel export stops with a red
        ' status.
        Run(form, "PbAmpel_Click", form.PbAll, EventArgs.Empty)

        Run(form, "PboxExportExcel_MouseDown", form.PbExportExcel, LeftClick)

        Assert.Equal(LangString("Status_NotSelected"), form.StatusFirst.Text)
        Assert.Equal(Color.Red, form.StStripFirst.BackColor)
    End Sub

    <Fact>
    Public Sub InfoPageShowsVersionAndLicenceAndCopiesTheKey()
        Dim form = ShowMainWindow()
        ' The licence data is set before the info page opens, so the page shows these values.
        LicenseInfo = New Engine_PCDLRN.License.LicenseInfos With {.CustomerName = "ACME", .Volume = "1", .DongleID = "KEY-0815"}

        Run(form, "PboxInfo_Click", form.PbInfo, EventArgs.Empty)

        Assert.True(form.SplitContInfo.Visible)
        Dim version = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
        ' The version is compared by its minor, build and private parts.
        Assert.Contains($"{version.FileMinorPart}.{version.FileBuildPart}.{version.FilePrivatePart}", form.LblAboutApp.Text)
        Assert.Equal("ACME", form.TlpInfo.Controls("LblLicOwner2").Text)
        ' A double-click on the key label copies its text.
        Run(form, "LblTextCopy_DoubleClick", form.TlpInfo.Controls("LblLicKey2"), EventArgs.Empty)
        Assert.Equal("KEY-0815", Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub LicenceRequestShowsTheRequestWindowModally()
        Dim form = ShowMainWindow()
        Dim shown As String = Nothing
        ' Run blocks while the request window is open modally, but the modal loop still handles
        ' messages, so this timer ticks inside it. Stopping first keeps later ticks from running,
        ' and closing the window lets Run return.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    Dim request = Application.OpenForms.OfType(Of Engine_PCDLRN.FrmLicenseRequest).FirstOrDefault
                                    If request Is Nothing Then Exit Sub
                                    closer.Stop()
                                    shown = request.Text
                                    request.Close()
                                End Sub
        closer.Start()

        Run(form, "BtLicRequest_Click", form.BtLicRequest, EventArgs.Empty)

        ' A recorded caption proves the request window opened while the handler was running.
        Assert.NotNull(shown)
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub TrayMenuBringsBackTheWindowAndLeavesWithIt()
        Dim form = ShowMainWindow()
        ' The tray icon is a private field, read by reflection.
        Dim tray = CType(GetType(FormFirst).GetField("trayIcon", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), NotifyIcon)
        Assert.True(tray.Visible)

        form.Hide()
        Dim menu = TrayMenu(tray)
        Assert.Equal({LangString("Context_Maximize"), LangString("Context_Close")}, menu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)
        menu.Items(0).PerformClick()
        Assert.True(form.Visible)

        form.Close()
        ' Closing the window hides the tray icon.
        Assert.False(tray.Visible)
    End Sub

    ''' <summary>
    ''' The menu the icon builds when it is pressed (its handler is joined on a task at Load).
    ''' </summary>
    Private Shared Function TrayMenu(tray As NotifyIcon) As ContextMenuStrip
        ' The protected OnMouseDown is called with a right click. The menu is cleared before each
        ' try, so a non-Nothing menu means the handler has built it. There are up to 50 tries 20
        ' ms apart, about one second; after that the result is Nothing.
        Dim press = GetType(NotifyIcon).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic)
        For attempt = 1 To 50
            tray.ContextMenuStrip = Nothing
            press.Invoke(tray, {New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)})
            If tray.ContextMenuStrip IsNot Nothing Then Return tray.ContextMenuStrip
            Threading.Thread.Sleep(20)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub GridDataErrorGoesToTheDebugFileWithoutABox()
        Dim form = ShowMainWindow()
        Dim e As DataGridViewDataErrorEventArgs = Nothing
        Try
            ' The exception is thrown and caught, so it carries a stack trace, as an error raised
            ' by the grid would.
            Throw New FormatException("not a column id")
        Catch ex As FormatException
            e = New DataGridViewDataErrorEventArgs(ex, 0, 0, DataGridViewDataErrorContexts.Commit)
        End Try

        Mdl_DataGrid.Dgv_DataError(form.DgvAsciiValues, e)

        ' ThrowException stays False, so the grid shows no box; the message goes to the debug file
        ' instead, tagged with the handler's name.
        Assert.False(e.ThrowException)
        Assert.Contains("<Dgv_DataError>; not a column id", File.ReadAllText(Path.Combine(WorkingPath, "Debug_VelviLin.txt")))
    End Sub

    <Fact>
    Public Sub SettingsAndWindowSurviveARestart()
        Dim form = ShowMainWindow()
        ' The folder is kept, so the second window reads the settings file the first one wrote on
        ' close.
        Dim folder = WorkingPath
        Dim lastPath = NewTempFolder()
        form.Bounds = New Rectangle(30, 40, 900, 620)
        form.CbDateFormat.Text = "dd.MM.yyyy"
        VelviLin.My.MySettings.Default.LastPathAscii = lastPath
        Try
            form.Close()
            ' The value is blanked after the close, so finding lastPath after reopening shows it
            ' was restored from the saved settings.
            VelviLin.My.MySettings.Default.LastPathAscii = ""

            form = ShowMainWindow(folder)

            Assert.Equal(New Rectangle(30, 40, 900, 620), form.Bounds)
            Assert.Equal("dd.MM.yyyy", form.CbDateFormat.Text)
            Assert.Equal(lastPath, VelviLin.My.MySettings.Default.LastPathAscii)
        Finally
            ' My.Settings is user-scoped and saved, so the value is cleared here to keep it out of
            ' later tests and runs.
            VelviLin.My.MySettings.Default.LastPathAscii = ""
            VelviLin.My.MySettings.Default.Save()
        End Try
    End Sub

    <Fact>
    Public Sub RunDrivenByStartParametersKeepsTheSavedSettings()
        Dim form = ShowMainWindow()
        AppStartParameter.Use = True
        form.Close()
        ' The folder is new, so a missing file shows that closing wrote no settings.
        Assert.False(File.Exists(SettingsFile))
    End Sub

End Class
