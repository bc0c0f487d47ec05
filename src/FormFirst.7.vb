Imports VelviLin.Mdl_Declarations
Imports VelviLin.Mdl_Extensions
Imports VelviLin.Mdl_FileOperations

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

#Region "VARIABLES"

    'Settings

    'Search


#End Region

#Region "PICTUREBOXES CLICKED"

    ''' <summary>
    ''' Only a left click starts the import. The import type is set before the dialog opens, and the
    ''' dialog starts in the last Q-DAS folder with a filter for .dfq and .dfd files.
    ''' </summary>
    Private Sub PboxImportQdas_MouseDown(sender As Object, e As MouseEventArgs) Handles PbImportQdas.MouseDown
        If e.Button = MouseButtons.Left Then
            AppSettings.Import = ImportType.QDAS
            Dim c = CType(sender, PictureBox)
            DlgOpenFile(c, My.Settings.LastPathQdas, "Q-DAS files (*.dfq;*.dfd)|*.dfq;*.dfd", ".dfq")
        End If
    End Sub

    ''' <summary>
    ''' Nothing happens unless at least one dimension list is loaded. With a single list,
    ''' ExportAscii(False) runs at once. With several lists, holding Ctrl calls ExportAscii(True),
    ''' and otherwise the clicked control is handed to SetExportContext.
    ''' </summary>
    Private Sub PboxExportAscii_MouseDown(sender As Object, e As MouseEventArgs) Handles PbExportAscii.MouseDown
        Dim b = True
        If e.Button = MouseButtons.Left Then
            If AllDimensions?.Count > 0 Then
                AppSettings.Export = ExportType.ASCII
                If AllDimensions.Count > 1 Then
                    Select Case My.Computer.Keyboard.CtrlKeyDown
                        ' b is True, so this case matches only while Ctrl is held down.
                        Case b
                            ExportAscii(True)
                        Case Else
                            SetExportContext(sender)
                    End Select
                Else
                    ExportAscii(False)
                End If
            End If
        End If
    End Sub

    Private Sub PboxExportExcel_MouseDown(sender As Object, e As MouseEventArgs) Handles PbExportExcel.MouseDown

        Dim b = True

        Try

            If e.Button = MouseButtons.Left Then

                If AllDimensions?.Count > 0 Then

                    ' The home page is brought to the front before any report work, so status
                    ' messages appear where the user is looking.
                    ShowPage(SplitContHome)

                    Dim infoMsg As String

                    ' Only the Row and Column layouts can produce a report. Any other
                    ' ReportFormat value is treated as a missing configuration and is reported
                    ' both in the status bar and in an error box.
                    Select Case ExcelReport.ReportFormat
                        Case XlDirection.Row, XlDirection.Column
                            AppSettings.Export = ExportType.EXCEL

                            If AllDimensions.Count > 1 Then
                                Select Case My.Computer.Keyboard.CtrlKeyDown
                                    Case b
                                        UseExcelFile(True)
                                    Case Else
                                        SetExportContext(sender)
                                End Select
                            Else
                                ' With a single dimension list, the report is written only if at
                                ' least one characteristic in UsedCharList is marked Selected.
                                ' Otherwise the status bar shows a not-selected message.
                                If UsedCharList.Where(Function(x) x.Selected).ToArray.Length > 0 Then UseExcelFile(False) Else infoMsg = LangString("Status_NotSelected", False) : UpdateStatusLabel(infoMsg, StatusFirst, True)
                            End If
                        Case Else
                            infoMsg = LangString("Status_MissingConfig", False) : UpdateStatusLabel(infoMsg, StatusFirst, True)
                            infoMsg = LangString("Msg_MissingConfig", False)

                            ' A new TopMost form is used as the owner so the error box opens above
                            ' other windows.
                            ShowOnTop(infoMsg, FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Select

                End If

            End If

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(PboxExportExcel_MouseDown), MessageBoxIcon.Error)
        End Try

    End Sub


    ''' <summary>
    ''' One handler serves both icons. It passes the status label text to OpenTarget, along with
    ''' whether the file icon (not the folder icon) was clicked.
    ''' </summary>
    Private Sub OpenTarget_Click(sender As Object, e As EventArgs) Handles PbOpenFolder.Click, PbOpenFile.Click
        Dim c = CType(sender, PictureBox)
        OpenTarget(StatusFirst.Text, c Is PbOpenFile)
    End Sub

    Private Sub PboxSettings_Click(sender As Object, e As EventArgs) Handles PbSettings.Click
        ' The settings page is built only when it is not already showing, so repeated clicks do
        ' not reload it.
        If Not SplitContSettings.Visible Then SettingsPage()
    End Sub

    Private Sub PboxInfo_Click(sender As Object, e As EventArgs) Handles PbInfo.Click
        If Not SplitContInfo.Visible Then InfoPage()
    End Sub

#End Region

#Region "SetVisibility"

    ''' <summary>
    ''' Shows exactly one of the SplitContainers hosted in SplitContBase.Panel2 and hides all the
    ''' others. Every control in that panel must be a SplitContainer, or the loop cast fails.
    ''' </summary>
    Public Sub ShowPage(sc As SplitContainer)

        Try

            ' Acts when the requested page is hidden. Until formIsLoaded is set, it acts on every
            ' call, even for a page already visible.
            If Not sc.Visible Or Not formIsLoaded Then

                With DgvAsciiValues
                    ' An open combo drop-down in the ASCII grid is closed before the grid might be
                    ' hidden.
                    If .IsCurrentCellInEditMode Then CType(.EditingControl, DataGridViewComboBoxEditingControl).DroppedDown = False
                    ' The CurrentCellChanged handler is detached while pages change visibility, so
                    ' cell changes caused by hiding or showing do not run it. It is attached again
                    ' below, keeping exactly one subscription.
                    RemoveHandler .CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
                End With

                For Each c As SplitContainer In SplitContBase.Panel2.Controls
                    If c Is sc Then
                        c.Show()
                    Else
                        c.Hide()
                    End If
                Next

                With DgvAsciiValues
                    AddHandler .CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
                End With

            End If

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(ShowPage), MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

#Region "SETTINGS PAGE"

    ''' <summary>
    ''' The order matters here. Data is loaded first, then Excel part rows are shown or hidden, then
    ''' the page is made visible. Only after that is formIsLoaded set, which also enables border
    ''' recoloring in the status filter.
    ''' </summary>
    Private Sub SettingsPage()
        LoadSettingsPage()
        ShowHideXlPartRows()
        ShowPage(SplitContSettings)
        formIsLoaded = True
    End Sub

    Private Sub LoadSettingsPage()

        Try

            If settingsPageLoaded Then

                ' On later visits, the settings grids keep their data and lose only their
                ' selection and current cell.
                For Each dgv As DataGridView In TlpSettings.Controls.Cast(Of Object).Where(Function(d) TypeOf d Is DataGridView).Select(Function(d) d)
                    dgv.ClearSelection()
                    dgv.CurrentCell = Nothing
                Next

            Else

                ' The first time, combo boxes CbIdFrom1 to CbIdFrom3 are filled from QdasIdFrom
                ' entries 0 to 2, and the ASCII configuration is loaded.
                For i As Integer = 1 To 3
                    CType(TlpQdas.Controls("CbIdFrom" & i), ComboBox).Text = AppSettings.QDAS.QdasIdFrom(i - 1)
                Next

                LoadAsciiConfig(AppSettings?.ASCII?.AsciiConfigFile, False)

            End If

            ' Excel trace lists and output-name examples are refreshed on every visit, not only
            ' the first.
            FillGeneralExcelTraces(XlTFSource)
            FillXlHeaderTraces()

            UpdateLblOutputFileExample()
            UpdateLbXlOutputFileExample()

            settingsPageLoaded = True

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(LoadSettingsPage), MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

