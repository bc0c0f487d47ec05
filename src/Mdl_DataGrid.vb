''' <summary>
''' The DataGridView routines of the main window: filling the header trace grid and the property
''' grid of the Home page, row numbers, sizing a grid's layout cell to its rows, theme colours and
''' the shared grid event handlers that SetHandlers and RecolorThemes attach.
''' </summary>
Module Mdl_DataGrid

#Region "Home page grids"

    ''' <summary>
    ''' Fills dgv (name, value, description) with the header trace fields of the design chosen by
    ''' General.HeaderType: 0 the ASCII design's fields, 1 the used fields of the Excel design. The
    ''' values come from the traces of the current file. With no file loaded the grid stays empty.
    ''' The cached ASCII and Excel traces of the current file are rebuilt as well, so an export
    ''' uses the design as it is now.
    ''' </summary>
    Public Sub FillHeaderTraces(dgv As DataGridView)
        Try
            dgv.Rows.Clear()
            If AllDimensions Is Nothing OrElse ListIndex < 0 OrElse ListIndex >= AllDimensions.Count Then Exit Sub

            GetAsciiTraces()
            GetExcelTraces()

            Dim traces As List(Of ClsTrace) = CurrentTraces()

            If AppSettings.General.HeaderType = TemplateCol.ASCII Then
                If AsciiReport?.HeaderTraceFields?.eg Is Nothing Then Exit Sub
                For Each field As Asc_Header In AsciiReport.HeaderTraceFields.eg
                    If String.IsNullOrWhiteSpace(field.Name) Then Continue For
                    dgv.Rows.Add(field.Name, FindTrace(traces, field.Name)?.Value, field.Description)
                Next
            Else
                If ExcelReport?.TraceFields?.HeaderTraceFields Is Nothing Then Exit Sub
                ' Only the fields marked Use are written to the workbook, so only they are shown.
                For Each field As XlHeaderTraceField In ExcelReport.TraceFields.HeaderTraceFields
                    If Not field.Use OrElse String.IsNullOrWhiteSpace(field.Name) Then Continue For
                    dgv.Rows.Add(field.Name, FindTrace(traces, field.Name)?.Value)
                Next
            End If

            dgv.ClearSelection()
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(FillHeaderTraces), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the values of characteristic index of the current file (its position in
    ''' AllDimensions(ListIndex), i.e. DimNumber - 1) into column 1 of the property grid. The rows
    ''' and their captions come from PrepareDgvCharProperties; each row is matched to its
    ''' DgvCharProp key through its caption, and the key picks the value (see CharPropertyValue).
    ''' </summary>
    Public Sub FillDgvCharProperties(dgv As DataGridView, index As Integer)
        Try
            If AllDimensions Is Nothing OrElse ListIndex < 0 OrElse ListIndex >= AllDimensions.Count Then Exit Sub
            Dim chars = AllDimensions(ListIndex).Characteristics
            If index < 0 OrElse index >= chars.Count Then Exit Sub

            Dim c As Characteristic = chars(index)
            ' Caption -> key, for the captions of the current interface language.
            Dim keys As New Dictionary(Of String, Integer)
            For k As Integer = 0 To 24
                Dim caption As String = LangString("DgvCharProp" & k)
                If caption IsNot Nothing AndAlso Not keys.ContainsKey(caption) Then keys.Add(caption, k)
            Next

            For Each row As DataGridViewRow In dgv.Rows
                Dim caption As String = row.Cells(0).Value?.ToString
                Dim key As Integer
                If caption IsNot Nothing AndAlso keys.TryGetValue(caption, key) Then
                    row.Cells(1).Value = CharPropertyValue(c, key)
                Else
                    row.Cells(1).Value = Nothing
                End If
            Next

            dgv.ClearSelection()
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(FillDgvCharProperties), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The value shown for the property key (the number of its DgvCharProp caption). The keys
    ''' that PrepareDgvCharProperties keeps for every import (0-9, 12, 13) hold what all imports
    ''' have; the keys kept for Q-DAS and PC-DMIS only (14-16) and for PC-DMIS only (10, 11, 17-23)
    ''' hold what only those imports fill; key 24 (Q-DAS only) holds the Q-DAS description K2002.
    ''' Numbers are shown with the decimal places of the settings.
    ''' </summary>
    Private Function CharPropertyValue(c As Characteristic, key As Integer) As String
        Dim fmt As String = "F" & AppSettings.Advanced.DecimalPlaces
        Select Case key
            Case 0 : Return c.Selected.ToString
            Case 1 : Return c.DisplayID
            Case 2 : Return c.Comm
            Case 3 : Return String.Join(" ", {c.StrDate, c.StrTime}).Trim
            Case 4 : Return c.MEAS.ToString(fmt)
            Case 5 : Return c.DimNumber.ToString
            Case 6 : Return c.Unit
            Case 7 : Return c.NOM.ToString(fmt)
            Case 8 : Return $"{c.LTOL.ToString(fmt)} / {c.UTOL.ToString(fmt)}"
            Case 9 : Return c.DimType
            Case 10 : Return c.AxLetter
            Case 11 : Return c.MMC
            Case 12 : Return c.DEV.ToString(fmt)
            Case 13 : Return c.OOT.ToString(fmt)
            Case 14 : Return c.MIN.ToString(fmt)
            Case 15 : Return c.MAX.ToString(fmt)
            Case 16 : Return c.ID
            Case 17 : Return c.Feat1
            Case 18 : Return c.Feat2
            Case 19 : Return c.Feat3
            Case 20 : Return c.Datum1
            Case 21 : Return c.Datum2
            Case 22 : Return c.Datum3
            Case 23 : Return c.BONUS.ToString(fmt)
            Case 24 : Return c.KField?.K2002
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The index, in AllDimensions(ListIndex), of the characteristic shown in grid row rowIndex.
    ''' The grid is bound to a filtered copy of the list, so the row's bound item is looked up;
    ''' when it is not found, its DimNumber (one-based position in the part) is used. -1 when the
    ''' row does not exist.
    ''' </summary>
    Public Function SelectedCharIndex(dgv As DataGridView, rowIndex As Integer) As Integer
        Try
            If rowIndex < 0 OrElse rowIndex >= dgv.RowCount Then Return -1
            Dim c As Characteristic = TryCast(dgv.Rows(rowIndex).DataBoundItem, Characteristic)
            If c Is Nothing Then Return -1

            Dim index As Integer = -1
            If AllDimensions IsNot Nothing AndAlso ListIndex > -1 AndAlso ListIndex < AllDimensions.Count Then
                index = AllDimensions(ListIndex).Characteristics.IndexOf(c)
            End If
            Return If(index > -1, index, c.DimNumber - 1)
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(SelectedCharIndex), MessageBoxIcon.Error)
        End Try
        Return -1
    End Function

#End Region

#Region "Design grids"

    ''' <summary>
    ''' Writes the one-based row numbers 1 to count into the row headers and widens the row
    ''' headers to the widest number plus width pixels (the rule DgvAsciiValues_CurrentCellChanged
    ''' follows for a single row).
    ''' </summary>
    Public Sub NumberRow(dgv As DataGridView, count As Integer, width As Integer)
        Try
            Dim rows As Integer = Math.Min(count, dgv.RowCount)
            For i As Integer = 0 To rows - 1
                dgv.Rows(i).HeaderCell.Value = (i + 1).ToString
            Next
            Dim sz As Size = TextRenderer.MeasureText(Math.Max(rows, 1).ToString, dgv.Font)
            If dgv.RowHeadersWidth < sz.Width + width Then dgv.RowHeadersWidth = sz.Width + width
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(NumberRow), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' off True suspends the layout of the grid while it is refilled, False resumes it and
    ''' redraws the grid once.
    ''' </summary>
    Public Sub UpdatingOff(dgv As DataGridView, off As Boolean)
        Try
            If off Then
                dgv.SuspendLayout()
            Else
                dgv.ResumeLayout()
                dgv.Invalidate()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(UpdatingOff), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' After an edit of the ASCII columns grid: the grid edits AsciiReport's value list in place,
    ''' so the list is renumbered in grid order (Num 1, 2, ...), bound to the grid again when the
    ''' grid shows another source, and the row headers are renumbered.
    ''' </summary>
    Public Sub RecreateAsciiSource(dgv As DataGridView)
        Try
            Dim values = AsciiReport?.OutputValues?.AscValue
            If values Is Nothing Then Exit Sub

            For i As Integer = 0 To values.Count - 1
                values(i).Num = i + 1
            Next
            If dgv.DataSource IsNot values Then dgv.DataSource = values

            NumberRow(dgv, values.Count, 35)
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(RecreateAsciiSource), MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Format"

    ''' <summary>
    ''' Theme colours of a grid: foreColor for all text, backColor for the empty area, cellColor
    ''' for the cells, headerColor for the header cells and gridColor for the lines between cells.
    ''' headerVisualStyles False lets the header colours show instead of the system style. Column
    ''' styles that set their own text or cell colour (the designer sets black text) get the theme
    ''' colours too, so the text stays readable in the dark theme.
    ''' </summary>
    Public Sub DgvFormat(dgv As DataGridView, foreColor As Color, backColor As Color, cellColor As Color,
                         headerColor As Color, gridColor As Color, headerVisualStyles As Boolean)
        Try
            With dgv
                .EnableHeadersVisualStyles = headerVisualStyles
                .BackgroundColor = backColor
                .GridColor = gridColor
                .DefaultCellStyle.BackColor = cellColor
                .DefaultCellStyle.ForeColor = foreColor
                .ColumnHeadersDefaultCellStyle.BackColor = headerColor
                .ColumnHeadersDefaultCellStyle.ForeColor = foreColor
                .RowHeadersDefaultCellStyle.BackColor = headerColor
                .RowHeadersDefaultCellStyle.ForeColor = foreColor

                For Each col As DataGridViewColumn In .Columns
                    If Not col.HasDefaultCellStyle Then Continue For
                    If Not col.DefaultCellStyle.ForeColor.IsEmpty Then col.DefaultCellStyle.ForeColor = foreColor
                    If Not col.DefaultCellStyle.BackColor.IsEmpty Then col.DefaultCellStyle.BackColor = cellColor
                Next
            End With
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(DgvFormat), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Sizes the TableLayoutPanel row that holds dgv to the grid's content: column header plus
    ''' all visible rows, times factor, plus the border. The height RecolorThemes kept in the
    ''' grid's Tag (the designed row height) is the least height. Only rows with an absolute
    ''' height are changed. On the settings page the height is also what SettingsRowsSize keeps
    ''' for the row, so a collapsed row (height 0, its group closed) stays collapsed and opens
    ''' with the new height.
    ''' </summary>
    Public Sub SetTlpCellHeight(dgv As DataGridView, Optional factor As Double = 1)
        Try
            Dim tlp As TableLayoutPanel = TryCast(dgv.Parent, TableLayoutPanel)
            If tlp Is Nothing Then Exit Sub
            Dim row As Integer = tlp.GetRow(dgv)
            If row < 0 OrElse row >= tlp.RowStyles.Count Then Exit Sub

            Dim style As RowStyle = tlp.RowStyles(row)
            If style.SizeType <> SizeType.Absolute Then Exit Sub

            Dim content As Integer = If(dgv.ColumnHeadersVisible, dgv.ColumnHeadersHeight, 0) +
                                     dgv.Rows.GetRowsHeight(DataGridViewElementStates.Visible)
            Dim height As Integer = CInt(content * factor) + 2 + dgv.Margin.Vertical
            ' A grid sized before RecolorThemes keeps its designed height here.
            If Val(dgv.Tag) <= 0 Then dgv.Tag = style.Height
            height = Math.Max(height, CInt(Val(dgv.Tag)))

            If tlp.Name = "TlpSettings" AndAlso SettingsRowsSize IsNot Nothing AndAlso row < SettingsRowsSize.Count Then
                SettingsRowsSize(row) = height
            End If
            If style.Height > 0 AndAlso style.Height <> height Then style.Height = height
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(SetTlpCellHeight), MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Handlers"

    ''' <summary>
    ''' Attached to every grid by RecolorThemes. Entering an editable combo box cell with the grid
    ''' focused (that is, by the user) opens the cell's list at once, instead of after a second
    ''' and third click.
    ''' </summary>
    Public Sub Dgv_CellEnter(sender As Object, e As DataGridViewCellEventArgs)
        Try
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)
            If Not dgv.ContainsFocus OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim cell As DataGridViewCell = dgv(e.ColumnIndex, e.RowIndex)
            If TypeOf cell Is DataGridViewComboBoxCell AndAlso Not cell.ReadOnly Then
                ' Opened after the grid has finished moving to the cell.
                dgv.BeginInvoke(Sub()
                                    If dgv.CurrentCellAddress = New Point(e.ColumnIndex, e.RowIndex) AndAlso dgv.BeginEdit(False) Then
                                        Dim cb = TryCast(dgv.EditingControl, ComboBox)
                                        If cb IsNot Nothing Then cb.DroppedDown = True
                                    End If
                                End Sub)
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, False, NameOf(Dgv_CellEnter), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A value the grid cannot show or take (for example an ASCII column ID of a saved design
    ''' that is not in the combo list of the current language) no longer raises an exception box.
    ''' A value typed by the user that cannot be committed is written to the debug file; the
    ''' editing stays open for correction.
    ''' </summary>
    Public Sub Dgv_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        e.ThrowException = False
        If (e.Context And DataGridViewDataErrorContexts.Commit) = DataGridViewDataErrorContexts.Commit Then
            WriteErrorMessage(e.Exception, False, NameOf(Dgv_DataError), MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Excel report grid (DgvReportData): the column cell (2) takes letters, digits, ',' and '-',
    ''' the row cell (3) digits, ',' and '-' (ColumnB_KeyPress, RowB_KeyPress). The editing text box
    ''' is shared by the cells of a grid, so the filters of the other cells are removed first.
    ''' </summary>
    Public Sub Dgv_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        Try
            Dim tb As TextBox = TryCast(e.Control, TextBox)
            If tb Is Nothing Then Exit Sub
            RemoveKeyFilters(tb)
            Select Case DirectCast(sender, DataGridView).CurrentCell.ColumnIndex
                Case 2 : AddHandler tb.KeyPress, AddressOf ColumnB_KeyPress
                Case 3 : AddHandler tb.KeyPress, AddressOf RowB_KeyPress
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(Dgv_EditingControlShowing), MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Excel header trace grid (DgvXlHeaderTraces): like Dgv_EditingControlShowing, but the column
    ''' cell (2) and the row cell (3) also take '*', which stands for the characteristic's own
    ''' column or row (ColumnA_KeyPress, RowA_KeyPress).
    ''' </summary>
    Public Sub DgvAsterisk_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        Try
            Dim tb As TextBox = TryCast(e.Control, TextBox)
            If tb Is Nothing Then Exit Sub
            RemoveKeyFilters(tb)
            Select Case DirectCast(sender, DataGridView).CurrentCell.ColumnIndex
                Case 2 : AddHandler tb.KeyPress, AddressOf ColumnA_KeyPress
                Case 3 : AddHandler tb.KeyPress, AddressOf RowA_KeyPress
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, NameOf(DgvAsterisk_EditingControlShowing), MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub RemoveKeyFilters(tb As TextBox)
        RemoveHandler tb.KeyPress, AddressOf ColumnA_KeyPress
        RemoveHandler tb.KeyPress, AddressOf RowA_KeyPress
        RemoveHandler tb.KeyPress, AddressOf ColumnB_KeyPress
        RemoveHandler tb.KeyPress, AddressOf RowB_KeyPress
    End Sub

    ''' <summary>
    ''' Excel report grid: the column cells (2) and row cells (3) that can be edited tell what they
    ''' take (ToolTip_Letters, ToolTip_Numbers); the cells crossed out as read-only tell nothing.
    ''' </summary>
    Public Sub ExcelReport_CellToolTipTextNeeded(sender As Object, e As DataGridViewCellToolTipTextNeededEventArgs)
        Try
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim dgv As DataGridView = DirectCast(sender, DataGridView)
            If dgv(e.ColumnIndex, e.RowIndex).ReadOnly Then Exit Sub
            Select Case e.ColumnIndex
                Case 2 : e.ToolTipText = LangString("ToolTip_Letters")
                Case 3 : e.ToolTipText = LangString("ToolTip_Numbers")
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, False, NameOf(ExcelReport_CellToolTipTextNeeded), MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Module
