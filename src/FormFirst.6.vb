Imports Microsoft.VisualBasic.FileIO
Imports Telerik.Windows.Documents.Spreadsheet.Model
Imports Telerik.Windows.Documents.Spreadsheet.Utilities
Imports VelviLin.CustControl
Imports System.IO
Imports System.Runtime.InteropServices
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders.Xls
Imports VelviLin.CfgToJson
Imports VelviLin.DataGridViewExtensions
Imports VelviLin.CustItems
Imports VelviLin.JsonHandling


Partial Public Class FormFirst
    Inherits Form

    Private Sub LoadSettings()

        Try
            ' Both handlers are detached while controls are filled, so that setting the language
            ' index and refilling the ASCII grid from code does not run their logic against
            ' half-loaded state. They are attached again after everything below has been
            ' loaded, or in the Catch block if loading fails.
            RemoveHandler CbLanguage.SelectedIndexChanged, AddressOf CbLanguage_SelectedIndexChanged
            RemoveHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged

            With AppSettings.General
                TogButTheme.Checked = .ThemeLight
                ' The UI language comes from My.Settings rather than AppSettings and is used
                ' directly as an index, so it must lie within the range of CbLanguage.Items.
                CbLanguage.SelectedIndex = My.Settings.UILanguage
                If CbDateFormat.Items.Count = 0 Then CbDateFormat.Items.AddRange({"yyyy-MM-dd", "dd.MM.yyyy", "yyyyMMdd", "yyyyMMdd hhmmss", "dd.MM.yyyy hh:mm:ss"})
                ' A saved format that is not one of the five presets is appended so that assigning
                ' Text can display it. For example, a saved "MM/dd/yyyy" becomes a sixth entry.
                If Not CbDateFormat.Items.Contains(.DateFormat) Then
                    CbDateFormat.Items.Add(.DateFormat)
                End If
                CbDateFormat.Text = .DateFormat
                ' Both radio buttons are derived from the same HeaderType value. If HeaderType is
                ' neither ASCII nor EXCEL, both stay unchecked.
                RbAscii.Checked = .HeaderType = TemplateCol.ASCII
                RbExcel.Checked = .HeaderType = TemplateCol.EXCEL


                ' The hint is looked up in the language table under "Hint_" plus the control name,
                ' which here gives the key "Hint_TbSearch".
                TbSearch.Hint = LangString($"Hint_{TbSearch.Name}", False)

                With ChbAlwaysAll
                    ' Existing bindings are cleared first because WinForms throws when a second
                    ' binding is added to the same property. With OnPropertyChanged, every toggle
                    ' writes straight back to AppSettings.General. The same clear-then-bind
                    ' pattern is used for every bound control below.
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", AppSettings.General, "AlwaysAllCharacteristics", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

            End With

            With AppSettings.QDAS

                ' The loop below reads indexes 0 to 2, so a missing list is replaced by three
                ' empty slots.
                If .QdasIdFrom Is Nothing Then
                    .QdasIdFrom = New List(Of String) From {"", "", ""}
                End If

                ' Setting DataSource to Nothing first makes the combo drop its old list before the
                ' K-field choices are bound. Only CbIdFrom1 gets a list here.
                CbIdFrom1.DataSource = Nothing
                CbIdFrom1.DataSource = New List(Of String) From {"", "K2001", "K2002", "K2003"}

                ' The three combos are found by name in TlpQdas ("CbIdFrom1" to "CbIdFrom3").
                ' Because the TextChanged handler is attached before Text is assigned,
                ' CbIdFrom_TextChanged runs for each restored value.
                For i As Integer = 1 To 3
                    With CType(TlpQdas.Controls("CbIdFrom" & i), ComboBox)
                        AddHandler .TextChanged, AddressOf CbIdFrom_TextChanged
                        .Text = AppSettings.QDAS.QdasIdFrom.Item(i - 1)

                    End With
                Next
                ' The ID parts cascade. The second box is shown only when the first has a value,
                ' and the third only when the second does, so an empty first slot hides both.
                CbIdFrom2.Visible = Not String.IsNullOrEmpty(CbIdFrom1.Text)
                CbIdFrom3.Visible = Not String.IsNullOrEmpty(CbIdFrom2.Text)

                CbIdSeparator.DataSource = Nothing
                CbIdSeparator.DataSource = New List(Of String) From {".", "-", "_"}
                ' A saved separator outside the three defaults causes the list to be rebuilt with
                ' it as a fourth entry. For example, "/" gives {".", "-", "_", "/"}.
                If Not CbIdSeparator.Items.Contains(.IdSeparator) Then
                    CbIdSeparator.DataSource = Nothing
                    CbIdSeparator.DataSource = New List(Of String) From {".", "-", "_", .IdSeparator}
                End If
                CbIdSeparator.Text = .IdSeparator
            End With

            With AppSettings.PCDMIS

                With ChbTruePos
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", AppSettings.PCDMIS, "OutputTPAxisOnly", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                With ChbInternalPosReporting
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", AppSettings.PCDMIS, "InternalPositiveReporting", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                With ChbMultilineComments
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", AppSettings.PCDMIS, "MultiLineComments", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                With ChbMinimizeToTray
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", AppSettings.PCDMIS, "MinimizeToTray", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                ' PcdCmdMode maps 1 to Exec and 2 to Ex. Any other value, including 0, selects the
                ' default mode.
                Select Case .PcdCmdMode
                    Case 1
                        RbPcdCmdModeExec.Checked = True
                    Case 2
                        RbPcdCmdModeEx.Checked = True
                    Case Else
                        RbPcdCmdModeDefault.Checked = True
                End Select
            End With

            With AppSettings.Advanced

                With ChbShowProgress
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", AppSettings.Advanced, "ShowProgress", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                With ChbUseAxisLetter
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", AppSettings.Advanced, "UseAxisLetter", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                With ChbUseAxisLetterEx
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", AppSettings.Advanced, "AxLetterExtended", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                ' The list is 0 to 7 in order, so SelectedIndex equals the number of decimal
                ' places. A stored value outside 0 to 7 is out of range and raises an exception,
                ' which the Catch block handles. The list is made once: on Reset a new list would
                ' select 0, which the change handler stores before it is read here.
                If CbDecimalPlaces.DataSource Is Nothing Then CbDecimalPlaces.DataSource = New List(Of Integer) From {0, 1, 2, 3, 4, 5, 6, 7}
                CbDecimalPlaces.SelectedIndex = .DecimalPlaces

                With TbActionLimit
                    .DataBindings.Clear()
                    ' The hint shows the expected range of 0 to 100. The bound Text is converted
                    ' to ActionLimit by the binding's formatting.
                    .Hint = "0 - 100"
                    .DataBindings.Add("Text", AppSettings.Advanced, "ActionLimit", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

            End With

            ' The last column of DgvHeader is shown only in ASCII mode.
            DgvHeader.Columns(DgvHeader.ColumnCount - 1).Visible = RbAscii.Checked

            '--------------------------------------
            If Not (AppStartParameter.Use AndAlso AppStartParameter.Export = ExportType.ASCII AndAlso AsciiReport IsNot Nothing) Then

                ' When the application was started with parameters for an ASCII export and a
                ' report is already loaded, that report is kept. Otherwise the report is read from
                ' the configured file. The ?. operator yields Nothing when AppSettings.ASCII is
                ' Nothing.
                AsciiReport = GetAsciiReport(AppSettings.ASCII?.AsciiConfigFile)

                '---------------------------------
            End If

            TbAsciiConfigFile.Text = AppSettings.ASCII?.AsciiConfigFile
            Dim bs As BindingSource

            ' Each feature-filter and design-type combo gets its own BindingSource, so selecting
            ' an item in one does not move the current position of another combo bound to the same
            ' list. Items are key/value pairs, with Key as the stored value and Value as the
            ' displayed text.
            With CbFeatureFilterAscii
                .DataSource = Nothing
                bs = New BindingSource(FeatureFilterDataSource, Nothing)
                .DataSource = bs
                .ValueMember = "Key"
                .DisplayMember = "Value"

            End With

            With DgvAscHeaderTraces
                ' If eg is Nothing, the comparison yields Nothing and counts as False, so the grid
                ' keeps its previous source. After binding, the selection and current cell are
                ' cleared so that no row appears selected.
                If AsciiReport.HeaderTraceFields.eg?.Count > 0 Then
                    .DataSource = AsciiReport.HeaderTraceFields.eg
                    .ClearSelection()
                    .CurrentCell = Nothing
                End If
            End With

            ' The ASCII bindings are set only after AsciiReport has been assigned, so they attach
            ' to the current report object.
            SetAscDataBindings()

            '--------------------------------------
            SetAsciiCb(DgvAsciiValues)
            FillDgvAscii()

            '--------------------------------------
            With AppSettings.EXCEL
                ' For a parameter-driven Excel export with a report already loaded, nothing is
                ' read from disk. The path is only displayed, and only if the file exists.
                If AppStartParameter.Use AndAlso AppStartParameter.Export = ExportType.EXCEL AndAlso ExcelReport IsNot Nothing Then
                    If System.IO.File.Exists(.ExcelConfigFile) Then
                        TbXlConfigFile.Text = .ExcelConfigFile
                    End If
                Else
                    If Not String.IsNullOrEmpty(.ExcelConfigFile) Then
                        ' The branch is chosen by the upper-case extension. A legacy .cfg is
                        ' converted unless a .json file with the same name already exists, in which
                        ' case that file is read; the stored path is then switched to .json. For
                        ' example, "part.cfg" becomes "part.json". The GoTo statements send only
                        ' .json paths to the Read label; any other extension leaves ExcelReport as it was.
                        Select Case Path.GetExtension(.ExcelConfigFile).ToUpper
                            Case ".CFG"
                                '-- Wenn noch nicht vorhanden. Konverter aufrufen:
                                If Not File.Exists(Path.ChangeExtension(.ExcelConfigFile, ".json")) Then
                                    ExcelReport = Mdl_ConvertCfgToJson.Convert(AppSettings.EXCEL.ExcelConfigFile)
                                Else
                                    ExcelReport = GetExcelReport(Path.ChangeExtension(.ExcelConfigFile, ".json"))
                                End If
                                AppSettings.EXCEL.ExcelConfigFile = Path.ChangeExtension(AppSettings.EXCEL.ExcelConfigFile, ".json")
                                GoTo Skip

                            Case ".JSON"
                                GoTo Read
                        End Select
                        GoTo Skip
Read:
                        ExcelReport = GetExcelReport(AppSettings.EXCEL.ExcelConfigFile)
Skip:
                        ' After a .cfg conversion this checks the new .json path, so the textbox
                        ' shows a path only when the file is actually on disk.
                        If System.IO.File.Exists(.ExcelConfigFile) Then
                            TbXlConfigFile.Text = .ExcelConfigFile
                        End If
                    End If
                    ' These fallbacks guarantee that ExcelReport and its TraceFields are never
                    ' Nothing when the bindings and grids below use them.
                    If ExcelReport Is Nothing Then
                        ExcelReport = New ExcelDesign
                    End If
                    If ExcelReport.TraceFields Is Nothing Then
                        ExcelReport.TraceFields = New XlTraceFields
                    End If
                End If
            End With

            '--------------------------------------
            With CbXlDesignType
                .DataSource = Nothing
                bs = New BindingSource(Mdl_Language.XlDesignTypeList, Nothing)
                .DataSource = bs
                .ValueMember = "Key"
                .DisplayMember = "Value"
            End With

            '--------------------------------------
            With CbFeatureFilterExcel
                .DataSource = Nothing
                .DataBindings.Clear()
                bs = New BindingSource(FeatureFilterDataSource, Nothing)
                .DataSource = bs
                .ValueMember = "Key"
                .DisplayMember = "Value"
                ' FeatureFilter is bound to SelectedIndex, so the stored value is a position in
                ' FeatureFilterDataSource. The binding is added after the list is assigned, so the
                ' index refers to the filled list.
                .DataBindings.Add("SelectedIndex", ExcelReport, "FeatureFilter", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            '--------------------------------------
            With CType(DgvXlGeneralTraces.Columns(0), DataGridViewComboBoxColumn)
                .DataSource = Nothing
                .DataSource = New BindingSource(Mdl_Language.SetTraceFieldsCb, Nothing)
                .ValueMember = "Key"
                .DisplayMember = "Value"
            End With

            FillGeneralExcelTraces(XlTFSource)

            '--------------------------------------
            SetXlDataBindings()

            fromUserChanged = True
            '--------------------------------------
            FillDgvReportData(AppSettings.EXCEL.ExcelConfigFile)

            '--------------------------------------


            AddHandler CbLanguage.SelectedIndexChanged, AddressOf CbLanguage_SelectedIndexChanged
            ' Reattaching the handlers here means only later user actions trigger them again.
            AddHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged

            '--------------------------------------
            GetCollapsing()
            '--------------------------------------

            PcdFontInstalled = IsFontInstalled("Pcdmis")
            ' The Pcdmis cell style is created only when that font is installed. Otherwise
            ' pcdCellStyle is left as it was.
            If PcdFontInstalled Then
                pcdCellStyle = New DataGridViewCellStyle With {
                .Font = New Font("Pcdmis", 7, FontStyle.Regular),
                .Alignment = DataGridViewContentAlignment.MiddleCenter
            }
            End If

        Catch ex As Exception
            RemoveHandler CbLanguage.SelectedIndexChanged, AddressOf CbLanguage_SelectedIndexChanged
            RemoveHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
            AddHandler CbLanguage.SelectedIndexChanged, AddressOf CbLanguage_SelectedIndexChanged
            AddHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
            ' Any failure aborts the remaining loading steps and is reported under the method
            ' name.
            WriteErrorMessage(ex, True, "LoadSettings", MessageBoxIcon.Error)
        End Try


    End Sub

    Private Sub BtLoadAscConfig_MouseDown(sender As Object, e As MouseEventArgs) Handles BtLoadAscConfig.MouseDown
        Try
            ' Only the left button opens the dialog. The dialog starts in the last ASCII config
            ' folder, and the chosen folder is saved back to My.Settings.
            If e.Button <> MouseButtons.Left Then Exit Sub

            Using FDialog = New OpenFileDialog With {
                 .DefaultExt = ".json",
                 .Filter = "Json files (*.json)|*.json",
                 .CheckFileExists = True,
                 .RestoreDirectory = True,
                 .Multiselect = False,
                 .InitialDirectory = My.Settings.LastPathAsciiCfg
                }

                If FDialog.ShowDialog() = DialogResult.OK Then
                    My.Settings.LastPathAsciiCfg = Path.GetDirectoryName(FDialog.FileName)

                    ' Passing True marks the load as manual, so errors are shown in a message box
                    ' and the settings path is updated.
                    LoadAsciiConfig(FDialog.FileName, True)
                End If

            End Using

        Catch ex As Exception
            WriteErrorMessage(ex, True, "BtLoadAscConfig_MouseDown", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces AsciiReport with the file's content and refreshes every ASCII control from it. A
    ''' file whose ConfigType is not ASCII is rejected: the stored path becomes "..." and the rest
    ''' of the refresh is skipped.
    ''' </summary>
    Private Sub LoadAsciiConfig(sFile As String, Optional loadedManual As Boolean = False)
        Try

            Dim ErrMsg As String = String.Empty

            RemoveHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged

            Dim loadedReport = GetAsciiReport(sFile)

            ' This check depends on the ConfigType stamped when a config is saved. A non-manual
            ' load fails silently apart from the path reset.
            If loadedReport.ConfigType <> ConfigType.ASCII Then
                AppSettings.ASCII.AsciiConfigFile = "..."

                If loadedManual Then
                    ErrMsg = "ConfigType: " & loadedReport.ConfigType.ToString & vbCrLf & LangString("Msg_WrongConfig", False)
                    UpdateStatusLabel(LangString("Msg_WrongConfig", False), StatusFirst, True)

                    ' A new TopMost form is used as the owner so the message box appears above
                    ' other windows.
                    ShowOnTop(ErrMsg, FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                Exit Sub
            End If

            AsciiReport = loadedReport
            TbAsciiConfigFile.Text = sFile
            SetAscDataBindings()

            With DgvAscHeaderTraces
                If AsciiReport.HeaderTraceFields.eg?.Count > 0 Then
                    .DataSource = AsciiReport.HeaderTraceFields.eg
                    .ClearSelection()
                    .CurrentCell = Nothing
                End If

            End With

            SetAsciiCb(DgvAsciiValues)

            '------------------------------------------
            FillDgvAscii()

            ' Row numbers are applied to DgvAsciiValues for as many rows as OutputValues.AscValue
            ' holds.
            NumberRow(DgvAsciiValues, AsciiReport.OutputValues.AscValue.Count, 35)

            ' Only a manual load records the file in the settings. The "{0}" in the status text is
            ' replaced by the file path.
            If loadedManual Then
                AppSettings.ASCII.AsciiConfigFile = sFile
                ErrMsg = LangString("Status_FileConverted", False)
                UpdateStatusLabel(ErrMsg.Replace("{0}", sFile), StatusFirst, False)
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, "LoadAsciiConfig", MessageBoxIcon.Error)
        Finally
            AddHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
        End Try
    End Sub

    Private Sub BtSaveAscConfig_Click(sender As Object, e As EventArgs) Handles BtSaveAscConfig.Click
        Try

            Using sfDialog = New SaveFileDialog With {
                .Filter = "Json files (*.json)|*.json",
                .RestoreDirectory = True,
                .InitialDirectory = Path.GetDirectoryName(AppSettings.ASCII.AsciiConfigFile)
                }
                ' The dialog is prefilled with the current base name only if the textbox holds
                ' more than three characters. This excludes the three-character "..." placeholder
                ' that failed loads leave behind.
                If TbAsciiConfigFile.Text.Length > 3 Then
                    Dim sBase As String = Path.GetFileNameWithoutExtension(TbAsciiConfigFile.Text)
                    sfDialog.FileName = sBase
                End If

                If sfDialog.ShowDialog() = DialogResult.OK Then
                    ' The header-trace grid's end-edit handling runs on DgvAscHeaderTraces before
                    ' the report is serialized.
                    AscHeaderTraces_CellEndEdit(DgvAscHeaderTraces)

                    ' The ASCII type is stamped on save so that LoadAsciiConfig accepts the file
                    ' later.
                    AsciiReport.ConfigType = ConfigType.ASCII
                    WriteJsonFile(sfDialog.FileName, AsciiReport, False)

                    TbAsciiConfigFile.Text = sfDialog.FileName
                    AppSettings.ASCII.AsciiConfigFile = sfDialog.FileName

                    UpdateStatusLabel(LangString("Status_FileSaved", False).Replace("{0}", sfDialog.FileName), StatusFirst, False)

                End If

            End Using

        Catch ex As Exception
            WriteErrorMessage(ex, True, "BtSaveAscConfig_Click", MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub BtLoadXlConfig_MouseDown(sender As Object, e As MouseEventArgs) Handles BtLoadXlConfig.MouseDown
        Try
            ' The Excel load dialog accepts both .json and legacy .cfg files. After loading,
            ' ShowHideXlPartRows updates the rows that depend on the new report.
            If e.Button <> MouseButtons.Left Then Exit Sub

            Using FDialog = New OpenFileDialog With {
                 .DefaultExt = ".json",
                 .Filter = "Json files (*.json)|*.json|Config files|*.cfg",
                 .CheckFileExists = True,
                 .RestoreDirectory = True,
                 .Multiselect = False,
                 .InitialDirectory = My.Settings.LastPathExcelCfg
                }

                If FDialog.ShowDialog = DialogResult.OK Then
                    My.Settings.LastPathExcelCfg = Path.GetDirectoryName(FDialog.FileName)
                    LoadExcelConfig(FDialog.FileName, True)
                    ShowHideXlPartRows()
                End If

            End Using

        Catch ex As Exception
            WriteErrorMessage(ex, True, "BtLoadXlConfig_MouseDown", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads an Excel config, converting a legacy .cfg first. Success requires at least one Report
    ''' entry. On failure, the grids are rebound to an empty design and the displayed and stored
    ''' paths become "...".
    ''' </summary>
    Private Sub LoadExcelConfig(sFile As String, Optional loadedManual As Boolean = False)
        Try
            Dim sNewFile As String = sFile
            Dim ErrMsg As String = String.Empty
            ' The current design type is read before ExcelReport is replaced, so any empty
            ' fallback report keeps the user's selection.
            Dim selectedXlDesignType As XlDesignType = GetSelectedXlDesignType(CbXlDesignType)

            Select Case Path.GetExtension(sNewFile).ToUpper
                Case ".JSON"
                    ExcelReport = New ExcelDesign
                Case ".CFG"
                    ' If the conversion produced report entries, the .json path is read next.
                    ' Otherwise sNewFile stays ".cfg", GetExcelReport gets the .cfg path, and the
                    ' failure branch reports a conversion error. For example, "a.cfg" with five
                    ' entries continues as "a.json".
                    ExcelReport = Mdl_ConvertCfgToJson.Convert(sNewFile)
                    If ExcelReport?.Report?.Count > 0 Then
                        sNewFile = Path.ChangeExtension(sNewFile, ".json")
                    End If
                    ' The stored path is switched to .json whether or not the conversion
                    ' succeeded.
                    AppSettings.EXCEL.ExcelConfigFile = Path.ChangeExtension(sNewFile, ".json")
            End Select

            If ExcelReport Is Nothing Then
                ExcelReport = New ExcelDesign With {
                    .DesignType = selectedXlDesignType
                }
            End If

            ' From here on, the report used is whatever GetExcelReport returns for sNewFile; the
            ' objects assigned above are replaced.
            ExcelReport = GetExcelReport(sNewFile)

            If ExcelReport?.Report?.Count > 0 Then

                ' These calls refill the header traces, report data, general traces and DgvHeader
                ' from the newly read report before the Excel bindings are refreshed.
                FillXlHeaderTraces()
                FillDgvReportData(sNewFile)
                FillGeneralExcelTraces(XlTFSource)
                FillHeaderTraces(DgvHeader)

                ErrMsg = LangString("Status_FileConverted", False)
                UpdateStatusLabel(ErrMsg.Replace("{0}", sFile), StatusFirst, False)
                SetXlDataBindings()
            Else

                ' A failed .cfg is reported as a conversion error. Any other file is treated as
                ' the wrong config type and replaced by an empty design, so the grids stop showing
                ' the previous report.
                Select Case Path.GetExtension(sNewFile).ToUpper
                    Case ".CFG"
                        ErrMsg = LangString("Status_FileConvertError", False)
                        UpdateStatusLabel(ErrMsg.Replace("{0}", sNewFile), StatusFirst, True)
                        If loadedManual Then
                            ErrMsg = LangString("Msg_FileConvertError", False)
                            ShowOnTop(ErrMsg.Replace("{0}", sNewFile), FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    Case Else
                        '-- Leere Report
                        ErrMsg = "ConfigType: " & ExcelReport.ConfigType.ToString & vbCrLf & LangString("Msg_WrongConfig", False)
                        UpdateStatusLabel(LangString("Msg_WrongConfig", False), StatusFirst, True)

                        ExcelReport = New ExcelDesign With {
                            .DesignType = selectedXlDesignType,
                            .TraceFields = New XlTraceFields
                            }

                        SetXlDataBindings()
                        FillDgvReportData(sNewFile)
                        FillGeneralExcelTraces(XlTFSource)
                        If loadedManual Then
                            ShowOnTop(ErrMsg, FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                End Select

                ' Every failure path ends with the "..." placeholder in both the textbox and the
                ' settings.
                TbXlConfigFile.Text = "..."
                AppSettings.EXCEL.ExcelConfigFile = "..."
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, "LoadExcelConfig", MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BtSaveXlConfig_Click(sender As Object, e As EventArgs) Handles BtSaveXlConfig.Click
        Try

            ' Saving proceeds only when CharacteristicsAvailable returns True.
            If CharacteristicsAvailable() Then

                Using sfDialog = New SaveFileDialog With {
                    .Filter = "Json files (*.json)|*.json",
                    .RestoreDirectory = True,
                    .InitialDirectory = Path.GetDirectoryName(AppSettings.EXCEL.ExcelConfigFile)
                           }

                    ' As with the ASCII save, the "..." placeholder is too short to be used as a
                    ' file name.
                    If TbXlConfigFile.Text.Length > 3 Then
                        Dim sBase As String = Path.GetFileNameWithoutExtension(TbXlConfigFile.Text)
                        sfDialog.FileName = sBase
                    End If

                    If sfDialog.ShowDialog() = DialogResult.OK Then
                        XlHeaderTraces_CellEndEdit(DgvXlHeaderTraces)
                        ' The EXCEL type is stamped on save so that the loader recognises the file
                        ' as an Excel config.
                        ExcelReport.ConfigType = ConfigType.EXCEL
                        WriteJsonFile(sfDialog.FileName, ExcelReport, False)
                        TbXlConfigFile.Text = sfDialog.FileName
                        AppSettings.EXCEL.ExcelConfigFile = sfDialog.FileName
                        UpdateStatusLabel(LangString("Status_FileSaved", False).Replace("{0}", sfDialog.FileName), StatusFirst, False)
                    End If

                End Using

            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, "BtSaveXlConfig_Click", MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub AsciiConfig_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TbAsciiConfigFile.DragDrop
        Try

            Dim ctl As TextBox = CType(sender, TextBox)
            ' Ascii_DragEnter sets the Copy effect only when FileDrop data is present, so this
            ' handler runs only for dropped files.
            Dim FileList() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())

            ' Exactly one non-folder item with a .json extension is accepted, compared
            ' case-insensitively. Anything else is ignored without a message.
            If FileList.Count <> 1 Then Exit Sub
            If IsDirectory(FileList(0)) Then Exit Sub
            Dim rPath As String = ".json"
            If Path.GetExtension(FileList(0)).Equals(rPath, StringComparison.OrdinalIgnoreCase) Then LoadAsciiConfig(FileList(0), True)

        Catch ex As Exception
            e.Effect = DragDropEffects.None
            WriteErrorMessage(ex, True, "AsciiConfig_DragDrop", MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ExcelConfig_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TbXlConfigFile.DragDrop
        Try

            Dim ctl As TextBox = CType(sender, TextBox)
            Dim FileList() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())

            If FileList.Count <> 1 Then Exit Sub
            If IsDirectory(FileList(0)) Then Exit Sub
            ' The extension is upper-cased and checked against both accepted types, so "Part.Cfg"
            ' is loaded too.
            If {".JSON", ".CFG"}.Contains(Path.GetExtension(FileList(0)).ToUpper) Then
                LoadExcelConfig(FileList(0), True)
                ShowHideXlPartRows()
            End If

        Catch ex As Exception
            e.Effect = DragDropEffects.None
            WriteErrorMessage(ex, True, "ExcelConfig_DragDrop", MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OutputPath_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TbOutputPath.DragDrop, TbXlOutputPath.DragDrop
        Try
            Dim ctl As TextBox = CType(sender, TextBox)
            Dim FileList() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())

            ' Only a single dropped folder changes the text. A dropped file is ignored.
            If FileList.Count > 1 Then Exit Sub
            If IsDirectory(FileList(0)) Then ctl.Text = FileList(0)

        Catch ex As Exception
            e.Effect = DragDropEffects.None
            WriteErrorMessage(ex, True, "OutputPath_DragDrop", MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub Ascii_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TbOutputPath.DragEnter, TbAsciiConfigFile.DragEnter
        ' When no file data is present, the effect stays None, so the cursor shows that dropping
        ' is not allowed and DragDrop is not raised.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Public Sub Excel_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TbXlConfigFile.DragEnter, TbXlOutputPath.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub PboxHome_Click(sender As Object, e As EventArgs) Handles PbHome.Click
        ' The home page is rebuilt only when it is not already showing; the report image is
        ' refreshed before the page is displayed.
        If Not SplitContHome.Visible Then
            SetReportImage()
            ShowPage(SplitContHome)
        End If
    End Sub

    Private Sub PboxPcdOnline_MouseDown(sender As Object, e As MouseEventArgs) Handles PbPcdOnline.MouseDown
        ' The window is minimized only on a left click, and only when both CanSetPcdOnline and
        ' UsePcdOnline allow it.
        If e.Button <> MouseButtons.Left OrElse Not CanSetPcdOnline() OrElse Not UsePcdOnline Then Exit Sub
        FormState(FormWindowState.Minimized)
    End Sub

    Private Sub PboxImportPcd_MouseDown(sender As Object, e As MouseEventArgs) Handles PbImportPcd.MouseDown
        If e.Button <> MouseButtons.Left Then Exit Sub
        ImportFromPcd()
    End Sub

    Private Sub PboxImportQuindos_MouseDown(sender As Object, e As MouseEventArgs) Handles PbImportQuindos.MouseDown
        ' The ?. operator with GetValueOrDefault gives False when Options.Qds is Nothing, so the
        ' import is unavailable without a licence entry. The import type is set before the dialog
        ' opens, which starts in the last Quindos folder and filters for .txt files.
        If Not (Options.Qds?.Licensed).GetValueOrDefault() OrElse e.Button <> MouseButtons.Left Then Exit Sub
        AppSettings.Import = ImportType.QUINDOS
        DlgOpenFile(CType(sender, PictureBox), My.Settings.LastPathQuindos, "Quindos files (*.txt)|*.txt", ".txt")
    End Sub
End Class
