Imports System.IO
Imports VelviLin.CustControl

Partial Public Class FormFirst
    Inherits Form

#Region "Fields"

#End Region 'Fields

#Region "Properties"

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Acts on the left mouse button only. The readme is looked up in a ".Docs" folder beside the
    ''' executable.
    ''' </summary>
    Private Sub LnkReadme_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkReadme.LinkClicked

        If e.Button = MouseButtons.Left Then
            Dim Path As String = IO.Path.Combine(Application.StartupPath, ".Docs", "Readme.txt")
            OpenAFile(Path, False)
        End If

    End Sub

    ''' <summary>
    ''' UseShellExecute is set so the address is handed to the shell's default handler rather than
    ''' started as an executable. Any exception while starting it is caught and ignored.
    ''' </summary>
    Private Sub LinkIdeaCentre_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkIdeaCentre.LinkClicked

        Try
            If e.Button = MouseButtons.Left Then
                Dim path As String = "https://ideas.example/community/solution-modules/idea-center#category=2&status="
                Process.Start(New ProcessStartInfo(path) With {.UseShellExecute = True})
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub TogButTheme_CheckedChanged(sender As Object, e As EventArgs) Handles TogButTheme.CheckedChanged

        ChangeTheme(CType(sender, CustomToggleButton))

    End Sub

    ''' <summary>
    ''' Clicking the label flips the toggle. The resulting CheckedChanged event runs ChangeTheme, so
    ''' label and toggle share one path.
    ''' </summary>
    Private Sub LblThemeDark_Click(sender As Object, e As EventArgs) Handles LblThemeDark.Click

        TogButTheme.Checked = Not TogButTheme.Checked

    End Sub

    ''' <summary>
    ''' Stores the toggle state as ThemeLight (checked means light), then recolors the main right
    ''' panel, the batch form's panel, the category lines and the border of the status lamp panel.
    ''' </summary>
    Private Sub ChangeTheme(tog As CustomToggleButton)

        Try
            If formIsLoaded Then
                AppSettings.General.ThemeLight = tog.Checked

                RecolorThemes(SplitContBase.Panel2, Nothing)

                ' AndAlso checks IsDisposed before Visible. A batch form that is closed or hidden
                ' is skipped and keeps its old colors.
                If Not FormBatch.IsDisposed AndAlso FormBatch.Visible Then RecolorThemes(FormBatch.SplitContBatch.Panel2, Nothing)

                DrawLines(My.Settings.SeparateCategories)
                RecolorAmpelBorder()
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(ChangeTheme), MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Packs filter, default extension and start folder into an OpenFileDlg with multi-select
    ''' enabled and hands it to OpenFile. All exceptions end up in WriteErrorMessage.
    ''' </summary>
    Private Sub DlgOpenFile(pb As PictureBox, initDir As String, filter As String, ext As String)

        Try
            Dim dlg As New OpenFileDlg() With {
                .Filter = filter,
                .DefaultExt = ext,
                .InitDir = initDir,
                .MultiSelect = True
            }
            OpenFile(dlg, pb)

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(DlgOpenFile), MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Maps the OpenFileDlg settings onto a standard OpenFileDialog. Cancelling only clears the
    ''' status label. Confirming resets all part state and the home view before any file is read.
    ''' </summary>
    Private Sub OpenFile(dlg As OpenFileDlg, pb As PictureBox)

        Try
            If dlg IsNot Nothing Then
                UpdateStatusLabel("", StatusFirst, False)
                Dim openFileDialog As New OpenFileDialog() With {
                    .Filter = dlg.Filter,
                    .DefaultExt = dlg.DefaultExt,
                    .Multiselect = dlg.MultiSelect,
                    .InitialDirectory = dlg.InitDir
                }
                If openFileDialog.ShowDialog() = DialogResult.OK Then
                    ShowPage(SplitContHome)
                    ' A single empty CharacteristicsList is used instead of an empty list, so the
                    ' header boxes SetPartHeaderSource binds show an empty part.
                    AllDimensions = New BindingList(Of CharacteristicsList) From {New CharacteristicsList()}
                    ListIndex = -1
                    ResetAllPcDmisLists()
                    FileTraces = New List(Of List(Of ClsTrace))
                    SetPartHeaderSource(AllDimensions.ToList)
                    ClearHome()
                    ' Refresh repaints the cleared layout at once, before the import starts to
                    ' block the UI thread.
                    TlpHome.Refresh()

                    ' Only the folder of the first selected file is remembered, and only for the
                    ' QDAS and QUINDOS import types.
                    If AppSettings.Import = ImportType.QDAS Then
                        My.Settings.LastPathQdas = Path.GetDirectoryName(openFileDialog.FileNames(0))
                    ElseIf AppSettings.Import = ImportType.QUINDOS Then
                        My.Settings.LastPathQuindos = Path.GetDirectoryName(openFileDialog.FileNames(0))
                    End If
                    ImportData(openFileDialog.FileNames)

                Else
                    UpdateStatusLabel("", StatusFirst, False)

                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(OpenFile), MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' A Nothing array makes files?.Length Nothing, and the comparison then counts as False. Both
    ''' Nothing and an empty array therefore return without doing anything.
    ''' </summary>
    Private Sub ImportData(files As String())

        Try
            If files?.Length > 0 Then
                UpdateStatusLabel("", StatusFirst, False)
                ListIndex = -1

                ' Replaces the placeholder list set up by OpenFile with an empty list. The
                ' post-processing loop below works on whatever the import calls leave in
                ' AllDimensions.
                AllDimensions = New BindingList(Of CharacteristicsList)
                UsedDimensions = AllDimensions.ToList

                For Each file In files
                    StartProgressBar(StStripFirst)

                    ' The generic "reading file" status text is shown only when progress display
                    ' is switched off.
                    If Not AppSettings.Advanced.ShowProgress Then
                        UpdateStatusLabel(LangString("Status_ReadFromFile", False), StatusFirst, False)
                    End If

                    Dim importSuccess As Boolean = False

                    If AppSettings.Import = ImportType.QUINDOS Then
                        importSuccess = ImportQuindosFile(file, StStripFirst)

                    ElseIf AppSettings.Import = ImportType.QDAS Then
                        importSuccess = ImportQdasFile(file, StStripFirst)

                    End If

                    ' A failed file stops the progress bar and reports its path in the status
                    ' label. The loop then goes on with the next file, so one bad file does not
                    ' stop the batch.
                    If Not importSuccess Then
                        StopProgressBar(StStripFirst)
                        UpdateStatusLabel(LangString("Status_FileImportError", False).Replace("{0}", file), StatusFirst, True)
                    End If
                Next

                For Each theList As CharacteristicsList In AllDimensions
                    ' Derived values are computed here only for QDAS imports and only for parts
                    ' that have characteristics. Other import types keep the values their importer
                    ' set.
                    If theList.Characteristics.Count > 0 AndAlso AppSettings.Import = ImportType.QDAS Then
                        ' Only the non-empty entries of QdasIdFrom are passed on to QdasDisplayID.
                        Dim possibleIdTrace As List(Of String) = AppSettings.QDAS.QdasIdFrom.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList

                        For Each dim1 As Characteristic In theList.Characteristics
                            dim1.DEV = dim1.MEAS - dim1.NOM

                            ' LTOL is added, not subtracted, so it must carry its own sign.
                            ' Example: NOM 10, LTOL -0.1, UTOL 0.2 gives MIN 9.9 and MAX 10.2.
                            dim1.MIN = dim1.NOM + dim1.LTOL
                            dim1.MAX = dim1.NOM + dim1.UTOL

                            ' OOT is the signed distance past the violated limit. With the limits
                            ' above, MEAS 9.85 gives -0.05, MEAS 10.3 gives 0.1, and any value
                            ' from 9.9 to 10.2 gives 0.
                            If dim1.MEAS < dim1.MIN Then
                                dim1.OOT = dim1.MEAS - dim1.MIN

                            ElseIf dim1.MEAS > dim1.MAX Then
                                dim1.OOT = dim1.MEAS - dim1.MAX

                            Else
                                dim1.OOT = 0.0R

                            End If

                            ' Counts consecutive characteristics that share an ID, using the
                            ' shared Dim_ItemCounter across iterations. IDs A, A, B, A get
                            ' counters 1, 2, 1, 1. Only the previous entry is compared, so a
                            ' repeated ID that is not adjacent restarts at 1.
                            Dim lindex = theList.Characteristics.IndexOf(dim1)

                            Select Case lindex
                                Case 0
                                    Dim_ItemCounter = 1
                                Case Else
                                    Dim befDim = theList.Characteristics(lindex - 1)

                                    If dim1.ID = befDim.ID Then
                                        Dim_ItemCounter += 1
                                    Else
                                        Dim_ItemCounter = 1
                                    End If
                            End Select

                            dim1.DimItemCounter = Dim_ItemCounter
                            ' DimNumber is the 1-based position within the part.
                            ' SetCharsDataSource subtracts 1 from it to address the properties
                            ' grid even after filtering.
                            dim1.DimNumber = lindex + 1
                            dim1.Symbol = GetSymbol(dim1)
                            dim1.SymbolShort = GetShortSymbol(dim1)

                            dim1.DisplayID = QdasDisplayID(dim1, possibleIdTrace)
                            dim1.FullID = dim1.DisplayID

                            ' DisplayImportData reads Quantity 1 to 4 as the good, critical,
                            ' out-of-tolerance and invalid counts.
                            dim1.Quantity = GetQuantity(dim1)

                            dim1.Selected = dim1.IsSelected
                        Next
                    End If
                Next

                ' The header is bound to the imported parts only when at least one part exists.
                ' Otherwise the placeholder binding from OpenFile stays.
                If AllDimensions.Count > 0 Then
                    SetPartHeaderSource(AllDimensions.ToList)
                    StopProgressBar(StStripFirst)
                    ' A single part counts as imported only if it holds characteristics. With
                    ' several parts, success is always reported, and only the first file name is
                    ' shown.
                    Select Case AllDimensions.Count
                        Case 1
                            If AllDimensions(0).Characteristics.Count > 0 Then
                                UpdateStatusLabel(LangString("Status_FileImported", False).Replace("{0}", files(0)), StatusFirst, False)
                            Else
                                UpdateStatusLabel(LangString("Status_FileImportError", False).Replace("{0}", files(0)), StatusFirst, True)
                            End If
                        Case Else
                            UpdateStatusLabel(LangString("Status_FileImported", False).Replace("{0}", files(0)), StatusFirst, False)
                    End Select
                Else
                    UpdateStatusLabel(LangString("Status_FileImportError", False).Replace("{0}", files(0)), StatusFirst, True)
                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(ImportData), MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' When called off the UI thread, Invoke runs the clearing on the UI thread and blocks until it
    ''' finishes.
    ''' </summary>
    Private Sub ClearHome()

        Try
            If Me.InvokeRequired Then
                Me.Invoke(Sub() ClearHomeSource())
            Else
                ClearHomeSource()
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(ClearHome), MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Layout is suspended during the clear. ResumeLayout sits in Finally, so layout resumes even
    ''' when a step throws.
    ''' </summary>
    Private Sub ClearHomeSource()

        With TlpHome
            Try
                .SuspendLayout()
                With CbFileName
                    .DataBindings.Clear()
                    .DataSource = Nothing
                End With

                ' Bindings are removed before the text is cleared. Otherwise the OnPropertyChanged
                ' bindings would write the empty text back into the part object. Only TextBox
                ' controls placed directly in TlpHome are cleared.
                For Each txtTlp As TextBox In .Controls.OfType(Of TextBox)().ToArray
                    txtTlp.DataBindings.Clear()

                    txtTlp.Text = Nothing
                Next

                LblTotal.Visible = False
                PanAmpel.Visible = False
                PbOpenFile.Visible = False
                PbOpenFolder.Visible = False

                ' The handler is detached so that clearing the header grid does not run
                ' Dgv_RowsRemoved for every removed row. It is attached again once the grids are
                ' emptied.
                RemoveHandler DgvHeader.RowsRemoved, AddressOf Dgv_RowsRemoved

                DgvHeader.Rows.Clear()

                DgvCharacteristics.Visible = False
                DgvCharacteristicProperties.Rows.Clear()
                DgvCharacteristicProperties.Visible = False

                AddHandler DgvHeader.RowsRemoved, AddressOf Dgv_RowsRemoved

            Catch ex As Exception
                WriteErrorMessage(ex, True, NameOf(ClearHomeSource), MessageBoxIcon.Error)

            Finally
                .ResumeLayout()

            End Try
        End With

    End Sub

    ''' <summary>
    ''' Callers always pass at least one part: OpenFile passes its placeholder and ImportData passes
    ''' a non-empty list. The header boxes show the current part of theList, which
    ''' CbFileName_SelectedIndexChanged moves to the chosen file.
    ''' </summary>
    Private Sub SetPartHeaderSource(theList As List(Of CharacteristicsList))

        Try
            Dim filenames As New List(Of String)(theList.Select(Function(x) x.DFileName).ToList)


            With CbFileName
                .DataBindings.Clear()
                ' DataSource is set to Nothing first, so the combo box fully rebinds to the new
                ' file name list.
                .DataSource = Nothing
                .DataSource = filenames
                .DataBindings.Add("SelectedItem", theList, "DFileName", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            With TbPartDescription
                .DataBindings.Clear()
                .DataBindings.Add("Text", theList, "DPartDescript", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            With TbPartAmendmentStatus
                .DataBindings.Clear()
                .DataBindings.Add("Text", theList, "DPartAmendment", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            With TbPartNumber
                .DataBindings.Clear()
                .DataBindings.Add("Text", theList, "DPartNumber", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            ShowConfigFile()

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(SetPartHeaderSource), MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Needs a selected part (ListIndex of 0 or more) that has characteristics. It copies the lists
    ''' into UsedDimensions and UsedCharList, shares the characteristic objects, and then shows the
    ''' part.
    ''' </summary>
    Private Sub PrepareData()

        Try
            If ListIndex <= -1 Then Exit Sub

            If AllDimensions IsNot Nothing AndAlso AllDimensions(ListIndex).Characteristics.Count > 0 Then
                UsedDimensions = New List(Of CharacteristicsList)(AllDimensions.ToList)
                UsedCharList = New List(Of Characteristic)(AllDimensions(ListIndex).Characteristics.ToList)

                Dim index As Integer = AppSettings.General.QuantityIndex
                Dim quantities As String()

                If index > -1 Then
                    Dim chars As Char() = index.ToString.ToCharArray
                    quantities = chars.Select(Function(x) x.ToString).ToArray
                Else
                    quantities = {}
                End If

                ' Display IDs are computed only when the first characteristic has none. QDAS parts
                ' already get theirs in ImportData and skip this step.
                If UsedCharList(0).DisplayID Is Nothing Then
                    CalculateDisplayId()

                End If

                If AppSettings.Import = ImportType.PCD AndAlso AppSettings.PCDMIS.OutputTPAxisOnly Then
                    UsedCharList = RemoveTruePosAxis(UsedCharList)

                End If

                GetDimData()

                ' When the app is started with parameters and auto-exit, processing stops after
                ' GetDimData and nothing is displayed.
                If AppStartParameter.Use AndAlso AppStartParameter.AutoExit Then Exit Sub

                DisplayImportData(UsedCharList)

            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(PrepareData), MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Clears the home view on the UI thread when called from another thread. It then fills the
    ''' counts, the lamp borders, the header and property grids and the characteristics grid, and
    ''' finally shows them.
    ''' </summary>
    Private Sub DisplayImportData(charList As List(Of Characteristic))

        Try
            If InvokeRequired Then Invoke(Sub() ClearHome())

            If charList IsNot Nothing AndAlso charList.Count > 0 Then

                Dim index As Integer = AppSettings.General.QuantityIndex
                Dim quantities As String()

                ' The digits of QuantityIndex select the lamps. Index 13 gives {"1","3"}, so the
                ' pictures tagged "1" and "3" get a 3D border. An index of -1 gives an empty set
                ' and no highlighted lamp.
                If index > -1 Then
                    Dim chars As Char() = index.ToString.ToCharArray
                    quantities = chars.Select(Function(x) x.ToString).ToArray
                Else
                    quantities = {}
                End If

                For Each pic As PictureBox In PanAmpel.Controls.OfType(Of PictureBox).ToList
                    pic.BorderStyle = If(quantities.Contains(pic.Tag.ToString), BorderStyle.Fixed3D, BorderStyle.None)
                Next

                RecolorAmpelBorder()

                ' The counts are taken from UsedCharList before SetCharsDataSource filters and
                ' reassigns it, so they cover every characteristic passed in. PrepareData passes
                ' UsedCharList as charList, so TbAll matches the same set.
                Dim good As List(Of Characteristic) = UsedCharList.Where(Function(x) x.Quantity = 1).ToList
                Dim crit As List(Of Characteristic) = UsedCharList.Where(Function(x) x.Quantity = 2).ToList
                Dim oot As List(Of Characteristic) = UsedCharList.Where(Function(x) x.Quantity = 3).ToList
                Dim inval As List(Of Characteristic) = UsedCharList.Where(Function(x) x.Quantity = 4).ToList

                TbGood.Text = good.Count.ToString
                TbCrit.Text = crit.Count.ToString
                TbOOT.Text = oot.Count.ToString
                TbInvalid.Text = inval.Count.ToString
                TbAll.Text = charList.Count.ToString

                FillHeaderTraces(DgvHeader)
                PrepareDgvCharProperties(DgvCharacteristicProperties)

                SetCharsDataSource(charList)

                LblTotal.Visible = True
                PanAmpel.Visible = True
                DgvCharacteristics.Visible = True
                DgvCharacteristicProperties.Visible = True
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(DisplayImportData), MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Rebinds the characteristics grid to the given list. Unless all characteristics must always
    ''' be shown, the list is first filtered by OutputBySelected. The properties grid is then filled
    ''' for the first row.
    ''' </summary>
    Private Sub SetCharsDataSource(source As List(Of Characteristic))

        Try
            With DgvCharacteristics
                .ColumnHeadersDefaultCellStyle.Font = New Font(.Font.Name, .Font.Size, FontStyle.Bold)
                .DataSource = Nothing

                ' Setting ColumnCount to 0 drops the columns generated for the previous list, so
                ' the new binding generates fresh ones.
                .ColumnCount = 0
                .ClearSelection()

                If Not AppSettings.General.AlwaysAllCharacteristics Then
                    source = OutputBySelected(source)
                End If

                ' UsedCharList is set to exactly the rows shown, filtered or not, so later code
                ' that reads it sees the grid's contents.
                UsedCharList = source

                If source.Count > 0 Then
                    .DataSource = New BindingSource(source, Nothing)
                    ' The rule of RowsAdded, which Mono does not raise for a new binding.
                    TbSearch.Enabled = .RowCount > 0

                    Dim curChar As Characteristic = source.First

                    ' The columns are generated from Characteristic property names and located by
                    ' those names. A missing name returns Nothing, and reading .Index then throws
                    ' into the Catch below.
                    Dim cCounter As Integer = .Columns("DimNumber").Index
                    Dim cQuantity As Integer = .Columns("Quantity").Index
                    Dim cSelected As Integer = .Columns("Selected").Index
                    Dim cSymbol As Integer = .Columns("SymbolShort").Index
                    Dim cDisplayID As Integer = .Columns("DisplayID").Index
                    Dim cDimNumber As Integer = .Columns("DimNumber").Index

                    ' Every column is made fixed-size and unsortable. Only the counter, quantity,
                    ' selected, display ID and (font permitting) symbol columns stay visible, and
                    ' all others are hidden.
                    For Each dgvCol As DataGridViewColumn In .Columns
                        dgvCol.Resizable = DataGridViewTriState.False
                        dgvCol.SortMode = DataGridViewColumnSortMode.NotSortable

                        Dim colIndex As Integer = dgvCol.Index

                        If colIndex = cCounter Then
                            dgvCol.Visible = True
                            dgvCol.Width = 5
                            dgvCol.MinimumWidth = 22

                            dgvCol.HeaderText = "#"
                            dgvCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

                            dgvCol.DefaultCellStyle = New DataGridViewCellStyle With {
                                .Font = New Font(DgvCharacteristics.Font.Name, 8.0!, FontStyle.Regular),
                                .Alignment = DataGridViewContentAlignment.MiddleRight
                            }
                        ElseIf colIndex = cQuantity Then
                            dgvCol.Visible = True
                            dgvCol.Width = 6

                            dgvCol.HeaderText = Nothing
                            dgvCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None

                            dgvCol.DefaultCellStyle = New DataGridViewCellStyle With {
                                .Font = New Font(DgvCharacteristics.Font.Name, 8.0!, FontStyle.Regular),
                                .Alignment = DataGridViewContentAlignment.MiddleCenter
                            }
                        ElseIf colIndex = cSelected Then
                            dgvCol.Visible = True
                            dgvCol.Width = 32

                            dgvCol.HeaderText = "✔"
                            dgvCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.None

                            dgvCol.DefaultCellStyle = New DataGridViewCellStyle With {
                                .Font = New Font(DgvCharacteristics.Font.Name, 8.0!, FontStyle.Regular),
                                .Alignment = DataGridViewContentAlignment.MiddleCenter
                            }
                        ElseIf colIndex = cDisplayID Then
                            dgvCol.Visible = True
                            dgvCol.Width = 200

                            dgvCol.HeaderText = LangString("DgvCharIDColumn", False)
                            dgvCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

                            dgvCol.DefaultCellStyle = New DataGridViewCellStyle With {
                                .Font = New Font(DgvCharacteristics.Font.Name, 9.0!, FontStyle.Regular),
                                .Alignment = DataGridViewContentAlignment.MiddleLeft
                            }
                        ElseIf colIndex = cSymbol Then
                            ' The short-symbol column is shown only when the PCD font is
                            ' installed. Without the font it stays hidden and keeps its generated
                            ' settings.
                            dgvCol.Visible = PcdFontInstalled

                            If dgvCol.Visible Then
                                dgvCol.HeaderText = Nothing
                                dgvCol.MinimumWidth = 5
                                dgvCol.Width = 17
                                dgvCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

                                dgvCol.DefaultCellStyle = pcdCellStyle
                            End If
                        Else
                            dgvCol.Visible = False
                        End If
                    Next

                    .Rows(0).Selected = True
                    ' The properties grid is addressed by DimNumber, not by grid row. If filtering
                    ' leaves a characteristic with DimNumber 7 as the first row, rowNum is 6, its
                    ' position in the full part list.
                    Dim rowNum As Integer = CInt(.Item(cDimNumber, 0).Value) - 1
                    FillDgvCharProperties(DgvCharacteristicProperties, rowNum)
                Else
                    ' With no rows to show, the value column of the properties grid is emptied so
                    ' values from the previous part do not remain.
                    For Each row As DataGridViewRow In DgvCharacteristicProperties.Rows
                        row.Cells(1).Value = Nothing
                    Next
                End If
            End With

        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(SetCharsDataSource), MessageBoxIcon.Error)

        End Try

    End Sub

#End Region 'Methods

End Class 'FormFirst
