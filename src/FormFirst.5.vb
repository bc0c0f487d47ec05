Imports System.Globalization
Imports VelviLin.Available
Imports VelviLin.Controls
Imports VelviLin.Mdl_Declarations

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Attaches the shared handlers once, so calling it a second time would attach every handler
    ''' again and each event would then run its handler twice.
    ''' </summary>
    Private Sub SetHandlers()
        Try
            'Mousehover
            AddHandler CbFileName.MouseHover, AddressOf ComboBox_MouseHover
            AddHandler TbAsciiConfigFile.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbXlConfigFile.MouseHover, AddressOf TextBox_MouseHover

            AddHandler TbOutputPath.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbCurrentCfg.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbPartNumber.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbPartDescription.MouseHover, AddressOf TextBox_MouseHover
            AddHandler TbPartAmendmentStatus.MouseHover, AddressOf TextBox_MouseHover
            'DataError
            AddHandler DgvAsciiValues.DataError, AddressOf Dgv_DataError
            AddHandler DgvXlGeneralTraces.DataError, AddressOf Dgv_DataError
            AddHandler DgvXlHeaderTraces.DataError, AddressOf Dgv_DataError
            ' Only the action limit box filters its key presses through Digit_KeyPress.
            AddHandler TbActionLimit.KeyPress, AddressOf Digit_KeyPress
            'Rows added
            AddHandler DgvHeader.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvReportData.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvAsciiValues.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvAscHeaderTraces.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvXlHeaderTraces.RowsAdded, AddressOf Dgv_RowsAdded
            AddHandler DgvXlGeneralTraces.RowsAdded, AddressOf Dgv_RowsAdded
            ' Mono raises no RowsAdded for the rows of a new data source.
            AddHandler DgvAscHeaderTraces.DataSourceChanged, Sub() SetTlpCellHeight(DgvAscHeaderTraces)
            AddHandler DgvXlHeaderTraces.DataSourceChanged, Sub() SetTlpCellHeight(DgvXlHeaderTraces)
            'Rows removed
            AddHandler DgvAscHeaderTraces.RowsRemoved, AddressOf Dgv_RowsRemoved
            AddHandler DgvXlHeaderTraces.RowsRemoved, AddressOf Dgv_RowsRemoved
            AddHandler DgvXlGeneralTraces.RowsRemoved, AddressOf Dgv_RowsRemoved

            AddHandler DgvReportData.EditingControlShowing, AddressOf Dgv_EditingControlShowing
            AddHandler DgvReportData.CellToolTipTextNeeded, AddressOf ExcelReport_CellToolTipTextNeeded
            ' Only the Excel header trace grid uses the asterisk editing handler, while the report
            ' data grid gets the general one together with its own cell tooltips.
            AddHandler DgvXlHeaderTraces.EditingControlShowing, AddressOf DgvAsterisk_EditingControlShowing

            'Leistung verbessern
            Dim CbxList As IEnumerable(Of ComboBox) = GetAllControlsOfType(Of ComboBox)(SplitContBase.Panel2)
            For Each ComboByIndexChanged As ComboBox In CbxList
                Call ComboByIndexChanged.DoubleBuffered(True)
                AddHandler ComboByIndexChanged.MouseHover, AddressOf Cbx_MouseHover
            Next

            ' Only the direct children of the two output file panels are read here, so a combo box
            ' placed inside a nested container would not get the file name handler.
            Dim tlPanels As TableLayoutPanel() = {TlpAsciiOutputFile, TlpXlOutputFile}
            For Each tlp In tlPanels
                Call tlp.DoubleBuffered(True)
                Dim tlpCombos() As ComboBox = tlp.Controls.OfType(Of ComboBox)().ToArray()
                For Each CbxItem As ComboBox In tlpCombos
                    AddHandler CbxItem.MouseHover, AddressOf Cbx_MouseHover
                    ' Both panels in the array pass this check, so every combo box directly in
                    ' them reports its selection changes to CbOutputFileName_SelectedIndexChanged.
                    If tlp Is TlpAsciiOutputFile Or tlp Is TlpXlOutputFile Then AddHandler CbxItem.SelectedIndexChanged, AddressOf CbOutputFileName_SelectedIndexChanged
                Next
            Next

            ' Each menu picture in the left panel gets hover feedback and the recolour on an
            ' Enabled change.
            For Each pic As PictureBox In GetAllControls(Of PictureBox)(SplitContBase.Panel1)
                AddHandler pic.MouseMove, AddressOf PictureBox_MouseMove
                AddHandler pic.MouseLeave, AddressOf PictureBox_MouseLeave
                'Handle here al pictures of the dock panels
                AddHandler pic.EnabledChanged, AddressOf MenuItem_EnabledChanged
            Next

        Catch ex As Exception
            Call WriteErrorMessage(ex, True, "SetHandlers", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the stored window bounds and then docks the report pages inside the right panel.
    ''' </summary>
    Private Sub SetWindow()
        Try
            Dim AppWindow As General = AppSettings.General
            ' When CanUseWindowSettings rejects the stored values, a new Window object is put into
            ' the settings in their place, and its values give the size and position.
            If Not CanUseWindowSettings(AppWindow.AppWindow) Then AppWindow.AppWindow = New Window()
            Size = New System.Drawing.Size(AppWindow.AppWindow.Width, AppWindow.AppWindow.Height)
            Location = New System.Drawing.Point(AppWindow.AppWindow.LocX, AppWindow.AppWindow.LocY)
            AppWindow = Nothing

            Dim doNotFill As TableLayoutPanel() = {TlpSettings, TlpInfo}
            ' Only split containers placed directly in the right panel are treated as report
            ' pages, and each gets a 40 pixel top area above its content.
            For Each RptPanel As SplitContainer In SplitContBase.Panel2.Controls.OfType(Of SplitContainer)()
                RptPanel.Dock = DockStyle.Fill
                RptPanel.SplitterDistance = 40

                For Each RptTlpPanel As TableLayoutPanel In RptPanel.Panel2.Controls.OfType(Of TableLayoutPanel)
                    Dim doNotFillContains As Boolean = doNotFill.Contains(RptTlpPanel)
                    ' The settings and info panels dock to the top so they keep their natural
                    ' height, while every other layout panel fills its page.
                    If doNotFillContains Then
                        RptTlpPanel.Dock = DockStyle.Top
                    Else
                        RptTlpPanel.Dock = DockStyle.Fill
                    End If
                Next

                For Each rptDgv As DataGridView In RptPanel.Panel2.Controls.OfType(Of DataGridView)()
                    rptDgv.Dock = DockStyle.Fill
                Next
            Next

            'Set a left most column width
            With TlpSettings
                .ColumnStyles.Clear()
                ' The first column is as wide as the widest measured caption among the docked
                ' controls, plus both horizontal margins and 10 pixels. For example, a text 120
                ' pixels wide with margins of 3 and 3 gives 136. If no control passes the filter,
                ' Max throws on the empty sequence, and the Catch reports the error before the
                ' column styles are set.
                Dim maxControlSize As Integer = .Controls.OfType(Of Control).Where(Function(s) s.Dock And DockStyle.Left).ToArray().Max(Function(x As Control) TextRenderer.MeasureText(x.Text, x.Font).Width + x.Margin.Left + x.Margin.Right + 10)
                .ColumnStyles.Add(New ColumnStyle() With {
                                      .SizeType = SizeType.Absolute, .Width = maxControlSize
                    })
                ' After the caption column come a column that stretches, then fixed columns of 32
                ' and 35 pixels that hold the buttons or icons at the row ends.
                .ColumnStyles.Add(New ColumnStyle() With {
                                      .SizeType = SizeType.Percent, .Width = 100
                    })
                .ColumnStyles.Add(New ColumnStyle() With {
                                      .SizeType = SizeType.Absolute, .Width = 32
                    })
                .ColumnStyles.Add(New ColumnStyle() With {
                                      .SizeType = SizeType.Absolute, .Width = 35
                    })
            End With

            With TlpInfo
                .ColumnStyles.Clear()
                ' In the info panel the first column fits its content and the second takes the
                ' rest of the width.
                .ColumnStyles.Add(New ColumnStyle() With {
                                      .SizeType = SizeType.AutoSize
                    })
                .ColumnStyles.Add(New ColumnStyle() With {
                                      .SizeType = SizeType.Percent, .Width = 100
                    })
            End With

            ' The right padding keeps room for a vertical scroll bar, so it does not cover the
            ' controls at the right edge.
            TlpSettings.Padding = New Padding(0, 0, SystemInformation.VerticalScrollBarWidth, 0)
            TlpHome.Padding = New Padding(0, 0, SystemInformation.VerticalScrollBarWidth, 0)

        Catch ex As Exception
            Call WriteErrorMessage(ex, True, "SetWindow", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' All texts are read for the culture named by UICultureName. The resource manager falls back
    ''' to a parent culture or the neutral resources when a key is missing for that culture.
    ''' </summary>
    Private Sub SetTooltips()
        Try
            With ToolTip1
                Dim Langstring As Resources.ResourceManager = My.Resources.ResourceManager
                Dim ci As CultureInfo = CultureInfo.GetCultureInfo(UICultureName)

                ' With ShowAlways on, tooltips also appear when the form is not the active window.
                .ShowAlways = True
                .SetToolTip(PbHome, Langstring.GetString("ToolTip1_Home", ci))
                .SetToolTip(PbSettings, Langstring.GetString("ToolTip1_Settings", ci))
                .SetToolTip(PbPcdOnline, Langstring.GetString("ToolTip1_PcdOnline", ci))
                .SetToolTip(PbImportPcd, Langstring.GetString("ToolTip1_ImportPcd", ci))
                .SetToolTip(PbImportQuindos, Langstring.GetString("ToolTip1_ImportQuindos", ci))
                .SetToolTip(PbImportQdas, Langstring.GetString("ToolTip1_ImportQdas", ci))
                .SetToolTip(PbExportAscii, Langstring.GetString("ToolTip1_ExportAscii", ci))
                .SetToolTip(PbExportExcel, Langstring.GetString("ToolTip1_ExportExcel", ci))
                .SetToolTip(PbOpenFile, Langstring.GetString("ToolTip1_OpenFile", ci))
                .SetToolTip(PbOpenFolder, Langstring.GetString("ToolTip1_OpenFolder", ci))
                .SetToolTip(ChbTruePos, Langstring.GetString("ToolTip1_TPAxisOnly", ci))
                .SetToolTip(ChbUseAxisLetter, Langstring.GetString("ToolTip1_UseAxisLetter", ci))
                .SetToolTip(ChbUseAxisLetterEx, Langstring.GetString("ToolTip1_UseAxisLetterEx", ci))
                .SetToolTip(RbPcdCmdModeExec, Langstring.GetString("Tooltip1_PcdCmdModeExec", ci))
                .SetToolTip(RbPcdCmdModeEx, Langstring.GetString("Tooltip1_PcdCmdModeEx", ci))
                .SetToolTip(ChbMinimizeToTray, Langstring.GetString("ToolTip1_Minimize", ci))
                .SetToolTip(BtLoadAscConfig, Langstring.GetString("ToolTip1_LoadXlConfig", ci))
                .SetToolTip(BtSaveAscConfig, Langstring.GetString("ToolTip1_SaveXlConfig", ci))
                .SetToolTip(BtLoadXlConfig, Langstring.GetString("ToolTip1_LoadXlConfig", ci))
                .SetToolTip(BtSaveXlConfig, Langstring.GetString("ToolTip1_SaveXlConfig", ci))
                .SetToolTip(ChbExcelInterop, Langstring.GetString("ToolTip1_ExcelInterop", ci))
                .SetToolTip(ChbAutoOpenTargetFile, Langstring.GetString("ToolTip1_AutoOpenXlTargetFile", ci))

                .SetToolTip(PbInfo, Langstring.GetString("ToolTip1_Info", ci))
                ' The three ID source combo boxes share one tooltip text.
                .SetToolTip(CbIdFrom1, Langstring.GetString("ToolTip1_IdFrom", ci))
                .SetToolTip(CbIdFrom2, Langstring.GetString("ToolTip1_IdFrom", ci))
                .SetToolTip(CbIdFrom3, Langstring.GetString("ToolTip1_IdFrom", ci))
                .SetToolTip(ChbAlwaysAll, Langstring.GetString("Tooltip1_AlwaysAll", ci))
                .SetToolTip(PbOOT, Langstring.GetString("ToolTip1_PbSelectAllOOT", ci))
                .SetToolTip(PbCrit, Langstring.GetString("ToolTip1_PbSelectAllCrit", ci))
                .SetToolTip(PbGood, Langstring.GetString("ToolTip1_PbSelectAllOk", ci))
                .SetToolTip(PbInvalid, Langstring.GetString("ToolTip1_PbSelectAllInv", ci))
                .SetToolTip(PbAll, Langstring.GetString("ToolTip1_PbSelectAll", ci))
                .SetToolTip(RbAscii, Langstring.GetString("ToolTip1_HeaderAscii", ci))
                .SetToolTip(RbExcel, Langstring.GetString("ToolTip1_HeaderExcel", ci))
                .SetToolTip(BtOutputPath, Langstring.GetString("ToolTip1_BtOutputPath", ci))
                .SetToolTip(TbInvAsc, Langstring.GetString("ToolTip1_SkippedAsc", ci))
                .SetToolTip(TbInvXls, Langstring.GetString("ToolTip1_SkippedXls", ci))
            End With

        Catch ex As Exception
            Call WriteErrorMessage(ex, True, "SetTooltips", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Decides which import, export and online entries stay usable, and closes the vertical gaps
    ''' left by hidden entries so the menu stays packed.
    ''' </summary>
    Private Sub CheckOptions()
        ' This starts as False, so the PCD online and import entries stay disabled unless the
        ' running check below sets it to True.
        Dim samePrivileges As Boolean

        Try
            ' pibPcd refers to PbImportQdas and pibQdas to PbImportPcd, so the height and position
            ' read next come from PbImportQdas, which is the anchor for all the moved entries.
            Dim pibPcd As PictureBox = PbImportQdas
            Dim pibQdas As PictureBox = PbImportPcd
            Dim pbQuindos As PictureBox = PbImportQuindos
            Dim pebAscii As PictureBox = PbExportAscii
            Dim pebExcel As PictureBox = PbExportExcel

            Dim pbHeight As Integer = pibPcd.Height
            Dim pbLocation As Point = pibPcd.Location

            'Initialize the options
            Options = New Available.Options
            ' Without a valid licence, every menu entry is disabled and no layout changes are
            ' made.
            If Not LicenseValid Or Options Is Nothing Then
                Call DisableAllOptions()
                Exit Sub
            End If

            With Options
                PbImportQuindos.Visible = .Qds?.Licensed
                If .Pcd?.Installed Then
                    'Enable/Disable the pbPcdOnline control
                    If .Pcd?.Licensed OrElse Not (.Pcd?.Licensed).HasValue Then
                        ' The privilege check runs only while the measuring software is running
                        ' and its licence state is known. For example, if it is installed and
                        ' licensed but not running, samePrivileges stays False and both PCD
                        ' entries are disabled.
                        If .Pcd?.IsRunning AndAlso .Pcd?.Licensed IsNot Nothing Then
                            'Check the user privileges
                            samePrivileges = True
                            ' Without a licence or licence request file the privileges are not
                            ' compared, and the PCD entries stay enabled.
                            If IO.File.Exists(AppInformations.LicenseOrLicenseRequestFile) Then
                                samePrivileges = EqualUserPrivileg(False)
                                If Not samePrivileges Then
                                    Using ownerForm As New Form() With {.TopMost = True}
                                        Call MessageBox.Show(ownerForm, LangString("Msg_DiffUserPrivileges", False), FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    End Using
                                End If
                            End If
                        End If
                    End If

                    PbPcdOnline.Enabled = samePrivileges
                    PbImportPcd.Enabled = samePrivileges

                    ' A Nothing licence state makes this comparison Nothing, which the If treats
                    ' as false. So the ASCII and Excel entries move up under PbImportPcd only when
                    ' the Quindos licence is explicitly False.
                    If .Qds?.Licensed <> True Then
                        pebAscii.Location = New Point(pbLocation.X, pibQdas.Location.Y + pbHeight + pebAscii.Margin.Top)
                        pebExcel.Location = New Point(pbLocation.X, pebAscii.Location.Y + pbHeight + pebExcel.Margin.Top)
                    End If
                Else
                    HidePcdOption()
                    ' For example, with the anchor at Y 100, a height of 48 and top margins of 3,
                    ' the Quindos entry moves to 151, ASCII to 202 and Excel to 253.
                    If .Qds?.Licensed Then
                        'Move them all
                        pbQuindos.Location = New Point(pbLocation.X, pbLocation.Y + pbHeight + pbQuindos.Margin.Top)
                        pebAscii.Location = New Point(pbLocation.X, pbQuindos.Location.Y + pbHeight + pebAscii.Margin.Top)
                    Else
                        ' Without PCD and without Quindos, the ASCII entry sits directly below
                        ' PbImportQdas.
                        pebAscii.Location = New Point(pbLocation.X, pibPcd.Location.Y + pbHeight + pebAscii.Margin.Top)
                    End If
                    pebExcel.Location = New Point(pbLocation.X, pebAscii.Location.Y + pbHeight + pebExcel.Margin.Top)
                End If

                ' The Excel interop option is unchecked and hidden only when Installed is
                ' explicitly not True. If Xls or its state is Nothing, the comparison gives
                ' Nothing and the option stays.
                If Options.Xls?.Installed <> True Then
                    ChbExcelInterop.Checked = False
                    HideExcelInteropOption()
                End If
            End With

        Catch ex As Exception
            Call WriteErrorMessage(ex, True, "CheckOptions", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Used when there is no valid licence. Disabling each picture triggers
    ''' MenuItem_EnabledChanged, which greys out that picture's icon.
    ''' </summary>
    Private Sub DisableAllOptions()
        Try
            Dim allMenuItems() As PictureBox = {PbPcdOnline, PbImportPcd, PbImportQuindos, PbImportQdas, PbExportAscii, PbExportExcel}

            For Each mItem As PictureBox In allMenuItems
                If mItem IsNot Nothing Then mItem.Enabled = False
            Next

            ' The status bar then tells the user why the menu is unavailable.
            Call UpdateStatusLabel(LangString("NoLicense", False), StatusFirst, False)

        Catch ex As Exception
            Call WriteErrorMessage(ex, True, "DisableAllOptions", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Recolours the menu icon in place: white pixels turn DimGray when the picture is disabled and
    ''' back to white when it is enabled. EnabledChanged fires only on a real change, so the two
    ''' directions always alternate. An icon drawn in other colours is not affected by the swap.
    ''' </summary>
    Private Sub MenuItem_EnabledChanged(sender As Object, e As EventArgs)
        Dim menuPicture As PictureBox = CType(sender, PictureBox)

        Select Case menuPicture.Enabled
            Case True
                menuPicture.Image = RecolorImage(menuPicture.Image, Color.DimGray, Color.White)
            Case Else
                menuPicture.Image = RecolorImage(menuPicture.Image, Color.White, Color.DimGray)
        End Select
    End Sub
End Class
