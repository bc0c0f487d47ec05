' Drives the main window's settings page through its handlers, called by name, and through raw
' window messages sent to its grids, then checks both the controls and the stored objects
' AppSettings, AsciiReport and ExcelReport. Each test opens the page through ShowSettingsPage, at
' times on a temporary settings folder written first so that the page starts with a given design.
' Grid edits go through ClickCell and WndProc so that the grid's own mouse and key handling runs.
' Header grid menus are found in ToolStripManager's private list, and Dispose closes the main
' window after every test.
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports VelviLin

''' <summary>
''' The jobs of the settings page: its groups, the general, Q-DAS, PC-DMIS and advanced settings,
''' the batch window, reset, the ASCII and Excel designs and drag and drop. A check box is changed
''' through its CheckState, as a click changes it.
''' </summary>
Public Class SettingsPageTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes one instance per test and disposes it afterwards, so each test's window is
    ''' closed before the next one opens.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMainWindow()
    End Sub

    Private Shared Function ShowSettingsPage(Optional settingsFolder As String = Nothing) As FormFirst
        Dim form = ShowMainWindow(settingsFolder)
        ' The page is opened by running the settings picture box's click handler, as a user's
        ' click would.
        Run(form, "PboxSettings_Click", form.PbSettings, EventArgs.Empty)
        Return form
    End Function

    Private Shared Function RowHeight(form As FormFirst, control As Control) As Single
        ' The control's row picks its RowStyle; a collapsed group sets the height of its rows to
        ' 0, as the next test shows.
        Return form.TlpSettings.RowStyles(form.TlpSettings.GetRow(control)).Height
    End Function

    <Fact>
    Public Sub GroupButtonCollapsesAndExpandsItsRows()
        Dim form = ShowSettingsPage()
        Assert.True(form.SplitContSettings.Visible)
        ' The expanded height is kept so the second click can be checked to restore it exactly.
        Dim height = RowHeight(form, form.CbLanguage)

        ' The first click collapses the group: row height 0, the combo box hidden and
        ' CollapsGeneralMenu saved as True. The second click reverses all three.
        Run(form, "BtExpand_Click", form.BtGeneral, EventArgs.Empty)
        Assert.Equal(0, RowHeight(form, form.CbLanguage))
        Assert.False(form.CbLanguage.Visible)
        Assert.True(VelviLin.My.MySettings.Default.CollapsGeneralMenu)

        Run(form, "BtExpand_Click", form.BtGeneral, EventArgs.Empty)
        Assert.Equal(height, RowHeight(form, form.CbLanguage))
        Assert.True(form.CbLanguage.Visible)
        Assert.False(VelviLin.My.MySettings.Default.CollapsGeneralMenu)
    End Sub

    <Fact>
    Public Sub ThemeToggleRecoloursThePage()
        Dim form = ShowSettingsPage()
        ' Setting Checked from code runs the toggle's change handling, which stores ThemeLight and
        ' recolours the panel white.
        form.TogButTheme.Checked = True
        Assert.True(AppSettings.General.ThemeLight)
        Assert.Equal(Color.White.ToArgb, form.SplitContBase.Panel2.BackColor.ToArgb)

        ' A click on the dark label switches back to the dark colour, RGB 19, 46, 53, compared by
        ' ARGB value.
        Run(form, "LblThemeDark_Click", form.LblThemeDark, EventArgs.Empty)
        Assert.False(AppSettings.General.ThemeLight)
        Assert.Equal(Color.FromArgb(19, 46, 53).ToArgb, form.SplitContBase.Panel2.BackColor.ToArgb)
    End Sub

    ''' <summary>
    ''' Choosing a language asks and restarts the program (neither can run here); what the restart
    ''' relies on is that the start takes the saved language.
    ''' </summary>
    <Fact>
    Public Sub SavedLanguageIsTakenAtTheNextStart()
        ' The language is saved before the start reads it. Finally puts index 0 back before the
        ' asserts, because the start has already applied index 1.
        Dim settings = VelviLin.My.MySettings.Default
        settings.UILanguage = 1
        settings.Save()
        Try
            ShowMainWindow()
        Finally
            settings.UILanguage = 0
            settings.Save()
        End Try
        ' Index 1 must reach both the program's culture name and the thread's UI culture.
        Assert.Equal("de-DE", UICultureName)
        Assert.Equal("de-DE", Threading.Thread.CurrentThread.CurrentUICulture.Name)
    End Sub

    <Fact>
    Public Sub DateFormatChangesTheExample()
        Dim form = ShowSettingsPage()
        ' Setting Text is enough for the change handler to store the format and redraw the
        ' example.
        form.CbDateFormat.Text = "dd.MM.yyyy"
        Assert.Equal("dd.MM.yyyy", AppSettings.General.DateFormat)
        Assert.Equal(Date.Now.ToString("dd.MM.yyyy"), form.LbDateFormatExample.Text)
    End Sub

    <Fact>
    Public Sub QdasIdSourcesAndSeparatorAreStored()
        Dim form = ShowSettingsPage()
        ' Before the first ID source has a value, the second source box stays hidden.
        Assert.False(form.CbIdFrom2.Visible)

        form.CbIdFrom1.Text = "K2001"
        form.CbIdSeparator.Text = "-"

        ' QdasIdFrom always holds three slots, and unused ones are empty strings.
        Assert.Equal({"K2001", "", ""}, AppSettings.QDAS.QdasIdFrom)
        Assert.True(form.CbIdFrom2.Visible)
        Assert.Equal("-", AppSettings.QDAS.IdSeparator)
    End Sub

    <Fact>
    Public Sub PcDmisSettingsAreStored()
        Dim form = ShowSettingsPage()
        form.ChbShowProgress.CheckState = CheckState.Checked

        form.ChbTruePos.CheckState = CheckState.Checked
        form.ChbInternalPosReporting.CheckState = CheckState.Checked
        form.ChbMultilineComments.CheckState = CheckState.Unchecked
        form.ChbMinimizeToTray.CheckState = CheckState.Checked
        ' Choosing the Ex command mode radio button stores mode 2.
        form.RbPcdCmdModeEx.Checked = True

        With AppSettings.PCDMIS
            ' The four check boxes are compared at once as an array, in the order in which they
            ' were set above.
            Assert.Equal({True, True, False, True}, {.OutputTPAxisOnly, .InternalPositiveReporting, .MultiLineComments, .MinimizeToTray})
            Assert.Equal(2, .PcdCmdMode)
        End With
        Assert.False(AppSettings.Advanced.ShowProgress)
    End Sub

    <Fact>
    Public Sub AdvancedSettingsAreStoredAndShown()
        Dim form = ShowSettingsPage()
        ImportParts(form, False)
        form.ChbMinimizeToTray.CheckState = CheckState.Checked

        form.ChbShowProgress.CheckState = CheckState.Checked
        form.ChbUseAxisLetterEx.CheckState = CheckState.Checked
        ' The selected index equals the number of places, as the reset test also shows with index
        ' 3.
        form.CbDecimalPlaces.SelectedIndex = 5
        form.TbActionLimit.Text = "80"

        With AppSettings.Advanced
            Assert.Equal({True, True}, {.ShowProgress, .AxLetterExtended})
            Assert.Equal(5, .DecimalPlaces)
            Assert.Equal("80", .ActionLimit)
        End With
        Assert.False(AppSettings.PCDMIS.MinimizeToTray)
        ' With five places, the value 10.02 of the fourth property is shown as "10.02000".
        Assert.Equal("10.02000", PropertyValue(form, 4))
    End Sub

    ''' <summary>
    ''' With the grid filtered to the out-of-tolerance D2, new decimal places show D2, not D1.
    ''' </summary>
    <Fact>
    Public Sub DecimalPlacesShowTheFilteredRowsCharacteristic()
        Dim form = ShowSettingsPage()
        ImportParts(form, False)
        ' With "always all" off, a click on the out-of-tolerance light filters the grid to D2, so
        ' its value 5.3 is shown as "5.30000".
        form.ChbAlwaysAll.CheckState = CheckState.Unchecked
        Run(form, "PbAmpel_Click", form.PbOOT, EventArgs.Empty)

        form.CbDecimalPlaces.SelectedIndex = 5
        Assert.Equal("5.30000", PropertyValue(form, 4))
    End Sub

    <Fact>
    Public Sub BatchWindowShowsTheStartParametersOfTheRun()
        Dim form = ShowSettingsPage()
        ' The start parameters are set directly, because this run was not started with them.
        AppStartParameter.Export = ExportType.ASCII
        AppStartParameter.OutputPath = "C:\out"

        Run(form, "BtBatch_Click", form.BtBatch, EventArgs.Empty)

        Dim batch = VelviLin.My.MyProject.Forms.FormBatch
        Assert.True(batch.Visible)
        ' Cell 0 holds a parameter name and cell 1 its value; ToDictionary throws on a repeated
        ' name, so the names must be unique.
        Dim rows = batch.DgvBatch.Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells(0).Value), Function(r) CStr(r.Cells(1).Value))
        Assert.Equal("ASCII", rows("Export"))
        Assert.Equal("C:\out", rows("OutputPath"))
        ' Import was never set, so its value cell is Nothing and CStr keeps it Nothing.
        Assert.Null(rows("Import"))
    End Sub

    ''' <summary>
    ''' Reset asks first; this runs what follows a Yes, with a group collapsed and settings changed.
    ''' </summary>
    <Fact>
    Public Sub ResetGivesTheDefaultsBackWithoutBreakingTheGroupsOrLists()
        Dim form = ShowSettingsPage()
        Dim height = RowHeight(form, form.CbLanguage)
        ' Collapse one group and change two settings, so the reset has something to undo.
        Run(form, "BtExpand_Click", form.BtGeneral, EventArgs.Empty)
        form.CbDecimalPlaces.SelectedIndex = 5
        form.CbDateFormat.Text = "dd.MM.yyyy"

        ' This is what follows a Yes: default settings are read, and LoadSettings pushes them into
        ' every control.
        AppSettings = JsonHandling.GetAppSettings(SettingsFile, True, 0)
        Run(form, "LoadSettings")

        Assert.Equal(3, AppSettings.Advanced.DecimalPlaces)
        Assert.Equal(3, form.CbDecimalPlaces.SelectedIndex)
        Assert.Equal("yyyy-MM-dd", form.CbDateFormat.Text)
        ' The date format list still has five items after the reload, so reloading does not add
        ' its items again.
        Assert.Equal(5, form.CbDateFormat.Items.Count)
        ' The group was still collapsed from before the reset, so one click must expand it to its
        ' first height.
        Run(form, "BtExpand_Click", form.BtGeneral, EventArgs.Empty)
        Assert.Equal(height, RowHeight(form, form.CbLanguage))
    End Sub

    ''' <summary>
    ''' A saved ASCII design with the header field K1001 and two output columns, which the settings
    ''' name, so the page starts with it.
    ''' </summary>
    Private Shared Function SettingsWithAsciiDesign() As String
        ' Each call uses a fresh folder, so tests never share design or settings files.
        Dim folder = NewTempFolder()
        Dim design As New AsciiDesign With {.ConfigType = ConfigType.ASCII}
        design.HeaderTraceFields.eg.Add(New Asc_Header With {.Name = "K1001", .Description = "Part"})
        ' The first two names from DescriptAscReportDesign become the design's output column IDs.
        For Each column In DescriptAscReportDesign().Values.Take(2)
            design.OutputValues.AscValue.Add(New Asc_Values With {.ID = column})
        Next
        Dim designFile = Path.Combine(folder, "design.json")
        JsonHandling.WriteJsonFile(designFile, design)
        Dim settings = JsonHandling.GetAppSettings(Nothing, True)
        settings.ASCII.AsciiConfigFile = designFile
        ' The settings file sits in the folder under the name the start looks for, and it points
        ' at the design file written above.
        JsonHandling.WriteJsonFile(Path.Combine(folder, "Settings_VelviLin.json"), New Root(settings))
        Return folder
    End Function

    <Fact>
    Public Sub AsciiHeaderFieldsAreEditedPastedAndDeleted()
        Dim form = ShowSettingsPage(SettingsWithAsciiDesign())
        Dim grid = form.DgvAscHeaderTraces
        ' A DataGridView indexer takes the column first and then the row, so this is the name cell
        ' of row 0.
        Assert.Equal("K1001", grid(0, 0).Value)

        ' The text goes through the grid's editing control, and EndEdit commits it to the stored
        ' design.
        grid.CurrentCell = grid(1, 0)
        grid.BeginEdit(False)
        grid.EditingControl.Text = "Part name"
        grid.EndEdit()
        Assert.Equal("Part name", AsciiReport.HeaderTraceFields.eg(0).Description)

        ' Three tab-separated lines become three new rows, each holding a name and a description.
        Clipboard.SetText("K1004" & vbTab & "Number" & vbCrLf & "K1005" & vbTab & "Order" & vbCrLf & "K1006" & vbTab & "Date")
        ' Right-clicking the new row opens the menu, whose item 1 is Paste, so the rows are added
        ' after K1001.
        ClickCell(grid, 0, grid.NewRowIndex, MouseButtons.Right)
        Dim menu = OpenHeaderMenu()
        Run(menu, "OnItemClicked", New ToolStripItemClickedEventArgs(menu.Items(1)))
        Assert.Equal({"K1001", "K1004", "K1005", "K1006"}, AsciiReport.HeaderTraceFields.eg.Select(Function(h) h.Name))
        Assert.Equal("Date", AsciiReport.HeaderTraceFields.eg(3).Description)

        ' The handler is called directly with a right button on row 0, so Delete removes K1001.
        Run(form, "DgvHeaderTraces_CellMouseUp", grid, New DataGridViewCellMouseEventArgs(0, 0, 0, 0, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)))
        menu = OpenHeaderMenu()
        ' The menu holds Copy, Paste and Delete row in that order, which is what the item indexes
        ' above rely on.
        Assert.Equal({LangString("RMC_Copy"), LangString("RMC_Paste"), LangString("RMC_DeleteRow")}, menu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)
        Run(menu, "OnItemClicked", New ToolStripItemClickedEventArgs(menu.Items(2)))
        Assert.Equal({"K1004", "K1005", "K1006"}, AsciiReport.HeaderTraceFields.eg.Select(Function(h) h.Name))
    End Sub

    ''' <summary>
    ''' A name typed into a header grid's new row stays a header field when another cell is clicked.
    ''' </summary>
    <Fact>
    Public Sub HeaderFieldTypedIntoTheNewRowIsKept()
        Dim form = ShowSettingsPage(SettingsWithAsciiDesign())
        Dim grid = form.DgvAscHeaderTraces

        ClickCell(grid, 0, grid.NewRowIndex)
        ' Each letter is sent as a WM_CHAR message with its character code, which starts the edit
        ' in the new row as typing would.
        For Each c In "K1002"
            Run(grid, "WndProc", Message.Create(grid.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero))
        Next
        ' Clicking another cell ends the edit, and the new row must then be kept as a header
        ' field.
        ClickCell(grid, 1, 0)

        Assert.Equal({"K1001", "K1002"}, AsciiReport.HeaderTraceFields.eg.Select(Function(h) h.Name))
    End Sub

    ''' <summary>
    ''' A click through the grid's own mouse handling (its button-down and button-up messages) in
    ''' the middle of a cell.
    ''' </summary>
    Private Shared Sub ClickCell(grid As DataGridView, column As Integer, row As Integer, Optional button As MouseButtons = MouseButtons.Left)
        Dim cell = grid.GetCellDisplayRectangle(column, row, False)
        ' lParam holds y in the high word and x in the low word. For example, a cell at X 10, Y
        ' 20, 100 by 22 gives x 60, y 31 and the value 31 << 16 Or 60 = 2031676.
        Dim position As New IntPtr(((cell.Y + cell.Height \ 2) << 16) Or (cell.X + cell.Width \ 2))
        ' &H201 and &H204 are the left and right button-down messages, and down + 1 gives the
        ' matching button-up. A wParam of 1 or 2 is the pressed button's flag.
        Dim down As Integer = If(button = MouseButtons.Left, &H201, &H204)
        Run(grid, "WndProc", Message.Create(grid.Handle, down, New IntPtr(If(button = MouseButtons.Left, 1, 2)), position))
        Run(grid, "WndProc", Message.Create(grid.Handle, down + 1, IntPtr.Zero, position))
    End Sub

    ''' <summary>
    ''' The copy/paste/delete menu shown for a header grid (Mono keeps every tool strip in
    ''' ToolStripManager).
    ''' </summary>
    Private Shared Function OpenHeaderMenu() As ContextMenuStrip
        ' The private static field holds weak references. A collected strip's Target is Nothing
        ' and OfType drops it; Last takes the newest visible menu and throws if none is visible.
        Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), List(Of WeakReference))
        Return strips.Select(Function(s) s.Target).OfType(Of ContextMenuStrip).Last(Function(m) m.Visible)
    End Function

    <Fact>
    Public Sub AsciiFileNamePartsMakeTheExample()
        Dim form = ShowSettingsPage()
        ' The file name part boxes are taken in control order, and each item is a KeyValuePair.
        Dim parts = form.TlpAsciiOutputFile.Controls.OfType(Of ComboBox).ToArray

        parts(0).SelectedIndex = 1
        Dim chosen = CType(parts(0).SelectedItem, KeyValuePair(Of String, String))

        ' The item's key is what gets stored, while its value is what the example name shows.
        Assert.Equal(chosen.Key, AsciiReport.OutputFile.Name(0))
        Assert.True(parts(1).Visible)
        Assert.Contains(chosen.Value, form.LblOutputFileNameExample.Text)
    End Sub

    ''' <summary>
    ''' A click on the new row opens the column list; the item picked there is one more column of
    ''' the design, and none is added when the new row is left with no pick. The loaded design's
    ''' binding stands on its first column, not its last.
    ''' </summary>
    <Fact>
    Public Sub OutputColumnIsAddedThroughTheGridsColumnList()
        Dim form = ShowSettingsPage(SettingsWithAsciiDesign())
        Dim grid = form.DgvAsciiValues
        Dim columns = DescriptAscReportDesign().Values

        ' A click on the new row opens the column list at once, which is why DroppedDown is
        ' asserted.
        ClickCell(grid, 0, grid.NewRowIndex)
        Dim list = CType(grid.EditingControl, DataGridViewComboBoxEditingControl)
        Assert.True(list.DroppedDown)
        list.SelectedItem = columns(3)
        ' Leaving for row 0 commits the pick as a third column. Entering the new row again and
        ' leaving with no pick must add nothing.
        ClickCell(grid, 0, 0)
        ClickCell(grid, 0, grid.NewRowIndex)
        ClickCell(grid, 0, 1)

        ' Columns 0 and 1 come from the saved design and column 3 from the pick.
        Assert.Equal({columns(0), columns(1), columns(3)}, AsciiReport.OutputValues.AscValue.Select(Function(v) v.ID))
    End Sub

    <Fact>
    Public Sub PickedFileNameSeparatorJoinsTheExportName()
        Dim form = ShowSettingsPage()
        ImportParts(form, False)
        form.TbOutputPath.Text = NewTempFolder()
        Dim parts = form.TlpAsciiOutputFile.Controls.OfType(Of ComboBox).ToArray
        ' With the imported parts, the two picked parts give "Housing" and "B".
        parts(0).SelectedIndex = 1
        parts(1).SelectedIndex = 2

        ' The separator at index 3 joins the parts, giving the "-" seen in the expected name.
        form.CbOutputFileSeparator.SelectedIndex = 3

        Assert.EndsWith("Housing-B.csv", AsciiFileName(form.TlpAsciiOutputFile))
    End Sub

    <Fact>
    Public Sub ExcelDesignTypeAndDirectionMakeANewDesign()
        Dim form = ShowSettingsPage()

        ' Design type 1 stores XlDesign1 and hides report row 16.
        form.CbXlDesignType.SelectedIndex = 1
        Assert.Equal(XlDesignType.XlDesign1, ExcelReport.DesignType)
        Assert.False(form.DgvReportData.Rows(16).Visible)

        ' The direction changes on MouseDown, so its handler is run with a left click.
        Run(form, "RbDimInColumns_MouseDown", form.RbDimInColumns, LeftClick)
        Assert.Equal(XlDirection.Column, ExcelReport.ReportFormat)
        Assert.True(form.RbDimInColumns.Checked)
    End Sub

    ''' <summary>
    ''' A report column cell edited to a single "-" is emptied without an error box.
    ''' </summary>
    <Fact>
    Public Sub ReportCellOfOneSignIsEmptied()
        Dim form = ShowSettingsPage()
        Dim grid = form.DgvReportData
        Dim column = form.DgvReportDataCol3.Index

        ' MessageBoxesDuring gathers every box shown while the action runs.
        Dim boxes = MessageBoxesDuring(
            Sub()
                ClickCell(grid, column, 0)
                ' F2 opens the cell; Mono opens it on a typed letter or digit only.
                Run(grid, "WndProc", Message.Create(grid.Handle, &H100, New IntPtr(Keys.F2), IntPtr.Zero))
                ' The WM_CHAR for "-" types a single minus into the opened cell.
                Run(grid, "WndProc", Message.Create(grid.Handle, &H102, New IntPtr(AscW("-"c)), IntPtr.Zero))
                ' Clicking the next row ends the edit, and the handler then empties the cell
                ' instead of reporting an error.
                ClickCell(grid, column, 1)
            End Sub)

        Assert.Empty(boxes)
        Assert.Equal("", ExcelReport.Report(0).Column)
    End Sub

    ''' <summary>
    ''' Settings that still name an older .cfg whose .json lies beside it start with that .json's
    ''' design.
    ''' </summary>
    <Fact>
    Public Sub StoredCfgWithItsJsonStartsWithTheJsonDesign()
        Dim folder = NewTempFolder()
        ' The design gets one report entry for each XlPropName value and column direction, so the
        ' check below can tell it apart.
        Dim design As New ExcelDesign With {.ConfigType = ConfigType.EXCEL, .ReportFormat = XlDirection.Column}
        For Each prop As XlPropName In [Enum].GetValues(GetType(XlPropName))
            design.Report.Add(New Excel_Report With {.Name = prop})
        Next
        JsonHandling.WriteJsonFile(Path.Combine(folder, "sheet.json"), design)
        Dim settings = JsonHandling.GetAppSettings(Nothing, True)
        ' The settings name sheet.cfg, but only sheet.json exists in the same folder.
        settings.EXCEL.ExcelConfigFile = Path.Combine(folder, "sheet.cfg")
        JsonHandling.WriteJsonFile(Path.Combine(folder, "Settings_VelviLin.json"), New Root(settings))

        Dim form = ShowSettingsPage(folder)

        ' The start must switch to the .json beside the .cfg and load its column direction.
        Assert.Equal(Path.Combine(folder, "sheet.json"), form.TbXlConfigFile.Text)
        Assert.Equal(XlDirection.Column, ExcelReport.ReportFormat)
        Assert.True(form.RbDimInColumns.Checked)
    End Sub

    ''' <summary>
    ''' A dropped design of another type is refused with a message and the loaded ASCII design
    ''' stays.
    ''' </summary>
    <Fact>
    Public Sub DroppedExcelDesignLeavesTheAsciiDesign()
        Dim form = ShowSettingsPage(SettingsWithAsciiDesign())
        Dim designFile = Path.Combine(NewTempFolder(), "sheet.json")
        ' A valid Excel design is dropped on the ASCII box, so only its type makes it wrong.
        JsonHandling.WriteJsonFile(designFile, New ExcelDesign With {.ConfigType = ConfigType.EXCEL})

        Dim boxes = MessageBoxesDuring(Sub() Run(form, "AsciiConfig_DragDrop", form.TbAsciiConfigFile, New DragEventArgs(New DataObject(DataFormats.FileDrop, {designFile}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)))

        ' Exactly one message is shown, and the ASCII design loaded from the settings stays in
        ' place.
        Assert.Single(boxes)
        Assert.Equal(ConfigType.ASCII, AsciiReport.ConfigType)
        Assert.Equal("K1001", AsciiReport.HeaderTraceFields.eg(0).Name)
    End Sub

    <Fact>
    Public Sub DroppedFolderAndDesignFileFillTheirBoxes()
        Dim form = ShowSettingsPage()
        Dim folder = NewTempFolder()
        ' Each call makes drop data holding a single path, with Copy as the only allowed effect.
        Dim drop = Function(item As String) New DragEventArgs(New DataObject(DataFormats.FileDrop, {item}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)

        Dim enter = drop(folder)
        ' Ascii_DragEnter is called directly and must accept a folder by setting Copy.
        form.Ascii_DragEnter(form.TbOutputPath, enter)
        Assert.Equal(DragDropEffects.Copy, enter.Effect)
        Run(form, "OutputPath_DragDrop", form.TbOutputPath, drop(folder))
        Assert.Equal(folder, AsciiReport.OutputFile.Path)

        ' The separator "|" is not the default, so seeing it proves that the dropped design was
        ' loaded.
        Dim design As New AsciiDesign With {.ConfigType = ConfigType.ASCII, .Separator = "|"}
        Dim designFile = Path.Combine(folder, "design.json")
        JsonHandling.WriteJsonFile(designFile, design)
        Run(form, "AsciiConfig_DragDrop", form.TbAsciiConfigFile, drop(designFile))
        Assert.Equal(designFile, form.TbAsciiConfigFile.Text)
        Assert.Equal("|", AsciiReport.Separator)
    End Sub

End Class
