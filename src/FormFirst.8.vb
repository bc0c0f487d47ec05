Option Explicit On

Imports System.ComponentModel
Imports System.Text
Imports VelviLin.CustControl
Imports VelviLin.Excel_BaseDefinitions
Imports VelviLin.JsonHandling.Conversion


Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form


#Region " "


#End Region


    ''' <summary>
    ''' When the current cell moves into the first column, this starts editing, writes a 1-based row
    ''' number into the row header, drops down the combo editor and widens the row headers if
    ''' needed. For example, row index 9 gets the header "10" and the header width becomes at least
    ''' the text width plus 35 pixels; the width only ever grows.
    ''' </summary>
    Private Sub DgvAsciiValues_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DgvAsciiValues.CurrentCellChanged
        Try
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)
            ' An item added for the new row and left with no pick goes again once its row is left.
            Dim values = AsciiReport?.OutputValues?.AscValue
            Dim unpicked = values?.Where(Function(v, i) String.IsNullOrEmpty(v.ID) AndAlso i <> dgv.CurrentCellAddress.Y).ToList
            unpicked?.ForEach(Sub(v) values.Remove(v))
            ' The null-conditional comparison gives Nothing, not False, when there is no current
            ' cell. The outer If then passes, but the inner HasValue test stops any action.
            Dim isFirstColumn As Boolean? = dgv.CurrentCell?.ColumnIndex = 0
            If Not isFirstColumn.HasValue OrElse isFirstColumn.GetValueOrDefault Then
                If (dgv.CurrentCell?.RowIndex > -1) AndAlso isFirstColumn.HasValue Then
                    dgv.BeginEdit(False)
                    ' Mono's combo editor opens on the list's last position, not the cell's value.
                    CType(dgv.EditingControl, ComboBox).SelectedItem = dgv.CurrentCell.Value
                    Dim rowHeader As String = (dgv.CurrentCell.RowIndex + 1).ToString
                    dgv.Rows(dgv.CurrentCell.RowIndex).HeaderCell.Value = rowHeader
                    ' Assumes the first column edits through a combo box; any other editing
                    ' control makes the cast throw, and the Catch below reports it.
                    DirectCast(dgv.EditingControl, DataGridViewComboBoxEditingControl).DroppedDown = True
                    Dim sz = TextRenderer.MeasureText(rowHeader, dgv.Font)
                    If dgv.RowHeadersWidth < sz.Width + 35 Then dgv.RowHeadersWidth = sz.Width + 35
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, "DgvAsciiValues_CurrentCellChanged", MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Mono keeps the current cell when the grid loses the focus; clearing it leaves the row, so an
    ''' item added for the new row and not picked goes (see above).
    ''' </summary>
    Private Sub DgvAsciiValues_Leave(sender As Object, e As EventArgs) Handles DgvAsciiValues.Leave
        DgvAsciiValues.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' Mono adds the new row's item itself (AddNew) when the current cell enters the new row of a
    ''' grid bound to a list, and its add re-enters the grid without end or cancels the item typed
    ''' there at the next move. Entering the new row of the output-columns or a header-field grid
    ''' adds the item here instead, the new row held back meanwhile, and editing goes on in the
    ''' item's row. CellEnter still names the new row when Mono has already moved the current cell
    ''' to the binding's position.
    ''' </summary>
    Private Sub NewRow_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DgvAsciiValues.CellEnter, DgvAscHeaderTraces.CellEnter, DgvXlHeaderTraces.CellEnter
        Try
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)
            If e.RowIndex <> dgv.NewRowIndex Then Exit Sub
            dgv.CurrentCell = Nothing
            dgv.AllowUserToAddRows = False
            With dgv.BindingContext(dgv.DataSource)
                .AddNew()
                .EndCurrentEdit()
            End With
            dgv.AllowUserToAddRows = True
            dgv.CurrentCell = dgv(e.ColumnIndex, dgv.NewRowIndex - 1)
            ' Mono raises no RowsAdded for the item's row or the new row.
            SetTlpCellHeight(dgv)
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(NewRow_CellEnter), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Like the two handlers below, this skips the preview while formIsLoaded is still False, so
    ''' filling the controls during loading does not rebuild the label.
    ''' </summary>
    Private Sub CbAsciFileExtension_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CbAsciFileExtension.SelectedValueChanged
        If formIsLoaded Then UpdateLblOutputFileExample()
    End Sub

    Private Sub CbOutputFileSeparator_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CbOutputFileSeparator.SelectedIndexChanged
        ' Mono's drop-down list raises no TextChanged for a pick, so its Text binding is written here.
        CbOutputFileSeparator.DataBindings("Text")?.WriteValue()
        If formIsLoaded Then UpdateLblOutputFileExample()
    End Sub

    Private Sub ChbUseOutputFileCounter_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChbUseOutputFileCounter.CheckStateChanged
        If formIsLoaded Then UpdateLblOutputFileExample()
    End Sub

    ''' <summary>
    ''' Builds the example output file name shown in LblOutputFileNameExample from the saved name
    ''' parts, separator, counter flag and extension. Each part is mapped to its display text
    ''' through the output-name combo boxes, and the date part is replaced by the current date
    ''' example. For instance, parts A and B with no mapping, separator "-" and the counter on join
    ''' to "A-B-0001"; that string then goes through CleanFilename and gets the extension appended.
    ''' </summary>
    Private Sub UpdateLblOutputFileExample()
        Try
            If AsciiReport IsNot Nothing Then
                Dim resName As String = Nothing
                With LblOutputFileNameExample
                    Dim str As String = AsciiReport.OutputFile.Separator
                    Const resFlag As String = "CbAscOutputFileNameItem"
                    resName = "CbAscOutputFileNameItem3"

                    Dim resMgr As New Resources.ResourceManager(GetType(FormFirst))
                    Dim cbOutputFileName As ComboBox() = TlpAsciiOutputFile.Controls.OfType(Of ComboBox).ToArray
                    ' The label is first reset to the localized prefix alone, so it still shows
                    ' something sensible if the joined result turns out blank.
                    Dim sValue As String = CStr(resMgr.GetObject("LblOutputFileNameExample.Text", Globalization.CultureInfo.GetCultureInfo(UICultureName)))
                    .Text = sValue
                    ' Read with the invariant culture, so it matches the stored key of the
                    ' date-part item whatever the UI language.
                    Dim sFunc As String = My.Resources.ResourceManager.GetString(resName, Globalization.CultureInfo.InvariantCulture)

                    Dim outputFileNameItems As List(Of String) = AsciiReport.OutputFile.Name.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList

                    Dim dataSource As Dictionary(Of String, String) = OutputFileNameDataSource(cbOutputFileName, resFlag)

                    ' Entries with empty keys are dropped before the lookup dictionary is built.
                    Dim dict = dataSource.Where(Function(x) Not String.IsNullOrEmpty(x.Key)).ToDictionary(Of String, String)(Function(k) k.Key, Function(v) v.Value)
                    For c = 0 To outputFileNameItems.Count - 1
                        Dim vv = outputFileNameItems(c)
                        ' When no key matches, FirstOrDefault returns the default pair, whose Key
                        ' and Value are Nothing.
                        Dim ff = dict.FirstOrDefault(Function(x) x.Key?.Equals(vv))
                        ' The null-conditional Equals yields Nothing for an unmatched part;
                        ' "OrElse False" turns that into False, so such parts take the Else
                        ' branch.
                        If ff.Key?.Equals(sFunc) OrElse False Then
                            ' Replacing the whole non-empty string with itself as the search text
                            ' swaps in the date example, the text CbDateFormat_TextChanged sets
                            ' from the chosen format.
                            outputFileNameItems(c) = vv.Replace(vv, LbDateFormatExample.Text)
                        Else
                            ' Parts with no dictionary entry keep their own text.
                            outputFileNameItems(c) = vv.Replace(vv, If(ff.Value, vv))
                        End If
                    Next


                    ' With no parts at all, the preview falls back to a fixed name, so it never
                    ' shows only the extension.
                    If outputFileNameItems.Count <= 0 Then outputFileNameItems.Add("NameLess")
                    If AsciiReport.OutputFile.UseCounter Then outputFileNameItems.Add("0001")

                    ' Blank parts are dropped before joining, so no doubled separators appear.
                    Dim result As String = String.Join(str, outputFileNameItems.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))

                    If Not String.IsNullOrWhiteSpace(result) Then
                        result = CleanFilename(result, "_") & AsciiReport.OutputFile.FileExtension
                        .Text = $"{sValue}   {result}"
                    End If
                End With
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(UpdateLblOutputFileExample), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the rows of the general trace grid with the key/value pairs given. Passing Nothing,
    ''' as ChangeXlDesign does, just empties the grid; the selection is then cleared so no row looks
    ''' chosen.
    ''' </summary>
    Private Sub FillGeneralExcelTraces(ByVal source As Dictionary(Of String, String))
        Try
            With DgvXlGeneralTraces
                .Rows.Clear()
                If source IsNot Nothing Then
                    For Each traceField In source
                        .Rows.Add(traceField.Key, traceField.Value)
                    Next
                End If
                .ClearSelection()
                .CurrentCell = Nothing
            End With
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(FillGeneralExcelTraces), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation with No as the default button and continues only on Yes. It then
    ''' reloads AppSettings through JsonHandling.GetAppSettings and lets LoadSettings push the
    ''' values back into the controls. The new TopMost form used as owner keeps the message box in
    ''' front.
    ''' </summary>
    Private Sub BtResetSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtResetSettings.Click
        Try
            Const resFlag As String = "Msg_ResetSettings"
            Dim msg As String = LangString(resFlag, False)
            Dim dgResult As DialogResult = ShowOnTop(msg, FormTitle(True), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If dgResult = DialogResult.Yes Then
                AppSettings = JsonHandling.GetAppSettings(SettingsFile, True, 0)
                LoadSettings()
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(BtResetSettings_Click), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Tracks the selected file in ListIndex; passing is True when the selection differs from the
    ''' last stored index. PrepareData runs only when dimensions exist and either the selection
    ''' changed or there is just one file, so picking the same file again among several does not
    ''' reload. With one item or no selection the box uses Simple style, which hides the drop-down.
    ''' </summary>
    Private Sub CbFileName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CbFileName.SelectedIndexChanged
        Try
            Dim cbFile As ComboBox = DirectCast(sender, ComboBox)
            Dim passing As Boolean = (cbFile.SelectedIndex <> ListIndex)
            ListIndex = cbFile.SelectedIndex
            If ListIndex > -1 Then
                ' The part header boxes show the current part of the list the file box is bound to.
                Dim parts As Object = cbFile.DataBindings("SelectedItem")?.DataSource
                If parts IsNot Nothing Then cbFile.BindingContext(parts).Position = ListIndex
                cbFile.DropDownStyle = If(cbFile.Items.Count > 1, ComboBoxStyle.DropDown, ComboBoxStyle.Simple)
                If AllDimensions IsNot Nothing AndAlso AllDimensions.Count > 0 AndAlso (passing OrElse cbFile.Items.Count = 1) Then
                    PrepareData()
                End If
            Else
                cbFile.DropDownStyle = ComboBoxStyle.Simple
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(CbFileName_SelectedIndexChanged), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' MouseDown runs ChangeXlDesign on every click, even when this option is already checked.
    ''' </summary>
    Private Sub RbDimInRows_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles RbDimInRows.MouseDown
        ChangeXlDesign(XlDirection.Row)
    End Sub

    Private Sub RbDimInColumns_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles RbDimInColumns.MouseDown
        ChangeXlDesign(XlDirection.Column)
    End Sub

    ''' <summary>
    ''' Rebuilds the Excel report layout for the chosen direction. When the config box holds more
    ''' than three characters (more than the "..." placeholder set in FillDgvReportData), the user
    ''' must confirm, and any answer but Yes leaves everything unchanged. FillDgvReportData is then
    ''' called without a path, so the config path display and the saved ExcelConfigFile go back to
    ''' "...".
    ''' </summary>
    Private Sub ChangeXlDesign(ByVal reportFormat As XlDirection)
        If TbXlConfigFile.Text.Length > 3 Then
            Const resFlag As String = "Msg_SwitchDesign"
            Dim msg As String = LangString(resFlag, False)
            Dim dgResult As DialogResult = ShowOnTop(msg, FormTitle(True), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If dgResult <> DialogResult.Yes Then Exit Sub
        End If

        CreateEmptyReportData(reportFormat)
        fromUserChanged = True

        FillGeneralExcelTraces(Nothing)
        ShowHideXlPartRows()
        FillDgvReportData()
        DgvReportData.Select()
    End Sub

    ''' <summary>
    ''' Binds ExcelReport.Report to the grid after normalizing every entry: the name comes from its
    ''' index, the description from DescriptXlReportDesign, index 7 is always in use, and Nothing in
    ''' Column or Row becomes empty. It needs at least as many report entries as there are
    ''' descriptions, and at least 23 rows for the rows it hides. Without a path to an existing
    ''' file, the config path display and setting are reset to "...".
    ''' </summary>
    Private Sub FillDgvReportData(Optional ByVal xlConfigFile As String = "")
        Try
            UpdatingOff(DgvReportData, True)

            If ExcelReport.Report.Count <= 0 Then CreateEmptyReportData(XlDirection.Row)
            Dim keys() As String = DescriptXlReportDesign.Values.ToArray
            For r = 0 To keys.Length - 1
                Dim report = ExcelReport.Report(r)
                ' Casting the index to XlPropName ties the enum order to the order of the
                ' description values.
                report.Name = CType(r, XlPropName)
                report.Description = keys(r)
                If r = 7 Then report.Use = True
                If report.Column Is Nothing Then report.Column = String.Empty
                If report.Row Is Nothing Then report.Row = String.Empty
            Next

            ' The design combo is resynced only when it differs from the report, so setting it
            ' does not re-run its selection logic without need.
            If GetSelectedXlDesignType(CbXlDesignType) <> ExcelReport.DesignType Then
                SetXlDesignType()
            End If

            With DgvReportData
                ' Clearing DataSource first forces the grid to rebuild its rows and columns even
                ' when the same list object is bound again.
                .DataSource = Nothing
                .DataSource = ExcelReport.Report

                Select Case ExcelReport.ReportFormat
                    Case XlDirection.Row
                        ' The radio handler is detached while Checked is set from code, so the
                        ' bound report does not trigger its own change logic.
                        RemoveHandler RbDimInRows.CheckedChanged, AddressOf RbDimInRows_CheckedChanged
                        RbDimInRows.Checked = True
                        AddHandler RbDimInRows.CheckedChanged, AddressOf RbDimInRows_CheckedChanged
                        .Item(0, 0).Selected = True

                    Case XlDirection.Column
                        RemoveHandler RbDimInColumns.CheckedChanged, AddressOf RbDimInColumns_CheckedChanged
                        RbDimInColumns.Checked = True
                        AddHandler RbDimInColumns.CheckedChanged, AddressOf RbDimInColumns_CheckedChanged
                        .Item(0, 0).Selected = True
                End Select

                ' Design 1 hides rows 16, 17, 21 and 22, and design 2 hides only rows 21 and 22.
                ' Row indexes follow the report order set above.
                If ExcelReport.DesignType = XlDesignType.XlDesign1 Then
                    For Each indx In {16, 17, 21, 22}
                        .Rows(indx).Visible = False
                    Next

                ElseIf ExcelReport.DesignType = XlDesignType.XlDesign2 Then
                    For Each indx In {21, 22}
                        .Rows(indx).Visible = False
                    Next
                End If

                .ClearSelection()
                .CurrentCell = Nothing
                DgvCellsReadOnly(DgvReportData)
            End With
            ' With the default empty argument, File.Exists is False, so calls without a path
            ' always clear the stored config file.
            If IO.File.Exists(xlConfigFile) Then
                TbXlConfigFile.Text = xlConfigFile
            Else
                TbXlConfigFile.Text = "..."
                AppSettings.EXCEL.ExcelConfigFile = "..."
            End If


            FillXlHeaderTraces()
            fromUserChanged = False

            UpdatingOff(DgvReportData, False)
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(FillDgvReportData), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the design combo item whose key, parsed as an XlDesignType name, has the same
    ''' numeric value as ExcelReport.DesignType. A key that is not an enum name throws and is
    ''' reported, and if nothing matches the first item is chosen.
    ''' </summary>
    Private Sub SetXlDesignType()
        Try
            If ExcelReport IsNot Nothing Then
                With CbXlDesignType
                    For Each item In .Items
                        Dim dictEntry = DirectCast(item, KeyValuePair(Of String, String))
                        If CInt([Enum].Parse(GetType(XlDesignType), dictEntry.Key)) = CInt(ExcelReport.DesignType) Then
                            .SelectedItem = item
                            Exit For
                        End If
                    Next
                    If .SelectedIndex = -1 Then .SelectedIndex = 0
                End With
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(SetXlDesignType), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Forces UseExcelInterop off only when Options.Xls.Installed is False. If Options or Xls is
    ''' Nothing, the nullable condition evaluates to Nothing and the body is skipped. The checkbox
    ''' state itself is not read here.
    ''' </summary>
    Private Sub ChbExcelInterop_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChbExcelInterop.CheckStateChanged
        Try
            If ExcelReport IsNot Nothing Then
                If Not Options?.Xls?.Installed Then ExcelReport.UseExcelInterop = False
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(ChbExcelInterop_CheckStateChanged), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the Excel header trace list; if the report or its trace fields are Nothing, the grid
    ''' is bound to Nothing and shows no rows.
    ''' </summary>
    Private Sub FillXlHeaderTraces()
        Try
            With DgvXlHeaderTraces
                .DataSource = ExcelReport?.TraceFields?.HeaderTraceFields
                .ClearSelection()
                .CurrentCell = Nothing
            End With
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(FillXlHeaderTraces), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The current-cell handler is detached while the data source changes, so the binding does not
    ''' open the combo editor or renumber row headers.
    ''' </summary>
    Private Sub FillDgvAscii()
        Try
            With DgvAsciiValues
                RemoveHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
                .DataSource = AsciiReport.OutputValues?.AscValue
                AddHandler DgvAsciiValues.CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
                .ClearSelection()
                .CurrentCell = Nothing
            End With
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(FillDgvAscii), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces ExcelReport with a new design object that has one unused, empty entry per
    ''' description, only entry 7 marked in use, the given direction and the design type from the
    ''' combo. SetXlDataBindings then rebinds the controls to the new object.
    ''' </summary>
    Private Sub CreateEmptyReportData(Optional ByVal repFormat As XlDirection = XlDirection.Row)
        Try
            Dim keys As List(Of String) = DescriptXlReportDesign.Values.ToList
            Dim xlDsnTp As XlDesignType = GetSelectedXlDesignType(CbXlDesignType)
            ExcelReport = New ExcelDesign With {
                .ReportFormat = repFormat,
                .DesignType = xlDsnTp,
                .Report = New BindingList(Of Excel_Report)
            }

            For i = 0 To keys.Count - 1
                ExcelReport.Report.Add(New Excel_Report With {
                    .Name = CType(i, XlPropName),
                    .Description = keys(i),
                    .Use = False,
                    .Column = String.Empty,
                    .Row = String.Empty
                })
            Next

            ExcelReport.Report.Item(7).Use = True

            SetXlDataBindings()
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(CreateEmptyReportData), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' For columns after index 1 that are read-only, this paints the cell normally and then draws a
    ''' red diagonal from bottom-left to top-right. Handled stops the default painting. Header rows
    ''' (index below 0) are left alone.
    ''' </summary>
    Private Sub DgvReportData_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles DgvReportData.CellPainting
        Try
            If e.RowIndex < 0 Then Exit Sub
            If e.ColumnIndex > 1 Then
                If DgvReportData.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly Then
                    e.Paint(e.CellBounds, e.PaintParts)
                    Using redPen As New Pen(Color.Red, 1)
                        e.Graphics.DrawLine(redPen, New Point(e.CellBounds.Left, e.CellBounds.Bottom), New Point(e.CellBounds.Right, e.CellBounds.Top))
                    End Using
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(DgvReportData_CellPainting), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Trims one non-alphanumeric character from each end of the edited value, but keeps a trailing
    ''' "*". For example, "#Sheet1-" becomes "Sheet1-" and then "Sheet1", while "Sheet1*" stays
    ''' unchanged. Only one character per end is removed per edit, so "--A" becomes "-A". The grid's
    ''' current cell is used, not the indexes in the event arguments.
    ''' </summary>
    Private Sub DgvReportData_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DgvReportData.CellEndEdit
        Try
            Dim dgvCell As DataGridViewCell = DgvReportData.CurrentCell
            Dim shName As String = dgvCell.FormattedValue.ToString
            If Not String.IsNullOrEmpty(shName) Then
                Dim pp1 As Boolean = Char.IsLetterOrDigit(shName.First)
                Dim pp2 As Boolean = Char.IsLetterOrDigit(shName.Last)
                If Not pp1 Then
                    dgvCell.Value = shName.Substring(1)
                    shName = dgvCell.FormattedValue.ToString
                End If
                If Not pp2 AndAlso shName.Length > 0 AndAlso Not shName.EndsWith("*") Then
                    If CInt(ExcelReport.DesignType) <> 0 AndAlso shName.EndsWith("*") Then Exit Sub
                    dgvCell.Value = shName.Substring(0, shName.Length - 1)
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(DgvReportData_CellEndEdit), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Captured before the drop-down changes the selection, so the index-changed handler knows the
    ''' previous language.
    ''' </summary>
    Private Sub CbLanguage_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles CbLanguage.MouseDown
        curLanguageIndex = CbLanguage.SelectedIndex
    End Sub

    ''' <summary>
    ''' Acts only when the index really differs from the one recorded at mouse down. On Yes, it
    ''' switches language, saves the language name and index, rewrites the ASCII combo items, saves
    ''' the settings and restarts. On No it restores the old index; that change re-enters this
    ''' handler, which then finds no difference and does nothing.
    ''' </summary>
    Private Sub CbLanguage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CbLanguage.SelectedIndexChanged
        Try
            Dim cbSender As ComboBox = DirectCast(sender, ComboBox)
            If cbSender.SelectedIndex <> curLanguageIndex Then
                Dim resName As String = ("CbLanguage.Items")
                Const resFlag As String = "Msg_ChangeLanguage"

                Dim msg As String = LangString(resFlag, False)
                Dim dgResult As DialogResult = ShowOnTop(msg, FormTitle(True), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If dgResult = DialogResult.Yes Then
                    ChangeLanguage(cbSender.SelectedIndex)

                    ' Index 0 uses the unsuffixed resource key; for example, index 2 reads
                    ' "CbLanguage.Items2".
                    If cbSender.SelectedIndex <> 0 Then resName &= CStr(cbSender.SelectedIndex)
                    Dim resMgr As New Resources.ResourceManager(GetType(FormFirst))
                    AppSettings.General.Language = CStr(resMgr.GetObject(resName, Globalization.CultureInfo.InvariantCulture))
                    My.Settings.UILanguage = cbSender.SelectedIndex

                    RewriteAsciiCbItems(DgvAsciiValues)

                    SaveSettingsBeforeClose()
                    Application.Restart()
                Else
                    CbLanguage.SelectedIndex = curLanguageIndex
                End If
            End If
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(CbLanguage_SelectedIndexChanged), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every text change, even during loading, because it has no formIsLoaded check. It
    ''' stores the format, builds the date example from the current time and refreshes both
    ''' file-name previews. The example label must be set first, because UpdateLblOutputFileExample
    ''' copies its text into the date part.
    ''' </summary>
    Private Sub CbDateFormat_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CbDateFormat.TextChanged
        Dim cbDate As ComboBox = DirectCast(sender, ComboBox)
        AppSettings.General.DateFormat = cbDate.Text
        LbDateFormatExample.Text = GetDateFormat(Now)
        UpdateLblOutputFileExample()
        UpdateLbXlOutputFileExample()
        cbDate.Refresh()
    End Sub

    Private Sub DgvAscHeaderTraces_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DgvAscHeaderTraces.CellEndEdit
        AscHeaderTraces_CellEndEdit(CType(sender, DataGridView))
    End Sub

    ''' <summary>
    ''' Rebuilds the ASCII header trace list from the grid rows after each edit, and the result
    ''' replaces AsciiReport's list before DgvHeader is refilled. Rows with a blank name are
    ''' skipped, and later duplicates are ignored, so the first occurrence wins. Names are compared
    ''' case-insensitively for QUINDOS imports and case-sensitively otherwise. Items are added to
    ''' the list a new TraceFields provides, so that list must exist.
    ''' </summary>
    Private Sub AscHeaderTraces_CellEndEdit(ByVal dgv As DataGridView)
        Try

            Dim hTrace As New TraceFields
            For Each r As DataGridViewRow In dgv.Rows
                ' The formatted value is checked before Value.ToString, so rows without a name,
                ' such as the new-row placeholder, are skipped first.
                If String.IsNullOrWhiteSpace(r.Cells(0)?.FormattedValue.ToString) Then Continue For
                Dim fValue = r.Cells(0).Value.ToString
                If String.IsNullOrWhiteSpace(fValue) Then Continue For
                Dim alreadyExist As Boolean = If(AppSettings.Import = ImportType.QUINDOS,
                                                 hTrace.eg?.Any(Function(x) x.Name.Equals(fValue,
                                                                                                         StringComparison.OrdinalIgnoreCase)),
                                                 hTrace.eg?.Any(Function(x) x.Name.Equals(fValue)))
                If alreadyExist Then Continue For
                hTrace.eg.Add(New Asc_Header With {.Name = fValue, .Description = r.Cells(1).FormattedValue?.ToString})
            Next

            AsciiReport.HeaderTraceFields.eg = hTrace.eg

            FillHeaderTraces(DgvHeader)

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(AscHeaderTraces_CellEndEdit), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the edited grid on to XlHeaderTraces_CellEndEdit, mirroring the ASCII handler above.
    ''' </summary>
    Private Sub DgvXlHeaderTraces_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DgvXlHeaderTraces.CellEndEdit
        XlHeaderTraces_CellEndEdit(CType(sender, DataGridView))
    End Sub


End Class