#Region "AMPEL"

    ''' <summary>
    ''' Toggles a status filter picture box and turns the set of bordered boxes into
    ''' AppSettings.General.QuantityIndex. The characteristics are then refiltered.
    ''' </summary>
    Private Sub PbAmpel_Click(sender As Object, e As EventArgs) Handles PbCrit.Click, PbGood.Click, PbOOT.Click, PbInvalid.Click, PbAll.Click

        Dim isAll As Boolean
        Dim quantity As List(Of String)

        Try
            Dim p = CType(sender, PictureBox)

            p.BorderStyle = If(p.BorderStyle = BorderStyle.Fixed3D, BorderStyle.None, BorderStyle.Fixed3D)
            Dim borderedQty = PanAmpel.Controls.OfType(Of PictureBox).ToList

            ' A box tagged "0" acts as the "all" option and clears every other border. Clicking
            ' any other box removes the border from PbAll instead.
            If p.Tag.ToString = "0" Then

                For Each ctl As PictureBox In borderedQty
                    If ctl.Tag.ToString <> "0" Then ctl.BorderStyle = BorderStyle.None
                Next

            Else
                PbAll.BorderStyle = BorderStyle.None

            End If


            ' When more than three boxes would be bordered, the clicked box is reset and isAll is
            ' set. This leads to a plain repaint rather than a new filter.
            If borderedQty.Where(Function(x) x.BorderStyle = BorderStyle.Fixed3D).ToArray.Length > 3 Then
                p.BorderStyle = BorderStyle.None
                isAll = True
            End If

            ' Tags of bordered boxes are sorted from highest to lowest and joined into one number.
            ' For example, bordered tags "1" and "3" give "31", so QuantityIndex is 31, and no
            ' bordered box gives -1. Every tag must be numeric for CInt.
            quantity = borderedQty.Where(Function(c) c.BorderStyle = BorderStyle.Fixed3D).Select(Function(c) CStr(c.Tag)).OrderByDescending(Function(x) CInt(x)).ToList

            AppSettings.General.QuantityIndex = If(quantity.Count > 0, CInt(String.Join("", quantity)), -1)

            If AllDimensions?.Count > 0 Then
                For Each dimension As CharacteristicsList In AllDimensions
                    For Each [char] As Characteristic In dimension.Characteristics
                        ' Each characteristic's Selected flag is recomputed from IsSelected before
                        ' the grid is rebuilt or redrawn.
                        [char].Selected = [char].IsSelected
                    Next
                Next

                ' PrepareData rebuilds the grid data. It is skipped when all characteristics are
                ' always shown or the "all" case was reached, and then the grid is only repainted.
                If Not AppSettings.General.AlwaysAllCharacteristics AndAlso Not isAll Then PrepareData() Else DgvCharacteristics.Refresh()

            End If

            If formIsLoaded Then RecolorAmpelBorder()

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(PbAmpel_Click), MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Pairs picture boxes and custom text boxes by sorting both on Val(Tag), so the i-th text box
    ''' frames the i-th picture box. This needs at least as many text boxes as picture boxes. A
    ''' bordered box gets the theme colour, and an unbordered one gets its own BackColor so the
    ''' frame blends in.
    ''' </summary>
    Private Sub RecolorAmpelBorder()

        Try
            Dim activeBorders = PanAmpel.Controls.OfType(Of PictureBox).OrderBy(Function(x) Val(x.Tag)).ToList
            Dim allTxtBoxes = PanAmpel.Controls.OfType(Of CustControl.CustomTextBox).OrderBy(Function(x) Val(x.Tag)).ToList

            Dim c = If(AppSettings.General.ThemeLight, Color.Gray, Color.AliceBlue)

            For i As Integer = 0 To activeBorders.Count - 1
                allTxtBoxes(i).BorderColor = If(activeBorders(i).BorderStyle = BorderStyle.Fixed3D, c, activeBorders(i).BackColor)
            Next

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(RecolorAmpelBorder), MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

