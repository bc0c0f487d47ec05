Imports Engine

Partial Class FormFirst
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Binds the spreadsheet and text report settings on the form to the report and settings
    ''' objects, and keeps the chain of combo boxes that build output file names consistent.
    ''' SetXlDataBindings binds the spreadsheet options and, for the second design type, fills the
    ''' name chain through SetOutputFileNameSource. Later user picks go through
    ''' CbOutputFileName_SelectedIndexChanged, which rebuilds the boxes after the changed one,
    ''' writes the chosen keys back into OutputFile.Name and refreshes the example label. Handlers
    ''' that write into settings check formIsLoaded, so values set while the form loads don't
    ''' overwrite stored ones. Radio buttons for output type and row or column layout update
    ''' AppSettings and refresh the header grid, config display or preview image.
    ''' </summary>
    Private Sub SetXlDataBindings()
        Try
            With CbFeatureFilterExcel
                ' Windows Forms throws if a property is bound twice, so clearing first lets this
                ' method run again on the same controls.
                .DataBindings.Clear()
                ' OnPropertyChanged pushes each change into ExcelReport at once, not when the
                ' control loses focus.
                .DataBindings.Add("SelectedIndex", ExcelReport, "FeatureFilter", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            With TbInvXls
                .DataBindings.Clear()
                .DataBindings.Add("Text", ExcelReport, "SkippedChar", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            With TbSheetName
                .DataBindings.Clear()
                .DataBindings.Add("Text", ExcelReport, "SheetName", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            With ChbExcelInterop
                .DataBindings.Clear()
                .DataBindings.Add("Checked", ExcelReport, "UseExcelInterop", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            With ChbAutoOpenTargetFile
                .DataBindings.Clear()
                .DataBindings.Add("Checked", ExcelReport, "AutoOpenTargetFile", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            ' Only the second design uses the output file model; for any other design the output
            ' file controls stay unbound.
            If ExcelReport.DesignType = XlDesignType.XlDesign2 Then
                Dim outputFileNameTlpControls = TlpXlOutputFile.Controls.OfType(Of ComboBox).ToArray

                If ExcelReport.OutputFile Is Nothing Then
                    ' A missing OutputFile gets one empty name per combo box in the panel, so
                    ' SetOutputFileNameSource finds an entry at every index; for example four
                    ' boxes give four empty strings.
                    ExcelReport.OutputFile = New XlOutFile With {.Name = outputFileNameTlpControls.Select(Function(x) String.Empty).ToList}
                End If
                Dim model = ExcelReport.OutputFile

                SetOutputFileNameSource(TlpXlOutputFile, model.Name)

                With TbXlOutputPath
                    ' The hint is looked up by a key built from the control's own name.
                    .Hint = LangString($"Hint_{TbXlOutputPath.Name}", False)
                    .DataBindings.Clear()
                    .DataBindings.Add("Text", model, "Path", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                With CbXlOutputFileSeparator
                    .DataBindings.Clear()
                    .DataSource = New BindingSource(OutputFileNameSeparatorSource(), Nothing)
                    .ValueMember = "Key"
                    .DisplayMember = "Value"
                    ' Text is bound rather than SelectedValue, so Separator receives the shown
                    ' Value string, not the Key.
                    .DataBindings.Add("Text", model, "Separator", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                With ChbUseXlOutputFileCounter
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", model, "UseCounter", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                ' Runs after all bindings exist so the example reflects the bound model.
                UpdateLbXlOutputFileExample()
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "SetXlDataBindings", MessageBoxIcon.Hand)
        End Try

    End Sub


    ''' <summary>
    ''' Fills each combo box of a name panel in the panel's control order, taking the saved part for
    ''' each position from names, which must have at least one entry per box. The first box gets the
    ''' full option list; each later box gets the previous box's items minus its selected item, so a
    ''' part can't be picked twice in a row.
    ''' </summary>
    Private Sub SetOutputFileNameSource(ByVal tlp As TableLayoutPanel, ByVal names As List(Of String))

        Try
            ' Paired with ResumeLayout in Finally so layout resumes even when filling fails.
            tlp.SuspendLayout()

            Dim pcdFileNameTlpControls() = tlp.Controls.OfType(Of ComboBox).ToArray

            ' Only the two known panels get a resource key prefix; any other panel leaves listName
            ' as Nothing.
            Dim listName As String = Nothing
            If tlp Is TlpAsciiOutputFile Then
                listName = "CbAscOutputFileNameItem"
            ElseIf tlp Is TlpXlOutputFile Then
                listName = "CbXlOutputFileNameItem"
            End If

            Dim outPutFileNameSource As Dictionary(Of String, String) = OutputFileNameDataSource(pcdFileNameTlpControls, listName)
            Dim outPutFileNameAll = AllCultureStrings(listName, pcdFileNameTlpControls.Length)

            ' The change handler is detached while filling so setting DataSource and SelectedIndex
            ' here doesn't trigger the rebuild logic.
            For Each cb In pcdFileNameTlpControls
                RemoveHandler cb.SelectedIndexChanged, AddressOf CbOutputFileName_SelectedIndexChanged

                Dim index As Integer = pcdFileNameTlpControls.ToList.IndexOf(cb)
                Dim name = names(index)

                cb.DataSource = Nothing
                If index = 0 Then
                    ' The dictionary is passed as IDictionary so the BindingSource lists its
                    ' KeyValuePair entries for Key and Value.
                    Dim bs As New BindingSource(CType(outPutFileNameSource, IDictionary), Nothing)
                    cb.DataSource = bs
                Else
                    Dim itemSelected = pcdFileNameTlpControls(index - 1)
                    ' Relies on the previous box having received its selection earlier in this
                    ' loop, which is why the boxes must be processed in order.
                    Dim data = itemSelected.Items.Cast(Of KeyValuePair(Of String, String)).Where(Function(dd) Not dd.Equals(itemSelected.SelectedItem)).Select(Function(item) item).ToArray
                    Dim bs As New BindingSource(data, Nothing)
                    cb.DataSource = bs
                End If

                cb.ValueMember = "Key"
                cb.DisplayMember = "Value"

                If Not String.IsNullOrEmpty(name) Then
                    ' The saved name is searched by Value across every dictionary from
                    ' AllCultureStrings, and the item is picked by the Key found; when none
                    ' contains it, namePair is the default pair, no item matches, IndexOf gives -1 and
                    ' the box is left without a selection.
                    Dim namePair As KeyValuePair(Of String, String) = outPutFileNameAll _
                                                           .FirstOrDefault(Function(d) d.ContainsValue(name)) _
                                                           .FirstOrDefault(Function(ff) ff.Value = name)

                    Dim ccb As KeyValuePair(Of String, String) = cb.Items.Cast(Of KeyValuePair(Of String, String)).FirstOrDefault(Function(p) p.Key = namePair.Key)
                    cb.SelectedIndex = cb.Items.IndexOf(ccb)
                End If

                If index > 0 Then
                    Dim d As ComboBox = pcdFileNameTlpControls(index - 1)
                    ' A later box shows only when the previous one has a selection past index 0;
                    ' index 0 counts as no further part.
                    cb.Visible = d.SelectedIndex > 0
                End If

                ' Reattached at the end of each pass so every box has the handler exactly once.
                AddHandler cb.SelectedIndexChanged, AddressOf CbOutputFileName_SelectedIndexChanged
            Next
        Catch ex As Exception
            ex.WriteErrorMessage(True, "SetOutputFileNameSource", MessageBoxIcon.Hand)
        Finally
            tlp.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Shared by both name panels. Every box after the changed one is cleared and hidden; if the
    ''' new selection is past index 0, the next box gets this box's items minus the chosen one and
    ''' is shown. For example, with options A, B, C in the first box, choosing C fills the second
    ''' box with A and B, and all boxes after it stay hidden.
    ''' </summary>
    Private Sub CbOutputFileName_SelectedIndexChanged(sender As Object, e As EventArgs)
        Try
            Dim tlp As TableLayoutPanel = Nothing
            Dim component = CType(sender, ComboBox)
            If component.Parent Is TlpAsciiOutputFile Then
                tlp = TlpAsciiOutputFile
            ElseIf component.Parent Is TlpXlOutputFile Then
                tlp = TlpXlOutputFile
            End If

            ' Senders outside the two known panels are ignored.
            If tlp Is Nothing Then Return

            Dim outputFileNameTlpControls() = tlp.Controls.OfType(Of ComboBox).ToArray
            If Not outputFileNameTlpControls.Contains(component) Then Return

            Dim selectedControlIndex As Integer = outputFileNameTlpControls.ToList.IndexOf(component)

            ' The last box has no followers to rebuild.
            If component IsNot outputFileNameTlpControls.Last Then
                For i = selectedControlIndex + 1 To outputFileNameTlpControls.Length - 1
                    ' Detached while clearing, because removing the DataSource changes
                    ' SelectedIndex and would otherwise re-enter this handler for every following
                    ' box.
                    RemoveHandler outputFileNameTlpControls(i).SelectedIndexChanged, AddressOf CbOutputFileName_SelectedIndexChanged
                    outputFileNameTlpControls(i).DataSource = Nothing
                    outputFileNameTlpControls(i).Visible = False
                    AddHandler outputFileNameTlpControls(i).SelectedIndexChanged, AddressOf CbOutputFileName_SelectedIndexChanged
                Next

                If component.SelectedIndex > 0 Then
                    Dim nextComponent As ComboBox = outputFileNameTlpControls(selectedControlIndex + 1)
                    Dim data = component.Items.Cast(Of KeyValuePair(Of String, String)).Where(Function(x) Not x.Equals(component.SelectedItem)).Select(Function(x) x).ToArray
                    RemoveHandler nextComponent.SelectedIndexChanged, AddressOf CbOutputFileName_SelectedIndexChanged
                    nextComponent.DataSource = New BindingSource(data, Nothing)
                    nextComponent.ValueMember = "Key"
                    nextComponent.DisplayMember = "Value"
                    nextComponent.Visible = True
                    AddHandler nextComponent.SelectedIndexChanged, AddressOf CbOutputFileName_SelectedIndexChanged
                End If
            End If

            ' Skipped while the form loads so filling the boxes doesn't overwrite saved names.
            If formIsLoaded Then
                ' One entry per box: the selected Key, or an empty string where nothing is
                ' selected.
                Dim names As List(Of String) = outputFileNameTlpControls.Select(Function(comp) If(comp.SelectedItem Is Nothing, "", CType(comp.SelectedItem, KeyValuePair(Of String, String)).Key.ToString)).ToList
                If component.Parent Is TlpAsciiOutputFile Then
                    ' The list is replaced rather than edited in place, so its length always
                    ' matches the box count.
                    AsciiReport.OutputFile.Name = New List(Of String)
                    AsciiReport.OutputFile.Name.AddRange(names)
                ElseIf component.Parent Is TlpXlOutputFile Then
                    ExcelReport.OutputFile.Name = New List(Of String)
                    ExcelReport.OutputFile.Name.AddRange(names)
                End If
            End If

            If component.Parent Is TlpAsciiOutputFile Then
                UpdateLblOutputFileExample()
            ElseIf component.Parent Is TlpXlOutputFile Then
                UpdateLbXlOutputFileExample()
            End If

        Catch ex As Exception
            ex.WriteErrorMessage(True, "CbOutputFileName_SelectedIndexChanged", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' After load, stores the typed path and rebinds the current config display so it shows the new
    ''' value.
    ''' </summary>
    Private Sub TbAsciiConfigFile_TextChanged(sender As Object, e As EventArgs) Handles TbAsciiConfigFile.TextChanged
        If formIsLoaded Then
            AppSettings.ASCII.AsciiConfigFile = CType(sender, TextBox).Text
            ShowConfigFile()
        End If
    End Sub

    ''' <summary>
    ''' Same as the text variant, for the spreadsheet config path.
    ''' </summary>
    Private Sub TbXlConfigFile_TextChanged(sender As Object, e As EventArgs) Handles TbXlConfigFile.TextChanged
        If formIsLoaded Then
            AppSettings.EXCEL.ExcelConfigFile = CType(sender, TextBox).Text
            ShowConfigFile()
        End If
    End Sub

    ''' <summary>
    ''' Only the left button opens the folder dialog; it starts in the last path used for text
    ''' output.
    ''' </summary>
    Private Sub BtOutputPath_MouseDown(sender As Object, e As MouseEventArgs) Handles BtOutputPath.MouseDown
        Try
            If e.Button = MouseButtons.Left Then
                Dim folderBrowserTitle As String = LangString("FolderBrowserTitle", False)

                Dim dialog As New OpenFolderDialog With {
                            .Title = folderBrowserTitle,
                            .InitialDirectory = My.Settings.LastPathAscii
                        }

                Dim result As DialogResult = dialog.ShowDialog()
                If result = DialogResult.OK Then
                    ' On OK the folder is saved for next time and written to both the text box and
                    ' the report model.
                    My.Settings.LastPathAscii = dialog.SelectedPath
                    TbOutputPath.Text = dialog.SelectedPath
                    AsciiReport.OutputFile.Path = dialog.SelectedPath
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "BtOutputPath_MouseDown", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both radio buttons when the choice switches, so only the one that
    ''' became checked acts; here ExcelColumnFormat becomes False.
    ''' </summary>
    Private Sub RbDimInRows_CheckedChanged(sender As Object, e As EventArgs) Handles RbDimInRows.CheckedChanged
        Dim rb = CType(sender, RadioButton)
        If rb.Checked Then
            AppSettings.EXCEL.ExcelColumnFormat = Not rb.Checked
            ExcelReport.ReportFormat = XlDirection.Row
            ' The report grid is refilled only while fromUserChanged is not set.
            If Not fromUserChanged Then
                FillDgvReportData("")
            End If
        End If
    End Sub

    Private Sub RbDimInColumns_CheckedChanged(sender As Object, e As EventArgs) Handles RbDimInColumns.CheckedChanged
        Dim rb = CType(sender, RadioButton)
        If rb.Checked Then
            ' Layout in columns sets ExcelColumnFormat to True.
            AppSettings.EXCEL.ExcelColumnFormat = rb.Checked
            ExcelReport.ReportFormat = XlDirection.Column
            If Not fromUserChanged Then
                FillDgvReportData("")
            End If
        End If
    End Sub


    ''' <summary>
    ''' The preview image is rebuilt each time the container becomes visible, so layout or theme
    ''' changes made elsewhere show up.
    ''' </summary>
    Private Sub SplitContHome_VisibleChanged(sender As Object, e As EventArgs) Handles SplitContHome.VisibleChanged
        Try
            Dim spc = CType(sender, SplitContainer)
            If spc.Visible Then
                SetReportImage()
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "SplitContHome_VisibleChanged", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' TbCurrentCfg is bound to the config path of whichever output type is selected; with neither
    ''' radio button checked it stays unbound.
    ''' </summary>
    Private Sub ShowConfigFile()
        Try

            With TbCurrentCfg
                .DataBindings.Clear()
                If RbAscii.Checked Then
                    Dim ascDataBound = AppSettings?.ASCII
                    ' OnValidation writes edits back only when the box validates, not on every
                    ' keystroke.
                    .DataBindings.Add("Text", ascDataBound, "AsciiConfigFile", True, DataSourceUpdateMode.OnValidation)
                ElseIf RbExcel.Checked Then
                    Dim xlDataBound = AppSettings?.EXCEL
                    .DataBindings.Add("Text", xlDataBound, "ExcelConfigFile", True, DataSourceUpdateMode.OnValidation)
                End If
            End With

        Catch ex As Exception
            ex.WriteErrorMessage(True, "ShowConfigFile", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the row or column preview image for the spreadsheet report, coloured for the current
    ''' theme, and a matching tooltip.
    ''' </summary>
    Private Sub SetReportImage()
        Dim isLight As Boolean = True
        Try
            If AppSettings IsNot Nothing Then
                With PbExcelReportDesign
                    Select Case AppSettings.EXCEL.ExcelConfigFile
                        ' An empty path or the "..." placeholder means no spreadsheet config, so
                        ' no image is shown.
                        Case "", "..."
                            .Image = Nothing
                        Case Else
                            Dim resourcesManager As New Resources.ResourceManager(GetType(FormFirst))
                            ' When ExcelReport is Nothing the comparison yields Nothing, which
                            ' counts as false, so the row image is used.
                            If ExcelReport?.ReportFormat = XlDirection.Column Then
                                ' isLight is always True, so this branch runs when the light theme
                                ' is on; the dark theme swaps the two colours.
                                If AppSettings.General.ThemeLight = isLight Then
                                    .Image = Mdl_Functions.RecolorImage(My.Resources.Column, Color.White, Color.FromArgb(255, 9, 60, 67))
                                Else
                                    .Image = Mdl_Functions.RecolorImage(My.Resources.Column, Color.FromArgb(255, 9, 60, 67), Color.White)
                                End If
                                ' The tooltip reuses the radio button's text from the form's
                                ' resources in the current UI culture.
                                ToolTip1.SetToolTip(PbExcelReportDesign, CStr(resourcesManager.GetObject("RbDimInColumns.Text", System.Globalization.CultureInfo.GetCultureInfo(UICultureName))))
                            Else
                                If AppSettings.General.ThemeLight = isLight Then
                                    .Image = Mdl_Functions.RecolorImage(My.Resources.Row, Color.White, Color.FromArgb(255, 9, 60, 67))
                                Else
                                    .Image = Mdl_Functions.RecolorImage(My.Resources.Row, Color.FromArgb(255, 9, 60, 67), Color.White)
                                End If
                                ToolTip1.SetToolTip(PbExcelReportDesign, CStr(resourcesManager.GetObject("RbDimInRows.Text", System.Globalization.CultureInfo.GetCultureInfo(UICultureName))))
                            End If

                    End Select

                End With
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "SetReportImage", MessageBoxIcon.Hand)
        End Try
    End Sub


    Private Sub RbAscii_CheckedChanged(sender As Object, e As EventArgs) Handles RbAscii.CheckedChanged
        Dim rb = CType(sender, RadioButton)
        ' The last header grid column shows only for text output.
        DgvHeader.Columns(DgvHeader.ColumnCount - 1).Visible = rb.Checked
        If rb.Checked Then
            ShowConfigFile()
            If formIsLoaded Then
                ' HeaderType 0 marks text output and 1 spreadsheet output; the header grid is
                ' refilled for the new type.
                AppSettings.General.HeaderType = 0
                Mdl_DataGrid.FillHeaderTraces(DgvHeader)
            End If
        End If
    End Sub

    Private Sub RbExcel_CheckedChanged(sender As Object, e As EventArgs) Handles RbExcel.CheckedChanged
        Dim rb = CType(sender, RadioButton)
        DgvHeader.Columns(DgvHeader.ColumnCount - 1).Visible = Not rb.Checked
        If rb.Checked Then
            ShowConfigFile()
            If formIsLoaded Then
                AppSettings.General.HeaderType = 1
                Mdl_DataGrid.FillHeaderTraces(DgvHeader)
            End If
        End If
    End Sub


    ''' <summary>
    ''' After load, any change to this check box prepares the data again.
    ''' </summary>
    Private Sub ChbAlwaysAll_CheckStateChanged(sender As Object, e As EventArgs) Handles ChbAlwaysAll.CheckStateChanged
        If formIsLoaded Then
            PrepareData()
        End If
    End Sub

    ''' <summary>
    ''' The three ID combo boxes share a base name ending in 1 to 3; the last character gives this
    ''' box's position. Input is cut to five characters, and every box after this one gets the
    ''' shared list minus this box's text, and its text is cleared.
    ''' </summary>
    Private Sub CbIdFrom_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim cIdFrom = CType(sender, ComboBox)
            Dim nameWithoutNumber As String = cIdFrom.Name.Remove(cIdFrom.Name.Length - 1)
            Dim number As Integer = CInt(cIdFrom.Name.Substring(cIdFrom.Name.Length - 1))
            cIdFrom.Text = Strings.Left(cIdFrom.Text, 5)
            If cIdFrom.DataSource IsNot Nothing Then
                Dim finalData As List(Of String) = CType(cIdFrom.DataSource, IEnumerable).OfType(Of String).ToList
                ' Trace for box 1: box 2 shows if box 1 has text and is cleared, then box 3 is
                ' hidden because box 2 is now empty. For box 3 the loop doesn't run.
                For i = number To 2
                    Dim c2 As ComboBox = CType(TlpQdas.Controls(nameWithoutNumber & CStr(i + 1)), ComboBox)
                    Dim c1 As ComboBox
                    If i > 1 Then
                        c1 = CType(TlpQdas.Controls(nameWithoutNumber & CStr(i)), ComboBox)
                    Else
                        c1 = cIdFrom
                    End If
                    c2.Visible = c1.Text.Length > 0
                    ' Detached so clearing the following box's text doesn't re-enter this handler.
                    RemoveHandler c2.TextChanged, AddressOf CbIdFrom_TextChanged
                    c2.DataSource = finalData.Where(Function(item) item <> cIdFrom.Text).ToList
                    c2.Text = ""
                    AddHandler c2.TextChanged, AddressOf CbIdFrom_TextChanged
                Next
            End If

            If formIsLoaded Then
                Dim ll As New List(Of String)
                For i = 1 To 3
                    cIdFrom = CType(TlpQdas.Controls(nameWithoutNumber & CStr(i)), ComboBox)
                    ' Only entries of exactly five characters are kept, uppercased; shorter ones
                    ' are stored as empty strings.
                    ll.Add(If(cIdFrom.Text.Length = 5, cIdFrom.Text.ToUpper, "").ToString)
                Next
                ' Settings are saved and the display ID is recalculated only when the three
                ' entries actually change.
                If Not AppSettings.QDAS.QdasIdFrom.SequenceEqual(ll) Then
                    AppSettings.QDAS.QdasIdFrom = ll
                    CalculateDisplayId()
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "CbIdFrom_TextChanged", MessageBoxIcon.Hand)
        End Try

    End Sub

    Private Sub GetCollapsing()
        Try
            ' Stores the current height of every settings row, truncated to Integer, for later use
            ' in collapsing and expanding. A row of a group collapsed when Reset calls this again
            ' has height 0 and keeps the height stored before.
            Dim cachedRows As List(Of Integer) = SettingsRowsSize
            SettingsRowsSize = New List(Of Integer)

            For i As Integer = 0 To TlpSettings.RowCount - 1
                SettingsRowsSize.Add(If(TlpSettings.RowStyles(i).Height = 0 AndAlso cachedRows?.Count > i, cachedRows(i), CInt(TlpSettings.RowStyles(i).Height)))
            Next

            ' A saved collapsed flag shows "⌄" and an expanded section shows "⌃".
            BtPcd.Text = If(My.Settings.CollapsPcdMenu, "⌄", "⌃")
            BtQdas.Text = If(My.Settings.CollapsQdasMenu, "⌄", "⌃")
            BtAscii.Text = If(My.Settings.CollapsAsciiMenu, "⌄", "⌃")
            BtExcel.Text = If(My.Settings.CollapsExcelMenu, "⌄", "⌃")
            BtGeneral.Text = If(My.Settings.CollapsGeneralMenu, "⌄", "⌃")
            BtAdvanced.Text = If(My.Settings.CollapsAdvancedMenu, "⌄", "⌃")
            Dim expandMenu As String = LangString("ToolTip1_ExpandMenu", False)
            Dim collapsMenu As String = LangString("ToolTip1_CollapsMenu", False)
            For Each b As Button In {BtGeneral, BtPcd, BtQdas, BtAdvanced, BtAscii, BtExcel}
                ' Each tooltip is derived from the button's arrow, so the arrow text is what marks
                ' the section state.
                ToolTip1.SetToolTip(b, If(b.Text.Equals("⌃"), collapsMenu, expandMenu))
            Next
        Catch ex As Exception
            ex.WriteErrorMessage(True, "GetCollapsing", MessageBoxIcon.Hand)
        End Try
    End Sub

End Class
