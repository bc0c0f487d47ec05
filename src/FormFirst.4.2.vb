' Decides which import and export picture buttons are usable, lays them out, and loads and saves
' the ASCII and ExcelReport JSON configurations. CheckOptions builds Options from the license and
' install checks, disables or hides buttons, then calls ShowOptions to restack the visible ones in
' one column. Config files reach LoadAsciiConfig and LoadExcelConfig from open dialogs or from
' single-file drops on TbAsciiConfig and TbConfigFile; both fill grids and controls from the
' deserialised AsciiReport or ExcelReport, and may store or reset the path in AppSettings.
' ShowPage and LoadAsciiConfig both detach DgvAsciiValues_CurrentCellChanged while they change
' controls and reattach it afterwards.
Imports System.ComponentModel
Imports System.IO
Imports VelviLin.CfgToJson
Imports VelviLin.JsonHandling


Partial Public Class FormFirst
    Inherits Form


#Region "Methods"

    ''' <summary>
    ''' Rebuilds Options on every call, so button states follow the current install and license
    ''' checks. With a valid license it only disables or hides single buttons; otherwise
    ''' DisableAllOptions greys out every button. ShowOptions runs in both cases, so the layout is
    ''' always recomputed. Any exception is reported through WriteErrorMessage.
    ''' </summary>
    Private Sub CheckOptions()
        Try
            Options = New Available.Options
            Select Case LicenseValid
                Case True

                    ' Options.Pcd?.Installed is Nothing when Pcd is Nothing, and If treats that as
                    ' False, so the whole block is skipped.
                    If Options.Pcd?.Installed Then
                        Dim bCheck As Boolean
                        ' bCheck starts False and becomes True only when Pcd is both licensed and
                        ' running; the license-file check below replaces this result completely,
                        ' whatever it was.
                        If Options.Pcd?.Licensed And Options.Pcd?.IsRunning Then bCheck = True
                        'PC-DMIS can't convert online if the user transfer results from a server or
                        'VM without a connection to the host and returned the result file as license.key
                        If System.IO.File.Exists(AppInformations.LicenseOrLicenseRequestFile) Then bCheck = EqualUserPrivileg(True)

                        'If PC-DMIS is not running or the user privileges differ, disable the PC-DMIS options
                        If bCheck = False Then
                            ' Disabling is paired with the inactive image so the button looks
                            ' unavailable as well as ignoring clicks.
                            PbPcdOnline.Enabled = False
                            PbPcdOnline.Image = My.Resources.PcdOnlineInactive
                            PbImportPcd.Enabled = False
                            PbImportPcd.Image = My.Resources.PcdInactive
                        End If
                    End If

                    'Hide Quindos option if not licensed
                    If Options.Qds?.Licensed = False Then PbImportQuindos.Visible = False

                    'Disable Excel option if not installed
                    If Options.Xls?.Installed = False Then
                        ' Like the Quindos check above, a Nothing Xls gives Nothing for the
                        ' comparison, so the button stays enabled.
                        PbExportExcel.Enabled = False
                        PbExportExcel.Image = My.Resources.ExcelInactive
                    End If

                ' Any license state other than True, including a missing one, disables every
                ' option.
                Case Else
                    DisableAllOptions()
            End Select

            ' Runs after the enable and visibility changes, because it reads Options again to
            ' decide which buttons to hide and where to place the rest.
            ShowOptions()
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Disables all six picture buttons and swaps in their inactive images; it hides nothing, so
    ''' ShowOptions still decides the layout.
    ''' </summary>
    Private Sub DisableAllOptions()
        PbPcdOnline.Enabled = False
        PbPcdOnline.Image = My.Resources.PcdOnlineInactive
        PbImportPcd.Enabled = False
        PbImportPcd.Image = My.Resources.PcdInactive
        PbImportQuindos.Enabled = False
        PbImportQuindos.Image = My.Resources.QuindosInactive
        PbImportQdas.Enabled = False
        PbImportQdas.Image = My.Resources.QdasInactive
        PbExportAscii.Enabled = False
        PbExportAscii.Image = My.Resources.AsciiInactive
        PbExportExcel.Enabled = False
        PbExportExcel.Image = My.Resources.ExcelInactive
    End Sub

    ''' <summary>
    ''' Stacks the visible buttons in the column of PbImportQdas, each one PbImportQdas.Height plus
    ''' its own Margin.Top below the one above it. Example with Height 64, Margin.Top 3 and
    ''' PbImportQdas at (10,100), no Pcd and Quindos licensed: Quindos at Y 167, Ascii at 234, Excel
    ''' at 301. When Pcd is installed and Quindos is licensed, or Qds is Nothing, no position
    ''' changes and the designer layout stays. Exceptions are dropped with no message.
    ''' </summary>
    Private Sub ShowOptions()
        Try
            'Set starting point for the datamanagement picture boxes...
            With PbImportQdas
                ' Every step uses the PbImportQdas height, so all buttons are assumed to share
                ' that height.
                Dim ImportQdasTop As Integer = .Height
                Dim ImportQdasLoc As System.Drawing.Point = .Location

                'Placed different according to PcdImport
                If Options.Pcd?.Installed = True Then

                    ' Without Quindos, Ascii moves directly under PbImportPcd and Excel under
                    ' Ascii, closing the gap the hidden button leaves.
                    If Options.Qds?.Licensed = False Then
                        'Hide Quindos Option if it not licensed
                        PbImportQuindos.Visible = False
                        PbExportAscii.Location = New Point(
                            ImportQdasLoc.X,
                            PbImportPcd.Location.Y + ImportQdasTop + PbExportAscii.Margin.Top)
                        PbExportExcel.Location = New Point(
                            ImportQdasLoc.X,
                            PbExportAscii.Location.Y + ImportQdasTop + PbExportExcel.Margin.Top)
                    End If

                Else
                    'Hide both PCDMIS features
                    HidePcdOption()

                    ' A Nothing Qds gives Nothing here and takes the Else path, the same layout as
                    ' an unlicensed Quindos.
                    If Options.Qds?.Licensed = True Then
                        ' Quindos goes first under PbImportQdas, and Ascii then follows Quindos.
                        PbImportQuindos.Location = New Point(ImportQdasLoc.X, ImportQdasLoc.Y + ImportQdasTop + PbImportQdas.Margin.Top)
                        PbExportAscii.Location = New Point(ImportQdasLoc.X, PbImportQuindos.Location.Y + ImportQdasTop + PbExportAscii.Margin.Top)
                    Else
                        'set folder picture under QDas pic
                        PbExportAscii.Location = New Point(ImportQdasLoc.X, PbImportQdas.Location.Y + ImportQdasTop + PbExportAscii.Margin.Top)
                    End If
                    'Set excel picture under folder picture
                    PbExportExcel.Location = New Point(ImportQdasLoc.X, PbExportAscii.Location.Y + ImportQdasTop + PbExportExcel.Margin.Top)
                End If
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows HexDark when the toggle is checked and HexLight in every other case.
    ''' </summary>
    Private Sub HexLogo(tb As CustControl.CustomToggleButton)
        Try
            Select Case tb.Checked
                Case True
                    PboxHexLogo.Image = My.Resources.HexDark
                Case Else
                    PboxHexLogo.Image = My.Resources.HexLight
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the dialog in the folder of the current ASCII config; a manual load then shows errors
    ''' in a message box and stores the chosen path.
    ''' </summary>
    Private Sub BtLoadAscConfig_Click(sender As Object, e As EventArgs) Handles BtLoadAscConfig.Click
        Try
            Using dlgOpen As New OpenFileDialog
                dlgOpen.DefaultExt = ".json"
                dlgOpen.Filter = "Json files (*.json)|*.json"
                dlgOpen.CheckFileExists = True
                dlgOpen.RestoreDirectory = True
                dlgOpen.Multiselect = False
                ' CheckFileExists ensures LoadAsciiConfig is only given an existing file.
                dlgOpen.InitialDirectory = Path.GetDirectoryName(AppSettings.ASCII.AsciiConfigFile)

                If dlgOpen.ShowDialog = DialogResult.OK Then
                    LoadAsciiConfig(dlgOpen.FileName, True)
                End If
            End Using
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Deserialises an AsciiDesign into AsciiReport and copies it into the ASCII page controls and
    ''' grids. With loadedManual False, as for loads not started by the user, it stores no path,
    ''' shows no message box and writes no success status. When the file fails to deserialise, an
    ''' empty AsciiDesign marked "Ascii" is used, so the page is filled with defaults rather than
    ''' rejected.
    ''' </summary>
    Private Sub LoadAsciiConfig(sFile As String, Optional loadedManual As Boolean = False)
        Try
            Dim sMsg As String = String.Empty

            ' Detached so that refilling DgvAsciiValues does not fire
            ' DgvAsciiValues_CurrentCellChanged; each normal exit below reattaches it.
            RemoveHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged

            AsciiReport = ReadJsonFile(Of AsciiDesign)(sFile)
            If AsciiReport Is Nothing Then
                AsciiReport = New AsciiDesign
                AsciiReport.ConfigType = "Ascii"
            End If

            ' A config of another type, such as one saved from the Excel side, is refused: the
            ' stored ASCII path is reset to "..." and nothing is copied into the controls.
            If Not AsciiReport.ConfigType.Equals("Ascii", StringComparison.InvariantCultureIgnoreCase) Then
                AppSettings.ASCII.AsciiConfigFile = "..."
                If loadedManual Then
                    sMsg = "ConfigType: " & AsciiReport.ConfigType & vbNewLine & LangString("Msg_WrongConfig")
                    UpdateStatusLabel(LangString("Msg_WrongConfig"), StatusFirst, True)
                    ShowOnTop(sMsg, FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                ' Reattached before the early exit, since the normal reattach at the end is not
                ' reached on this path.
                AddHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
                Exit Sub
            End If

            With AsciiReport

                TbAsciiConfig.Text = sFile

                If .OutputFile IsNot Nothing Then
                    ' Five empty entries are needed because the loop below reads Name(0) to
                    ' Name(4) for CbOutputFileName1 to CbOutputFileName5.
                    If .OutputFile.Name Is Nothing Then .OutputFile.Name = New List(Of String) From {"", "", "", "", ""}

                    ' A saved output folder that no longer exists falls back to
                    ' My.Settings.LastPathAscii; when neither exists, TbOutputPath keeps its old
                    ' text.
                    Select Case Directory.Exists(.OutputFile.Path)
                        Case True
                            TbOutputPath.Text = .OutputFile.Path
                        Case Else
                            If Directory.Exists(My.Settings.LastPathAscii) Then TbOutputPath.Text = My.Settings.LastPathAscii
                    End Select

                    For i As Integer = 1 To 5
                        ' The combo boxes are found by name in TlpAsciiOutputFile, so their names
                        ' must stay CbOutputFileName1 to CbOutputFileName5.
                        Dim Cb As ComboBox = DirectCast(TlpAsciiOutputFile.Controls("CbOutputFileName" & i), ComboBox)
                        Cb.SelectedItem = .OutputFile.Name(i - 1)
                    Next

                    CbAsciFileExtension.Text = .OutputFile.FileExtension
                    CbOutputFileSeparator.Text = .OutputFile.Separator
                    ChbUseOutputFileCounter.Checked = .OutputFile.UseCounter
                End If

                CbFeatureFilterAscii.SelectedIndex = .FeatureFilter
                CbAsciiFileSeparator.Text = .Separator

                ' A Nothing bz list gives Nothing here, which If treats as False, so the header
                ' grid keeps its old source.
                If .HeaderTraceFields.bz?.Count > 0 Then
                    DgvAscHeaderTraces.DataSource = .HeaderTraceFields.bz
                    ' Clearing the selection and current cell leaves the freshly bound grid with
                    ' no highlighted row.
                    DgvAscHeaderTraces.ClearSelection()
                    DgvAscHeaderTraces.CurrentCell = Nothing
                End If

                ' SetAsciiCb runs before FillDgvAscii, the same order as on every load.
                SetAsciiCb(DgvAsciiValues)
                FillDgvAscii()

                NumberRow(DgvAsciiValues, .OutputValues.AscValue.Count, 35)

                ' Only a load the user started becomes the stored ASCII config path and reports
                ' success in the status bar.
                If loadedManual Then
                    AppSettings.ASCII.AsciiConfigFile = sFile
                    sMsg = LangString("Status_FileConverted")
                    UpdateStatusLabel(sMsg.Replace("{0}", sFile), StatusFirst, False)
                End If
            End With

            AddHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Saves AsciiReport as JSON, always stamping ConfigType "Ascii" so that LoadAsciiConfig
    ''' accepts the file later. The current config name is offered as the default file name.
    ''' </summary>
    Private Sub BtSaveAscConfig_Click(sender As Object, e As EventArgs) Handles BtSaveAscConfig.Click
        Try
            Using dlgSave As New SaveFileDialog With {
                .Filter = "Json files (*.json)|*.json",
                .RestoreDirectory = True
            }

                ' Text of three characters or fewer, such as "...", gives no default name.
                If TbAsciiConfig.Text.Length > 3 Then
                    Dim sName As String = Path.GetFileNameWithoutExtension(TbAsciiConfig.Text)
                    dlgSave.FileName = sName
                End If

                If dlgSave.ShowDialog = DialogResult.OK Then
                    ' XlHeaderTraces_CellEndEdit is run on DgvXlHeaderTraces before AsciiReport is
                    ' written.
                    XlHeaderTraces_CellEndEdit(DgvXlHeaderTraces)
                    AsciiReport.ConfigType = "Ascii"
                    WriteJsonFile(dlgSave.FileName, AsciiReport, False)

                    TbAsciiConfig.Text = dlgSave.FileName
                    ' After saving, the new file becomes both the shown and the stored ASCII
                    ' config path.
                    AppSettings.ASCII.AsciiConfigFile = dlgSave.FileName

                    Dim sMsg As String = LangString("Status_FileSaved")
                    UpdateStatusLabel(sMsg.Replace("{0}", dlgSave.FileName), StatusFirst, False)
                End If

            End Using
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts both JSON configs and .cfg files, which LoadExcelConfig converts.
    ''' ShowHideAdvTraceFieldsRow runs after every confirmed load, whatever the load result.
    ''' </summary>
    Private Sub BtLoadXlConfig_Click(sender As Object, e As EventArgs) Handles BtLoadXlConfig.Click
        Try
            Using dlgOpen As New OpenFileDialog With {
                .DefaultExt = ".json",
                .Filter = "Json files (*.json)|*.json|Config files|*.cfg",
                .CheckFileExists = True,
                .RestoreDirectory = True,
                .Multiselect = False,
                .InitialDirectory = Path.GetDirectoryName(AppSettings.ExcelReportSetup?.ExcelConfigFile)
            }
                If dlgOpen.ShowDialog = DialogResult.OK Then
                    LoadExcelConfig(dlgOpen.FileName, True)
                    ShowHideAdvTraceFieldsRow()
                End If
            End Using
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Loads an ExcelDesign into ExcelReport and fills the header, report data and trace grids; a
    ''' .cfg file is first converted by Mdl_ConvertCfgToJson.Convert. Success is judged by Report
    ''' having at least one entry. On failure, a .cfg still in convFile means the conversion failed,
    ''' while any other file means a wrong or empty config; either way the stored Excel config path
    ''' is reset to "...".
    ''' </summary>
    Private Sub LoadExcelConfig(sFile As String, Optional loadedManual As Boolean = False)
        Try
            Dim convFile As String = sFile, sMsg As String = String.Empty
            ' An extension other than .json or .cfg matches neither case, so ExcelReport keeps its
            ' previous value until ReadJsonFile replaces it below.
            Select Case Path.GetExtension(convFile).ToUpper
                Case ".JSON"
                    ExcelReport = New ExcelDesign
                Case ".CFG"
                    ExcelReport = Mdl_ConvertCfgToJson.Convert(convFile)

                    ' Only a conversion that produced report entries switches convFile to the
                    ' .json name. Example: C:\cfg\part.cfg with entries is then read as
                    ' C:\cfg\part.json, while one without entries keeps the .cfg name and is
                    ' reported as a conversion error below.
                    If ExcelReport?.Report?.Count > 0 Then
                        convFile = Path.ChangeExtension(convFile, ".json")
                    End If
                    ' The stored path is set to the .json name even when conversion failed; the
                    ' failure branch below resets it to "...".
                    AppSettings.ExcelReportSetup.ExcelConfigFile = Path.ChangeExtension(convFile, ".json")
            End Select

            If ExcelReport Is Nothing Then
                ExcelReport = New ExcelDesign With {.DesignType = CType(CbExcelDesignType.SelectedItem, KeyValuePair(Of String, String)).Value}
            End If

            ' Whatever the steps above built is replaced here by the content read from convFile; a
            ' Nothing result leads to an empty ExcelDesign.
            ExcelReport = ReadJsonFile(Of ExcelDesign)(convFile)
            If ExcelReport IsNot Nothing Then
                CbFeatureFilterExcel.SelectedIndex = ExcelReport.FeatureFilter
                TbInvXls.Text = ExcelReport.SkippedChar
            Else
                ExcelReport = New ExcelDesign
            End If

            ' ?. makes a Nothing Report count as "no entries", which leads to the error branch.
            If ExcelReport?.Report?.Count > 0 Then
                FillXlHeaderTraces()
                FillDgvReportData(convFile)
                FillGeneralExcelTraces(XlTFSource())
                ' The fill calls run in this order, and FillDgvReportData gets convFile, so after
                ' a conversion it receives the .json path.
                FillHeaderTraces(DgvHeader)

                sMsg = LangString("Status_FileConverted")
                UpdateStatusLabel(sMsg.Replace("{0}", sFile), StatusFirst, False)
            Else
                ' convFile still ends in .cfg only when the conversion above produced no report
                ' entries.
                If Path.GetExtension(convFile).ToUpper = ".CFG" Then
                    sMsg = LangString("Status_FileConvertError")
                    UpdateStatusLabel(sMsg.Replace("{0}", convFile), StatusFirst, True)

                    If loadedManual Then
                        sMsg = LangString("Msg_FileConvertError")
                        ShowOnTop(sMsg.Replace("{0}", convFile), FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    ' Shows the ConfigType read from the file, so a user who picked an ASCII
                    ' config can see why it was refused.
                    sMsg = "ConfigType: " & ExcelReport.ConfigType & vbNewLine & LangString("Msg_WrongConfig")
                    UpdateStatusLabel(LangString("Msg_WrongConfig"), StatusFirst, True)

                    If loadedManual Then
                        ShowOnTop(sMsg, FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Error)

                        ' After a manual load fails, TbConfigFile is selected and focused so
                        ' another path can be typed or dropped at once.
                        TbConfigFile.SelectAll()
                        TbConfigFile.Focus()
                    End If
                End If
                AppSettings.ExcelReportSetup.ExcelConfigFile = "..."
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Saving happens only while CharacteristicsAvailable returns True. The file is stamped
    ''' ConfigType "Excel"; unlike the ASCII save, the AppSettings path is not changed here.
    ''' </summary>
    Private Sub BtSaveXlConfig_Click(sender As Object, e As EventArgs) Handles BtSaveXlConfig.Click
        Try
            If CharacteristicsAvailable() Then
                Using dlgSave As New SaveFileDialog With {
                .Filter = "Json files (*.json)|*.json",
                .RestoreDirectory = True
                }
                    If TbConfigFile.Text.Length > 3 Then
                        Dim sName As String = Path.GetFileNameWithoutExtension(TbConfigFile.Text)
                        dlgSave.FileName = sName
                    End If

                    If dlgSave.ShowDialog = DialogResult.OK Then
                        XlHeaderTraces_CellEndEdit(DgvXlHeaderTraces)
                        ExcelReport.ConfigType = "Excel"
                        WriteJsonFile(dlgSave.FileName, ExcelReport, False)

                        TbConfigFile.Text = dlgSave.FileName
                        Dim sMsg As String = LangString("Status_FileSaved")
                        UpdateStatusLabel(sMsg.Replace("{0}", dlgSave.FileName), StatusFirst, False)
                    End If

                End Using
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a drop only when it is exactly one file, not a folder, with a .json extension in any
    ''' case; anything else is ignored without a message.
    ''' </summary>
    Private Sub Ascii_DragDrop(sender As Object, e As DragEventArgs) Handles TbAsciiConfig.DragDrop
        Try
            Dim TextBox As TextBox = DirectCast(sender, TextBox)
            ' Ascii_DragEnter allows only file drops, so the FileDrop data is present here.
            Dim files() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
            If files.Count = 1 AndAlso Not IsDirectory(files(0)) Then
                If Path.GetExtension(files(0)).Equals(".json", StringComparison.OrdinalIgnoreCase) Then
                    LoadAsciiConfig(files(0), True)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same single-file rule as the ASCII drop, but both .cfg and .json are accepted, compared in
    ''' upper case, and the trace-field row is updated after the load.
    ''' </summary>
    Private Sub Excel_DragDrop(sender As Object, e As DragEventArgs) Handles TbConfigFile.DragDrop
        Try
            Dim TextBox As TextBox = DirectCast(sender, TextBox)
            Dim files() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())

            If files.Count = 1 AndAlso Not IsDirectory(files(0)) Then
                Select Case Path.GetExtension(files(0)).ToUpper
                    Case ".CFG", ".JSON"
                        LoadExcelConfig(files(0), True)
                        ShowHideAdvTraceFieldsRow()
                End Select
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the copy cursor only for file drops; for any other data the effect stays None and no
    ''' drop happens.
    ''' </summary>
    Public Sub Ascii_DragEnter(sender As Object, e As DragEventArgs) Handles TbAsciiConfig.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Public Sub Excel_DragEnter(sender As Object, e As DragEventArgs) Handles TbConfigFile.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' SetReportImage runs before the home page is shown, and clicking while it is already visible
    ''' does nothing.
    ''' </summary>
    Private Sub PboxHome_Click(sender As Object, e As EventArgs) Handles PbHome.Click
        If Not SplitContHome.Visible Then
            SetReportImage()
            ShowPage(SplitContHome)
        End If
    End Sub

    ''' <summary>
    ''' AndAlso means UsePcdOnline is read only after CanSetPcdOnline returns True; the form is
    ''' minimised only when both are True.
    ''' </summary>
    Private Sub PboxPcdOnline_MouseDown(sender As Object, e As MouseEventArgs) Handles PbPcdOnline.MouseDown
        If e.Button = MouseButtons.Left Then
            If CanSetPcdOnline() AndAlso UsePcdOnline Then
                FormState(FormWindowState.Minimized)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the left button starts the import; other buttons are ignored.
    ''' </summary>
    Private Sub PboxImportPcd_MouseDown(sender As Object, e As MouseEventArgs) Handles PbImportPcd.MouseDown
        If e.Button = MouseButtons.Left Then
            ImportFromPcd()
        End If
    End Sub

    Private Sub PboxImportQuindos_MouseDown(sender As Object, e As MouseEventArgs) Handles PbImportQuindos.MouseDown
        If e.Button = MouseButtons.Left Then
            ' The sender is passed so that DlgOpenFile knows which button started it; the last
            ' Quindos folder is used as the start path.
            DlgOpenFile(DirectCast(sender, PictureBox),
                        My.Settings.LastPathQuindos,
                        "Quindos files (*.txt)|*.txt",
                        ".txt"
            )
        End If
    End Sub

    Private Sub PboxImportQdas_MouseDown(sender As Object, e As MouseEventArgs) Handles PbImportQdas.MouseDown
        If e.Button = MouseButtons.Left Then
            ' Both .dfq and .dfd files are listed, with .dfq as the default extension.
            DlgOpenFile(DirectCast(sender, PictureBox),
                        My.Settings.LastPathQdas,
                        "Q-DAS files (*.dfq;*.dfd)|*.dfq;*.dfd",
                        ".dfq"
            )
        End If
    End Sub

    ''' <summary>
    ''' With more than one file loaded, Ctrl+click runs FireAsciiExport(True) at once and a plain
    ''' click opens the export context menu; with exactly one file it runs FireAsciiExport(False).
    ''' With no items, or Items Nothing, the comparisons give False or Nothing and nothing happens.
    ''' </summary>
    Private Sub PboxExportAscii_MouseDown(sender As Object, e As MouseEventArgs) Handles PbExportAscii.MouseDown
        If e.Button = MouseButtons.Left Then
            '> 1 Filenames in combobox means that the user loaded more one file to convert
            If CbFileName.Items?.Count > 1 Then
                Select Case My.Computer.Keyboard.CtrlKeyDown
                    Case True
                        FireAsciiExport(True)
                    Case Else
                        SetExportContext(DirectCast(sender, PictureBox))
                End Select
            ElseIf CbFileName.Items?.Count = 1 Then
                FireAsciiExport(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks in order: the characteristics grid has rows, DgvCheckedValues returns a positive
    ''' count, and a report format is set; the file-count and Ctrl rules then match the ASCII
    ''' export. ShowPage(SplitContHome) runs before these checks, so the home page appears even when
    ''' the export stops.
    ''' </summary>
    Private Sub PboxExportExcel_MouseDown(sender As Object, e As MouseEventArgs) Handles PbExportExcel.MouseDown
        Try
            If e.Button = MouseButtons.Left Then

                If DgvCharacteristics.RowCount > 0 Then
                    ShowPage(SplitContHome)

                    Dim msg As String
                    If DgvCheckedValues(DgvCharacteristics, 2) > 0 Then

                        Select Case ExcelReport.ReportFormat
                            ' A ReportFormat of "" or "..." is treated as no config loaded, and
                            ' both the status bar and a message box report it.
                            Case "", "..."
                                msg = LangString("Status_MissingConfig")
                                UpdateStatusLabel(msg, StatusFirst, True)

                                msg = LangString("Msg_MissingConfig")
                                ShowOnTop(msg, FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Case Else
                                '> 1 Filenames in combobox means that the user loaded more one file to convert
                                If CbFileName.Items?.Count > 1 Then
                                    Select Case My.Computer.Keyboard.CtrlKeyDown
                                        Case True
                                            UseExcelFile(True)
                                        Case Else
                                            SetExportContext(DirectCast(sender, PictureBox))
                                    End Select
                                ElseIf CbFileName.Items?.Count = 1 Then
                                    UseExcelFile(False)
                                End If
                        End Select
                    Else
                        msg = LangString("Status_NotSelected")
                        UpdateStatusLabel(msg, StatusFirst, True)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the target path from between the first "&lt;" and the first "&gt;" of the status text.
    ''' Example: "Saved &lt;C:\out\a.csv&gt;" has "&lt;" at 6 and "&gt;" at 19, so Substring(7, 12)
    ''' gives C:\out\a.csv. Without both brackets Substring throws, and the empty Catch ends the
    ''' handler silently.
    ''' </summary>
    Private Sub OpenTarget_Click(sender As Object, e As EventArgs) Handles PbOpenFolder.Click, PbOpenFile.Click

        Try
            Dim pb As PictureBox = DirectCast(sender, PictureBox)

            Dim statusText As String = StatusFirst.Text
            If Not String.IsNullOrEmpty(statusText) Then
                Dim targetFile As String = statusText.Substring(statusText.IndexOf("<") + 1,
                    statusText.IndexOf(">") - statusText.IndexOf("<") - 1)

                Dim targetFolder As String = Path.GetDirectoryName(targetFile)

                ' A path starting with "http", or one whose folder ends in "Desktop", is moved to
                ' the current user's Desktop under the same file name.
                If targetFile.StartsWith("http") Or targetFolder.EndsWith("Desktop") Then
                    targetFolder = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                    targetFile = Path.Combine(targetFolder, Path.GetFileName(targetFile))
                End If

                ' Nothing opens when the file is missing; PbOpenFile opens it with its associated
                ' program and PbOpenFolder opens Explorer with the file selected.
                If File.Exists(targetFile) Then
                    If pb Is PbOpenFile Then
                        Process.Start(targetFile)
                    ElseIf pb Is PbOpenFolder Then
                        Process.Start(New ProcessStartInfo() With {
                                .UseShellExecute = True,
                                .FileName = "explorer.exe",
                                .Arguments = "/e, /select,""" & targetFile & """"
                            }
                        )
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the settings page only while it is hidden, so a repeated click does not reload it.
    ''' </summary>
    Private Sub PboxSettings_Click(sender As Object, e As EventArgs) Handles PbSettings.Click
        If Not SplitContSettings.Visible Then SettingsPage()
    End Sub

    ''' <summary>
    ''' Same rule as settings: InfoPage runs only while the info page is hidden.
    ''' </summary>
    Private Sub PboxInfo_Click(sender As Object, e As EventArgs) Handles PbInfo.Click
        If Not SplitContInfo.Visible Then InfoPage()
    End Sub


    ''' <summary>
    ''' Shows sc and hides every other page in SplitContBase.Panel2. The Or lets the switch run even
    ''' when sc is already visible, as long as FormIsLoaded is still False, which SettingsPage
    ''' relies on for the first display.
    ''' </summary>
    Public Sub ShowPage(sc As SplitContainer)
        Try
            If Not sc.Visible Or Not FormIsLoaded Then
                With DgvAsciiValues
                    ' An open drop-down in an edited combo cell is closed before its page is
                    ' hidden.
                    If (.IsCurrentCellInEditMode) Then
                        CType(.EditingControl, DataGridViewComboBoxEditingControl).DroppedDown = False
                    End If
                    RemoveHandler .CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged

                    ' For Each casts every child to SplitContainer, so Panel2 must hold only
                    ' SplitContainer pages.
                    For Each spc As SplitContainer In SplitContBase.Panel2.Controls
                        If spc Is sc Then spc.Show() Else spc.Hide()
                    Next

                    AddHandler .CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
                End With
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' LoadSettingsPage and ShowHideAdvTraceFieldsRow run before the page is shown; FormIsLoaded is
    ''' set only afterwards, so this first ShowPage call switches pages whatever sc.Visible is.
    ''' </summary>
    Private Sub SettingsPage()
        LoadSettingsPage()
        ShowHideAdvTraceFieldsRow()

        ShowPage(SplitContSettings)
        FormIsLoaded = True
    End Sub

#End Region


End Class
