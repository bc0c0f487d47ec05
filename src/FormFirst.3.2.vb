' Wires up and initializes the main window's controls: event handlers, settings loading, window
' layout and localized tooltips. Loading copies values from the shared AppSettings and the JSON
' report designs (AsciiReport and ExcelReport) into the controls. Handlers that would react to
' these programmatic changes are detached first and reattached afterwards. Several timer ticks
' move work onto the form's thread before touching controls, and other handlers keep tooltips,
' drop-down widths, grid heights and the chain of ASCII output-file-name boxes in step with user
' input.
Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Threading
Imports VelviLin.CfgToJson
Imports VelviLin.JsonHandling
Imports VelviLin.Mdl_DataGrid
Imports VelviLin.Mdl_Functions
Imports VelviLin.Mdl_Language
Imports VelviLin.Mdl_Variables


Partial Public Class FormFirst
    Inherits Form

    ''' <summary>
    ''' Runs a QDAS import once: the timer is stopped first so later ticks cannot start a second
    ''' import. invokeRqd differs from True only when no marshalling is needed, so the home page and
    ''' import run directly on the form's thread; otherwise they are posted through Invoke. Errors
    ''' are reported instead of escaping the tick.
    ''' </summary>
    Private Sub TimerImportFromQdas_Tick(sender As Object, e As EventArgs) Handles TimerImportFromQdas.Tick
        Dim invoke_required As Boolean = True
        Try
            TimerImportFromQdas.Stop()
            ' ReSharper disable once RedundantAssignment
            Dim invokeRqd As Boolean = InvokeRequired
            ' ReSharper disable once HeuristicUnreachableCode
            If invokeRqd <> invoke_required Then
                ' Shows the startup page on AutoClose.
                ShowPage(SplitContHome)
                ImportData("STAT")
            Else
                Invoke(DirectCast(Sub()
                                      ' Shows the startup page on AutoClose.
                                      ShowPage(SplitContHome)
                                      ImportData("STAT")
                                  End Sub, MethodInvoker))
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One-shot close timer: it stops itself, so the exit check happens once per Start. The
    ''' application exits only when the shared AutoExit flag is set.
    ''' </summary>
    Private Sub TimerCloseApp_Tick(sender As Object, e As EventArgs)
        TimerCloseApp.Stop()
        ' Close the whole App if "Auto-Exit" is checked
        If AutoExit Then Application.Exit()
    End Sub

    ''' <summary>
    ''' Marks the PCD session online with termination type 1 and starts the end-of-execution timer.
    ''' It then sets AutoExit so a later close tick exits the application.
    ''' </summary>
    Private Sub TimerCloseInLoop_Tick(sender As Object, e As EventArgs)
        Dim invoke_required As Boolean = True
        Try
            PcdOnline = True
            PcdTerminationType = 1
            TimerCloseInLoop.Stop()
            ' Check if the timer tick runs on the GUI Thread
            Dim invokeRqd As Boolean = InvokeRequired

            ' False means the tick is already on the form's thread, so the timer can be started
            ' directly; otherwise the start is marshalled through Invoke so the timer is started
            ' from the form's thread.
            If invokeRqd <> invoke_required Then
                TimerPcdEndExecution.Start()
            Else
                Invoke(DirectCast(Sub() TimerPcdEndExecution.Start(), MethodInvoker))
            End If

            ' Close the whole App if "Auto-Exit" is checked
            AutoExit = True
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hover highlight for the navigation icons. The colour comes from ChangeColor with the side
    ''' panel's background and the factor 0.7, so it follows the current theme rather than a fixed
    ''' colour.
    ''' </summary>
    Private Sub PictureBox_MouseMove(sender As Object, e As MouseEventArgs)
        Dim pb = TryCast(sender, PictureBox)
        pb.BackColor = ChangeColor(SplitContBase.Panel1.BackColor, 0.7)
    End Sub

    ''' <summary>
    ''' Clearing the highlight back to Transparent lets the panel colour show through again.
    ''' </summary>
    Private Sub PictureBox_MouseLeave(sender As Object, e As EventArgs)
        Dim pb = TryCast(sender, PictureBox)
        pb.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Only texts longer than 20 characters get a tooltip showing the full text; shorter texts are
    ''' assumed to fit in the box.
    ''' </summary>
    Private Sub TextBox_MouseHover(sender As Object, e As EventArgs)
        Dim tb As Control = DirectCast(sender, Control)
        If tb.Text.Length > 20 Then
            ToolTip1.SetToolTip(tb, tb.Text)
        End If
    End Sub

    ''' <summary>
    ''' Shows the selected item's text as the tooltip. With no selection, SelectedIndex is -1 and
    ''' the indexer throws; the empty Catch ignores this, so no tooltip is set.
    ''' </summary>
    Private Sub ComboBox_MouseHover(sender As Object, e As EventArgs)
        Try
            Dim cb As ComboBox = DirectCast(sender, ComboBox)
            If cb.Items.Count > 0 Then
                ToolTip1.SetToolTip(cb, cb.Items(cb.SelectedIndex).ToString)
            End If
        Catch ex As Exception
        End Try
    End Sub


    ' Change the TableLayoutPanel size to the datagrid size on every row
    Private Sub Dgv_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs)
        ' Rows added and rows removed both use the same recalculation with factor 1.5, so the
        ' hosting layout cell follows the grid's row count in both directions.
        SetTlpCellHeight(DirectCast(sender, DataGridView), 1.5)
    End Sub

    Private Sub Dgv_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs)
        SetTlpCellHeight(DirectCast(sender, DataGridView), 1.5)
    End Sub

    ''' <summary>
    ''' Widens the drop-down list to the value computed by DropDownWidth before it opens; empty
    ''' boxes are skipped.
    ''' </summary>
    Private Sub Cbx_MouseHover(sender As Object, e As EventArgs)
        Try
            Dim cb As ComboBox = DirectCast(sender, ComboBox)
            If cb.Items.Count > 0 Then
                cb.DropDownWidth = DropDownWidth(cb)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the chain of output-file-name boxes consistent. The control name is split into a
    ''' prefix and a one-digit index, so the scheme only works for indices 1 to 9. For example, with
    ''' box 3 changed and a maximum of 5, boxes 4 and 5 are hidden. They are refilled with box 3's
    ''' items minus its selected item, and only box 4 is shown again when box 3 has an entry past
    ''' index 0.
    ''' </summary>
    Private Sub CbOutputFileName_SelectedIndexChanged(sender As Object, e As EventArgs)
        Try
            Dim cb As ComboBox = DirectCast(sender, ComboBox)
            Dim currentName As String = cb.Name.Remove(cb.Name.Length - 1)
            Dim currentNameNr As Integer = CInt(cb.Name.Substring(cb.Name.Length - 1))
            If currentNameNr <> MaxCbxOutputFileName Then
                For i As Integer = currentNameNr To MaxCbxOutputFileName - 1
                    ' "&" binds more loosely than "+", so i + 1 is added first and then appended
                    ' to the name prefix, giving for example "CbOutputFileName4".
                    Dim cbNext As ComboBox = DirectCast(TlpAsciiOutputFile.Controls(currentName & i + 1), ComboBox)
                    cbNext.Visible = False
                    cbNext.Items.Clear()
                    cbNext.Items.AddRange(cb.Items.Cast(Of Object)().Select(Function(o) o).ToArray())
                    If cb.SelectedItem IsNot Nothing Then
                        If cb.SelectedItem.ToString.Length > 0 Then
                            cbNext.Items.Remove(cb.SelectedItem)
                        End If
                    End If
                Next
                Dim cbNextCurrent As ComboBox = DirectCast(TlpAsciiOutputFile.Controls(currentName & currentNameNr + 1), ComboBox)
                If cb.SelectedIndex > 0 Then cbNextCurrent.Visible = True
            End If

            ' The name list is written back only once the form has finished loading, so the
            ' selections made while LoadSettings restores the boxes don't overwrite the saved
            ' values. Default five empty strings match the five boxes read by index.
            If FormIsLoaded Then
                If AsciiReport.OutputFile.Name Is Nothing Then
                    AsciiReport.OutputFile.Name = New List(Of String) From {"", "", "", "", ""}
                End If

                ' The list's Count, not the control count, limits how many boxes are read; box i
                ' fills slot i - 1.
                For i As Integer = 1 To AsciiReport.OutputFile.Name.Count
                    cb = DirectCast(TlpAsciiOutputFile.Controls(currentName & i), ComboBox)
                    AsciiReport.OutputFile.Name(i - 1) = cb.Text
                Next
            End If

            ' The example label is refreshed on every change, including changes made during
            ' loading.
            UpdateLblOutputFileExample()
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Subscribes the dynamic handlers in code. Each AddHandler adds another subscription, so
    ''' running this more than once would make each handler fire repeatedly.
    ''' </summary>
    Private Sub SetHandlers()
        Try
            ' Adds MouseHover Events to CbFileName
            AddHandler CbFileName.MouseHover, AddressOf Cbx_MouseHover
            ' CbFileName gets two hover handlers: one adjusts the drop-down width, the other sets
            ' the selection tooltip.
            AddHandler CbFileName.MouseHover, AddressOf ComboBox_MouseHover
            ' Adds MouseHover Events to every TextBox
            AddHandler TbConfigFile.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbOutputPath.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbCurrentCfg.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbPartNumber.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbPartDescription.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbPartAmendmentStatus.MouseHover, AddressOf TextBox_MouseHover
            ' Set Validation for every DataGridView on Number Errors
            AddHandler DgvAsciiValues.DataError, AddressOf Dgv_DataError
            AddHandler DgvXlGeneralTraces.DataError, AddressOf Dgv_DataError
            AddHandler DgvXlHeaderTraces.DataError, AddressOf Dgv_DataError
            ' Check and use only digits if set
            AddHandler TbActionLimit.KeyPress, AddressOf OnlyDigits_KeyPress
            ' Recalculates the TableLayoutPanel size after DataGridViewRow added
            AddHandler DgvHeader.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvReportData.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvAsciiValues.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvAscHeaderTraces.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvXlHeaderTraces.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvXlGeneralTraces.RowsAdded, AddressOf Dgv_RowsAdded
            ' Recalculates the TableLayoutPanel size after DataGridViewRow remove
            AddHandler DgvAscHeaderTraces.RowsRemoved, AddressOf Dgv_RowsRemoved
            AddHandler DgvXlHeaderTraces.RowsRemoved, AddressOf Dgv_RowsRemoved
            AddHandler DgvXlGeneralTraces.RowsRemoved, AddressOf Dgv_RowsRemoved
            ' Add handlers for DataChecking
            AddHandler DgvReportData.EditingControlShowing, AddressOf Dgv_EditingControlShowing
            ' DgvXlHeaderTraces uses a different editing-control handler than DgvReportData.
            AddHandler DgvXlHeaderTraces.EditingControlShowing, AddressOf DgvAsterisk_EditingControlShowing

            ' Adds MouseHover Events to CbFileName Ascii
            For i As Integer = 1 To 5
                ' The five output-name boxes are found by their numbered names inside
                ' TlpAsciiOutputFile. A missing name makes DirectCast of Nothing yield Nothing,
                ' and AddHandler then throws, which is caught below.
                Dim cbo = DirectCast(TlpAsciiOutputFile.Controls("CbOutputFileName" & i), ComboBox)
                AddHandler cbo.MouseHover, AddressOf Cbx_MouseHover
                AddHandler cbo.SelectedIndexChanged, AddressOf CbOutputFileName_SelectedIndexChanged
            Next

            ' Set the Click and Hover Events for all PictureBoxes
            For Each pb As PictureBox In GetAllControls(Of PictureBox)(SplitContBase.Panel1)
                ' Every PictureBox in the side panel gets the hover pair, however deeply nested,
                ' as collected by GetAllControls.
                AddHandler pb.MouseMove, AddressOf PictureBox_MouseMove
                AddHandler pb.MouseLeave, AddressOf PictureBox_MouseLeave
            Next
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies saved settings and report designs into the controls. Language and ASCII-cell handlers
    ''' are detached at the start and reattached at the end, so filling the controls doesn't trigger
    ''' them.
    ''' </summary>
    Private Sub LoadSettings()
        Try
            RemoveHandler CbLanguage.SelectedIndexChanged, AddressOf CbLanguage_SelectedIndexChanged
            RemoveHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
            ' Set Selected Index of ComboBox CbLanguage
            CbLanguage.SelectedIndex = My.Settings.UILanguage

            ' These are the fixed date format choices; the saved format is then set as text, so a
            ' value outside this list still shows.
            CbDateFormat.Items.AddRange({"yyyy-MM-dd", "dd.MM.yyyy", "yyyyMMdd"})

            Dim gen As General = AppSettings.General

            ' Set theme to light or dark
            TogButTheme.Checked = gen.ThemeLight
            ' Set immediately original string format if GUI text exists, so it is fast by saving
            CbDateFormat.Text = gen.DateFormat
            ChbMinimizeToTray.Checked = gen.MinimizeToTray
            ChbShowProgress.Checked = gen.ShowProgress
            ChbMultilineComments.Checked = gen.MultiLineComments
            ChbTruePos.Checked = gen.OutputTPAxisOnly
            ChbUseAxisLetter.Checked = gen.UseAxisLetter
            ChbUseAxisLetterEx.Checked = gen.AxLetterExtended
            CbDecimalPlaces.SelectedIndex = gen.DecimalPlaces
            ' The radio-button handlers are detached while HeaderType is applied, so the restore
            ' doesn't run the user-change logic. HeaderType 0 selects ASCII and 1 selects Excel;
            ' any other value leaves both unchecked by these two lines.
            RemoveHandler RbAscii.CheckedChanged, AddressOf RbAscii_CheckedChanged
            RemoveHandler RbExcel.CheckedChanged, AddressOf RbExcel_CheckedChanged
            RbAscii.Checked = gen.HeaderType = 0
            RbExcel.Checked = gen.HeaderType = 1
            AddHandler RbAscii.CheckedChanged, AddressOf RbAscii_CheckedChanged
            AddHandler RbExcel.CheckedChanged, AddressOf RbExcel_CheckedChanged
            ' Setting the Headertype visible in DataGrid
            DgvHeader.Columns.Item(DgvHeader.ColumnCount - 1).Visible = RbAscii.Checked

            ' IdFrom settings
            If gen.QdasIdFrom Is Nothing Then gen.QdasIdFrom = New List(Of String) From {"", "", ""}
            ' Add items to ComboBox CbIdFrom1
            CbIdFrom1.DataSource = New List(Of String) From {"", "K2001", "K2002", "K2003"}
            ' Each IdFrom box gets its TextChanged handler before its saved text is set, so the
            ' handler also runs for the restored values. The saved list is assumed to hold at
            ' least three entries, which the default above guarantees when it was missing.
            For i As Integer = 1 To 3
                Dim cb As ComboBox = DirectCast(TlpQdas.Controls("CbIdFrom" & i), ComboBox)
                AddHandler cb.TextChanged, AddressOf CbIdFrom_TextChanged
                cb.Text = gen.QdasIdFrom(i - 1)
            Next
            ' Set the visibility of ComboBox 2 and 3 depending on the text length of the previous ComboBox
            CbIdFrom2.Visible = Not String.IsNullOrEmpty(CbIdFrom1.Text)
            ' Boxes 2 and 3 are shown only when the box before them has text, so an empty first
            ' box hides the rest of the chain.
            CbIdFrom3.Visible = Not String.IsNullOrEmpty(CbIdFrom2.Text)

            CbIdSeparator.Text = gen.IdSeparator

            ChbAlwaysAll.Checked = gen.AlwaysAllCharacteristics
            TbActionLimit.Text = gen.ActionLimit

            ' 1 selects Exec mode and 2 selects Ex mode; 0 or any other value falls back to the
            ' default mode.
            Select Case gen.PcdCmdMode
                Case 1 : RbPcdCmdModeExec.Checked = True
                Case 2 : RbPcdCmdModeEx.Checked = True
                Case Else : RbPcdCmdModeDefault.Checked = True
            End Select

            ' Sets the FeatureFilterCb
            CbFeatureFilterAscii.DataSource = SetFilterCb()
            ' Each filter box gets its own call rather than a shared list.
            CbFeatureFilterExcel.DataSource = SetFilterCb()

            ' Read AsciiReport Json
            AsciiReport = ReadJsonFile(Of AsciiDesign)(AppSettings.ASCII.AsciiConfigFile)
            ' ascReport is only a shorter name for the freshly read AsciiReport; the defaults
            ' filled in below are applied through it.
            Dim ascReport As AsciiDesign = AsciiReport
            TbAsciiConfig.Text = AppSettings.ASCII.AsciiConfigFile

            ' ASCII OutputFile
            If ascReport.OutputFile IsNot Nothing Then
                ' A missing name list is replaced with five empty entries, so the loop below can
                ' index slots 0 to 4.
                If ascReport.OutputFile.Name Is Nothing Then _
                    ascReport.OutputFile.Name = New List(Of String) From {"", "", "", "", ""}

                ' Names, extension, separator and counter are restored only when the saved output
                ' folder still exists. Otherwise only the last used ASCII folder is shown, if it
                ' exists.
                If Directory.Exists(ascReport.OutputFile.Path) Then
                    TbOutputPath.Text = ascReport.OutputFile.Path
                    ' The first box gets the data source; the others receive their items through
                    ' CbOutputFileName_SelectedIndexChanged as the selections are restored in
                    ' order 1 to 5.
                    CbOutputFileName1.DataSource = SetAscOutputFileNameCb()
                    For i As Integer = 1 To 5
                        Dim cbo = DirectCast(TlpAsciiOutputFile.Controls("CbOutputFileName" & i), ComboBox)
                        cbo.SelectedItem = ascReport.OutputFile.Name(i - 1)
                    Next
                    CbAsciFileExtension.Text = ascReport.OutputFile.FileExtension
                    CbOutputFileSeparator.SelectedItem = ascReport.OutputFile.Separator
                    ChbUseOutputFileCounter.Checked = ascReport.OutputFile.UseCounter
                Else
                    If Directory.Exists(My.Settings.LastPathAscii) Then TbOutputPath.Text = My.Settings.LastPathAscii
                End If
            End If

            CbFeatureFilterAscii.SelectedIndex = ascReport.FeatureFilter
            CbAsciiFileSeparator.Text = ascReport.Separator
            TbInvAsc.Text = ascReport.SkippedChar

            ' With bz null, the "?." yields Nothing, and the comparison is then treated as False,
            ' so the grid is bound only when trace fields exist. The selection is cleared so no
            ' row appears chosen after binding.
            If ascReport.HeaderTraceFields.bz?.Count > 0 Then
                DgvAscHeaderTraces.DataSource = ascReport.HeaderTraceFields.bz
                DgvAscHeaderTraces.ClearSelection()
                DgvAscHeaderTraces.CurrentCell = Nothing
            End If

            ' Set the Ascii CbFields
            SetAsciiCb(DgvAsciiValues)
            ' Check if filename(s) already in Datagrid values
            FillDgvAscii()

            Dim xlSetup As ExcelReportSetup = AppSettings.ExcelReportSetup
            If File.Exists(xlSetup.ExcelConfigFile) Then TbConfigFile.Text = xlSetup.ExcelConfigFile

            ' A .cfg design is converted only when no .json file with the same base name exists.
            ' Otherwise an empty ExcelDesign is used. Either way the setting is switched to the
            ' .json name, for example Report.cfg becomes Report.json. For other extensions,
            ' ExcelReport is left as it was before this call.
            Select Case Path.GetExtension(xlSetup.ExcelConfigFile).ToUpper()
                Case ".CFG"
                    If Not File.Exists(Path.ChangeExtension(xlSetup.ExcelConfigFile, ".json")) Then
                        ExcelReport = Mdl_ConvertCfgToJson.Convert(xlSetup.ExcelConfigFile)
                    Else
                        ExcelReport = New ExcelDesign
                    End If
                    xlSetup.ExcelConfigFile = Path.ChangeExtension(xlSetup.ExcelConfigFile, ".json")
                Case ".JSON"
                    ExcelReport = ReadJsonFile(Of ExcelDesign)(xlSetup.ExcelConfigFile)
            End Select

            ' Here we can check against null and try to load a file again
            If ExcelReport Is Nothing Then ExcelReport = New ExcelDesign
            If ExcelReport.TraceFields Is Nothing Then ExcelReport.TraceFields = New XlTraceFields

            ' The design type box shows each entry's Key and returns its Value; the trace column
            ' below uses the reverse mapping.
            With CbExcelDesignType
                .DataSource = New BindingSource(XlsDesignTypeList(), Nothing)
                .DisplayMember = "Key"
                .ValueMember = "Value"
            End With

            Dim cbColumn = CType(DgvXlGeneralTraces.Columns(0), DataGridViewComboBoxColumn)
            With cbColumn
                .DataSource = New BindingSource(SetTraceFieldsCb(), Nothing)
                .DisplayMember = "Value"
                .ValueMember = "Key"
            End With

            FillGeneralExcelTraces(XlTFSource())

            CbFeatureFilterExcel.SelectedIndex = ExcelReport.FeatureFilter
            TbInvXls.Text = ExcelReport.SkippedChar

            ' Fills the DGV with empty values on changed language
            FromUserChanged = True
            ' FromUserChanged is set before the report grid is filled from the (possibly renamed)
            ' config path.
            FillDgvReportData(xlSetup.ExcelConfigFile)

            ' The handlers are reattached only after every control has its restored value.
            AddHandler CbLanguage.SelectedIndexChanged, AddressOf CbLanguage_SelectedIndexChanged
            AddHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged

            GetCollapsing()
        Catch ex As Exception
            ' On failure, Remove followed by Add leaves exactly one subscription of each handler
            ' whether or not the failure happened before they were detached, because RemoveHandler
            ' on a handler that isn't attached does nothing.
            WriteErrorMessage(ex)
            RemoveHandler CbLanguage.SelectedIndexChanged, AddressOf CbLanguage_SelectedIndexChanged
            RemoveHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
            AddHandler CbLanguage.SelectedIndexChanged, AddressOf CbLanguage_SelectedIndexChanged
            AddHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
        End Try
    End Sub

    ''' <summary>
    ''' Restores the window bounds and sets docking for every page. Invalid saved bounds, as judged
    ''' by CanUseWindowSettings, are replaced by a new default Window before use.
    ''' </summary>
    Private Sub SetWindow()
        Dim invoke_required As Boolean = True
        Try
            Dim gen As General = AppSettings.General
            ' Set Window position and size. If form is minimized use the default values
            If CanUseWindowSettings(gen.AppWindow) = False Then gen.AppWindow = New Window()
            Size = New Size(gen.AppWindow.Width, gen.AppWindow.Height)
            Location = New Point(gen.AppWindow.LocX, gen.AppWindow.LocY)

            ' Table Layout Panels with own margin values, all others get margin from this
            Dim tlp As TableLayoutPanel() = {TlpSettings, TlpInfo}
            ' Set Docking for all SplitContainers
            For Each sc In SplitContBase.Panel2.Controls.OfType(Of SplitContainer)()
                ' 40 pixels is the fixed height of the title area above each page's content.
                sc.Dock = DockStyle.Fill
                ' Set the distance between the page title and pageTable
                sc.SplitterDistance = 40
                ' Set Docking for all TableLayout Panels
                For Each c In sc.Panel2.Controls.OfType(Of TableLayoutPanel)()
                    ' ReSharper disable once RedundantAssignment
                    Dim tlpRqd As Boolean = tlp.Contains(c)
                    ' ReSharper disable once HeuristicUnreachableCode
                    If tlpRqd <> invoke_required Then
                        ' tlpRqd differs from True when the panel is not one of TlpSettings or
                        ' TlpInfo, so those panels fill their page, while the two listed panels
                        ' are docked to the top.
                        DirectCast(c, Control).Dock = DockStyle.Fill
                    Else
                        DirectCast(c, Control).Dock = DockStyle.Top
                    End If
                Next
                ' Set Docking for all DataGrid views that maybe in panel2
                For Each c In sc.Panel2.Controls.OfType(Of DataGridView)()
                    DirectCast(c, Control).Dock = DockStyle.Fill
                Next
            Next

            ' Needed for Material Skin to show the vertical scroll bar permanent
            TlpSettings.Padding = New Padding(0, 0, SystemInformation.VerticalScrollBarWidth, 0)
            ' The right padding equals the system scrollbar width, so content isn't covered by the
            ' vertical scrollbar.
            TlpHome.Padding = New Padding(0, 0, SystemInformation.VerticalScrollBarWidth, 0)
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets all localized tooltips from the resource strings of the current UICulture, so calling
    ''' it again after a language change replaces the texts. ShowAlways makes them appear even when
    ''' the form is not active.
    ''' </summary>
    Private Sub SetTooltips()
        Try
            Dim resManager As ResourceManager = My.Resources.ResourceManager
            Dim cInfo As CultureInfo = CultureInfo.GetCultureInfo(UICulture)

            ToolTip1.ShowAlways = True
            ToolTip1.SetToolTip(PbHome, resManager.GetString("ToolTip1_Home", cInfo))
            ToolTip1.SetToolTip(PbSettings, resManager.GetString("ToolTip1_Settings", cInfo))
            ToolTip1.SetToolTip(PbPcdOnline, resManager.GetString("ToolTip1_PcdOnline", cInfo))
            ToolTip1.SetToolTip(PbImportPcd, resManager.GetString("ToolTip1_ImportPcd", cInfo))
            ToolTip1.SetToolTip(PbImportQuindos, resManager.GetString("ToolTip1_ImportQuindos", cInfo))
            ToolTip1.SetToolTip(PbImportQdas, resManager.GetString("ToolTip1_ImportQdas", cInfo))
            ToolTip1.SetToolTip(PbExportAscii, resManager.GetString("ToolTip1_ExportAscii", cInfo))
            ToolTip1.SetToolTip(PbExportExcel, resManager.GetString("ToolTip1_ExportExcel", cInfo))
            ToolTip1.SetToolTip(PbOpenFile, resManager.GetString("ToolTip1_OpenFile", cInfo))
            ToolTip1.SetToolTip(PbOpenFolder, resManager.GetString("ToolTip1_OpenFolder", cInfo))
            ToolTip1.SetToolTip(ChbTruePos, resManager.GetString("ToolTip1_TPAxisOnly", cInfo))
            ToolTip1.SetToolTip(ChbUseAxisLetter, resManager.GetString("ToolTip1_UseAxisLetter", cInfo))
            ToolTip1.SetToolTip(ChbUseAxisLetterEx, resManager.GetString("ToolTip1_UseAxisLetterEx", cInfo))
            ToolTip1.SetToolTip(RbPcdCmdModeExec, resManager.GetString("Tooltip1_PcdCmdModeExec", cInfo))
            ToolTip1.SetToolTip(RbPcdCmdModeEx, resManager.GetString("Tooltip1_PcdCmdModeEx", cInfo))
            ToolTip1.SetToolTip(ChbMinimizeToTray, resManager.GetString("ToolTip1_Minimize", cInfo))

            ' The ASCII load and save buttons use the same resource keys as the Excel buttons, so
            ' both pairs show identical texts.
            ToolTip1.SetToolTip(BtLoadAscConfig, resManager.GetString("ToolTip1_LoadXlConfig", cInfo))
            ToolTip1.SetToolTip(BtSaveAscConfig, resManager.GetString("ToolTip1_SaveXlConfig", cInfo))
            ToolTip1.SetToolTip(BtLoadXlConfig, resManager.GetString("ToolTip1_LoadXlConfig", cInfo))
            ToolTip1.SetToolTip(BtSaveXlConfig, resManager.GetString("ToolTip1_SaveXlConfig", cInfo))
            ToolTip1.SetToolTip(PbInfo, resManager.GetString("ToolTip1_Info", cInfo))
            ' All three IdFrom boxes share one tooltip text.
            ToolTip1.SetToolTip(CbIdFrom1, resManager.GetString("ToolTip1_IdFrom", cInfo))
            ToolTip1.SetToolTip(CbIdFrom2, resManager.GetString("ToolTip1_IdFrom", cInfo))
            ToolTip1.SetToolTip(CbIdFrom3, resManager.GetString("ToolTip1_IdFrom", cInfo))
            ToolTip1.SetToolTip(ChbAlwaysAll, resManager.GetString("Tooltip1_AlwaysAll", cInfo))
            ' The coloured boxes each get the tooltip for their selection filter: out of
            ' tolerance, critical, ok, invalid or all.
            ToolTip1.SetToolTip(PboxRed, resManager.GetString("ToolTip1_PbSelectAllOOT", cInfo))
            ToolTip1.SetToolTip(PboxYellow, resManager.GetString("ToolTip1_PbSelectAllCrit", cInfo))
            ToolTip1.SetToolTip(PboxGreen, resManager.GetString("ToolTip1_PbSelectAllOk", cInfo))
            ToolTip1.SetToolTip(PboxInvalid, resManager.GetString("ToolTip1_PbSelectAllInv", cInfo))
            ToolTip1.SetToolTip(PboxAll, resManager.GetString("ToolTip1_PbSelectAll", cInfo))
            ToolTip1.SetToolTip(RbAscii, resManager.GetString("ToolTip1_HeaderAscii", cInfo))
            ToolTip1.SetToolTip(RbExcel, resManager.GetString("ToolTip1_HeaderExcel", cInfo))
            ToolTip1.SetToolTip(BtOutputPath, resManager.GetString("ToolTip1_BtOutputPath", cInfo))
            ToolTip1.SetToolTip(TbInvAsc, resManager.GetString("ToolTip1_SkippedAsc", cInfo))
            ToolTip1.SetToolTip(TbInvXls, resManager.GetString("ToolTip1_SkippedXls", cInfo))
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

End Class