#Region "CHARACTERISTICS GRID"

    Private Sub DgvCharacteristics_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DgvCharacteristics.CellMouseClick

        Try
            ' A RowIndex of -1 means the header was clicked, which has no characteristic to show.
            If e.RowIndex > -1 Then
                Dim dgv As DataGridView = DirectCast(sender, DataGridView)
                dgv.ClearSelection()
                dgv.Rows(e.RowIndex).Selected = True
                ' SelectedCharIndex maps the grid row to the characteristic index that the
                ' properties grid expects.
                Dim charIndex As Integer = SelectedCharIndex(dgv, e.RowIndex)
                FillDgvCharProperties(DgvCharacteristicProperties, charIndex)

            End If

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(DgvCharacteristics_CellMouseClick), MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub DgvCharacteristics_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvCharacteristics.CellContentClick

        Try

            If e.RowIndex > -1 Then
                Dim dgv = CType(sender, DataGridView)
                If TypeOf (dgv(e.ColumnIndex, e.RowIndex)) Is DataGridViewCheckBoxCell Then

                    If UsedDimensions IsNot Nothing AndAlso UsedDimensions(ListIndex).Characteristics.Count > 0 Then
                        Dim c = UsedDimensions(ListIndex).Characteristics.First

                        Dim colSelectedIndex As Integer = dgv.Columns("Selected").Index

                        ' Clicking the "Selected" checkbox moves the selection to the cell on its
                        ' right.
                        If e.ColumnIndex = colSelectedIndex Then dgv(e.ColumnIndex + 1, e.RowIndex).Selected = True

                    End If

                End If
            End If

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(DgvCharacteristics_CellContentClick), MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' KeyDown fires before the grid moves its current row. The properties therefore come from the
    ''' row above or below, which is about to become current. The first and last rows return early
    ''' so the index stays in range.
    ''' </summary>
    Private Sub DgvCharacteristics_KeyDown(sender As Object, e As KeyEventArgs) Handles DgvCharacteristics.KeyDown

        Try
            Dim dgv As DataGridView = CType(sender, DataGridView)

            If dgv.RowCount > 1 Then
                Select Case e.KeyCode
                    Case Keys.Up
                        If dgv.CurrentRow.Index = 0 Then Return
                        Dim charIndex As Integer = SelectedCharIndex(dgv, dgv.CurrentCell.RowIndex - 1)

                        Mdl_DataGrid.FillDgvCharProperties(DgvCharacteristicProperties, charIndex)

                    Case Keys.Down
                        If dgv.CurrentRow.Index = dgv.RowCount - 1 Then Return
                        Dim charIndex As Integer = SelectedCharIndex(dgv, dgv.CurrentCell.RowIndex + 1)

                        Mdl_DataGrid.FillDgvCharProperties(DgvCharacteristicProperties, charIndex)

                End Select
            End If

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(DgvCharacteristics_KeyDown), MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub DgvCharacteristics_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles DgvCharacteristics.RowsAdded
        Dim dgv As DataGridView = CType(sender, DataGridView)
        ' Search is possible only while the grid has rows. The Removed and VisibleChanged handlers
        ' below keep the same rule, and VisibleChanged also requires the grid to be visible.
        TbSearch.Enabled = dgv.RowCount > 0

    End Sub

    Private Sub DgvCharacteristics_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles DgvCharacteristics.RowsRemoved
        Dim dgv As DataGridView = CType(sender, DataGridView)
        TbSearch.Enabled = dgv.RowCount > 0
    End Sub

    Private Sub DgvCharacteristics_VisibleChanged(sender As Object, e As EventArgs) Handles DgvCharacteristics.VisibleChanged
        Dim dgv As DataGridView = CType(sender, DataGridView)
        TbSearch.Enabled = dgv.Visible AndAlso dgv.RowCount > 0
    End Sub

#End Region

#Region "SEARCH"



    Private Sub TbSearch_TextChanged(sender As Object, e As EventArgs) Handles TbSearch.TextChanged
        Dim tb As CustControl.SearchBox = CType(sender, CustControl.SearchBox)
        ' Any edit clears the red "no match" border from the last search.
        tb.BorderColor = searchBoxOriginalBorderColor
    End Sub

    ''' <summary>
    ''' Clears every TextBox text and every picture box border in the status filter panel.
    ''' </summary>
    Private Sub ResetAmpel()
        Try
            For Each ctrl As Control In PanAmpel.Controls
                If TypeOf ctrl Is TextBox Then
                    CType(ctrl, TextBox).Text = Nothing
                ElseIf TypeOf ctrl Is PictureBox Then
                    CType(ctrl, PictureBox).BorderStyle = BorderStyle.None
                End If
            Next

        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(ResetAmpel), MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Finds rows whose cells start with the search text, ignoring case. Each call selects, scrolls
    ''' to and shows the properties of the next row whose FullID has not been shown yet, so repeated
    ''' calls cycle through the matches.
    ''' </summary>
    Public Sub SearchCharacteristic()

        Try

            With TbSearch

                .BorderColor = searchBoxOriginalBorderColor

                If .Text.Length > 0 AndAlso AllDimensions IsNot Nothing Then
                    If AllDimensions(ListIndex).Characteristics?.Count > 0 Then

                        With DgvCharacteristics
                            .ClearSelection()
                            Dim first = AllDimensions(ListIndex).Characteristics(0)

                            Dim fullIdColIndex = .Columns("FullID").Index
                            Dim dimensionNumberColIndex = .Columns("DimNumber").Index
                            ' A row appears once for each matching cell, so one row can occur in
                            ' the query more than once.
                            Dim query = From row As DataGridViewRow In
                                .Rows.Cast(Of DataGridViewRow)()
                                From cell As DataGridViewCell In
                                    row.Cells.Cast(Of DataGridViewCell)
                                Where cell.Value?.ToString.ToLower.StartsWith(TbSearch.Text.ToLower)
                                Select row, cell

                            Dim results As DataGridViewRow() = query.Select(Function(a) a.row).Distinct.ToArray

                            If results.Length > 0 Then
                                ' When results and showedItems have the same count, the cycle
                                ' starts over. For example, with three rows matching once each,
                                ' the fourth call resets the list and shows the first row again.
                                If results.Length = showedItems.Count Then showedItems = New List(Of String)
                                Dim fullIdValue As String
                                Dim dimensionNumber As Integer
                                For Each row As DataGridViewRow In results

                                    Dim dgvCell As DataGridViewCell = row.Cells(fullIdColIndex)
                                    fullIdValue = dgvCell.FormattedValue.ToString
                                    dimensionNumber = CInt(row.Cells(dimensionNumberColIndex).Value)

                                    If Not showedItems.Contains(fullIdValue) Then
                                        row.Selected = True
                                        ' DimNumber is one-based, so 1 is subtracted to get the
                                        ' zero-based characteristic index.
                                        FillDgvCharProperties(DgvCharacteristicProperties, dimensionNumber - 1)
                                        showedItems.Add(fullIdValue)

                                        .FirstDisplayedScrollingRowIndex = dgvCell.RowIndex

                                        Exit For
                                    End If

                                Next
                            Else
                                ' A red border tells the user that nothing matched.
                                TbSearch.BorderColor = Color.Red
                            End If

                        End With
                    End If
                End If

            End With
        Catch ex As Exception
            ex.WriteErrorMessage(True, NameOf(SearchCharacteristic), MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub TbSearch_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TbSearch.KeyPress

        ' Any key except Enter starts a fresh match list, so a changed search term begins at its
        ' first hit. Enter keeps the list so that matches keep cycling.
        If e.KeyChar <> vbCr Then
            showedItems = New List(Of String)
        End If

    End Sub

#End Region

#Region "Batch"

    Private Sub BtBatch_Click(sender As Object, e As EventArgs) Handles BtBatch.Click
        FormBatch.Show()
    End Sub

#End Region

#Region "AsciiTabPage"

    ''' <summary>
    ''' After each cell edit, the ASCII source is rebuilt from the grid so it reflects the new
    ''' value.
    ''' </summary>
    Private Sub DgvAsciiValues_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DgvAsciiValues.CellEndEdit
        RecreateAsciiSource(DgvAsciiValues)
    End Sub

#End Region


End Class
