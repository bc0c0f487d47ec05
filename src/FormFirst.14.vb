Imports System.Globalization

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

    Private Sub DgvCellsReadOnly(dgv As DataGridView)

        Try
            Dim ro_msg As String
            ro_msg = My.Resources.ResourceManager.GetString("CbExcelDesignType0", CultureInfo.InvariantCulture)
            With dgv
                ' Compared upper-cased, so "Column" and "COLUMN" behave alike. In column format
                ' rows 4 to 6 lock column 3 and the other rows lock column 2; any other format
                ' does the reverse. Rows 16 to 20 keep both editable.
                Select Case ExcelReport.ReportFormat.ToString.ToUpper
                    Case "COLUMN"
                        For i As Integer = 0 To .RowCount - 1
                            Select Case i
                                Case 4 To 6
                                    .Item(3, i).ReadOnly = True
                                Case 16 To 20

                                Case Else
                                    .Item(2, i).ReadOnly = True
                            End Select
                        Next
                        Exit Select
                    Case Else
                        For j As Integer = 0 To .RowCount - 1
                            Select Case j
                                Case 4 To 6
                                    .Item(2, j).ReadOnly = True
                                Case 16 To 20

                                Case Else
                                    .Item(3, j).ReadOnly = True
                            End Select
                        Next
                        Exit Select

                End Select
            End With

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

#Region "GetData"
    Private Sub GetDimData()
        Try
            If AllDimensions IsNot Nothing Then
                Select Case AppSettings.Import
                    Case ImportType.QDAS, ImportType.QUINDOS
                        ' The file list is only filled while it is empty. ClearHome empties it, so
                        ' the next load refills it.
                        If CbFileName.Items.Count = 0 Then
                            For i As Integer = 0 To AllDimensions.Count - 1
                                CbFileName.Items.Add(AllDimensions(i).DFileName)
                            Next

                            If AllDimensions.Count > 0 Then
                                ' SelectedIndex is set with the handler detached, so filling the
                                ' list does not run CbFileName_SelectedIndexChanged.
                                RemoveHandler CbFileName.SelectedIndexChanged, AddressOf CbFileName_SelectedIndexChanged

                                ' A drop-down is only offered when there is more than one file to
                                ' choose from.
                                CbFileName.DropDownStyle = If(CbFileName.Items.Count > 1, ComboBoxStyle.DropDown, ComboBoxStyle.Simple)
                                CbFileName.SelectedIndex = 0

                                AddHandler CbFileName.SelectedIndexChanged, AddressOf CbFileName_SelectedIndexChanged
                            End If
                        End If
                    Case ImportType.PCD
                        If CbFileName.Items.Count = 0 Then
                            ' For PCD only the current file is listed, and the trace grids are
                            ' reloaded on every call.
                            CbFileName.Items.Add(AllDimensions(ListIndex).DFileName)

                            RemoveHandler CbFileName.SelectedIndexChanged, AddressOf CbFileName_SelectedIndexChanged

                            If AllDimensions.Count > 0 Then CbFileName.SelectedIndex = 0

                            AddHandler CbFileName.SelectedIndexChanged, AddressOf CbFileName_SelectedIndexChanged
                        End If

                        GetAsciiTraces()
                        GetExcelTraces()
                End Select

                LblPartDescription.Text = FileDataLabeling(LblPartDescription, 1)

                LblPartAmendmentStatus.Text = FileDataLabeling(LblPartAmendmentStatus, 2)

                LblPartNumber.Text = FileDataLabeling(LblPartNumber, 3)
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

#End Region

    Private Sub DgvHeaderTraces_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DgvXlHeaderTraces.CellMouseUp, DgvAscHeaderTraces.CellMouseUp
        Try
            ' Only right clicks on data rows open the menu, and header clicks (row -1) are
            ' ignored.
            If e.Button <> MouseButtons.Right Then Exit Sub

            Dim dgv As DataGridView = sender
            If e.RowIndex > -1 Then
                dgv.ClearSelection()
                dgv.Rows(e.RowIndex).Selected = True
                dgv.CurrentCell = dgv.Rows(e.RowIndex).Cells(0)
                rowGrd = e.RowIndex

                Dim mn As New ContextMenuStrip
                ' On the last row only Paste is offered.
                Dim lastRow As Boolean = If(e.RowIndex < dgv.RowCount - 1, False, True)
                AddItems(mn, lastRow)


                ' The grid and the row are kept in fields because the ItemClicked handler only
                ' receives the menu. Both are reset after use.
                dataGrd = dgv
                ' A new menu is built on every right click.
                AddHandler mn.ItemClicked, AddressOf UseToolStripItem

                Dim ptLo As Point = dgv.PointToClient(MousePosition)
                mn.Show(dgv, ptLo.X, ptLo.Y)
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub AddItems(ByRef mn As ContextMenuStrip, lastRow As Boolean)
        Dim copy As String = LangString("RMC_Copy")
        Dim paste As String = LangString("RMC_Paste")
        Dim del As String = LangString("RMC_DeleteRow")

        If lastRow = False Then mn.Items.Add(copy)
        mn.Items.Add(paste)
        If lastRow = False Then mn.Items.Add(del)
    End Sub
    Private Sub UseToolStripItem(sender As Object, e As ToolStripItemClickedEventArgs)
        Try
            ' Items are matched by their displayed text, so these LangString keys must match the
            ' ones used in AddItems.
            Select Case e.ClickedItem.Text
                Case LangString("RMC_Copy") : CopyCells(dataGrd)
                Case LangString("RMC_Paste")
                    PasteCells(dataGrd)
                    Select Case dataGrd.Name
                        Case "DgvAscHeaderTraces"
                            AscHeaderTraces_CellEndEdit(dataGrd)
                        Case "DgvXlHeaderTraces"
                            XlHeaderTraces_CellEndEdit(dataGrd)
                    End Select
                Case LangString("RMC_DeleteRow")
                    If rowGrd > -1 Then
                        Select Case dataGrd.Name
                            Case "DgvAscHeaderTraces"
                                Try
                                    ' RemoveAt uses the grid row index, so it relies on grid rows
                                    ' matching the list order. Removal errors are swallowed, and
                                    ' rebinding the DataSource refreshes the grid either way.
                                    If AsciiReport?.HeaderTraceFields?.eg?.Count > 0 Then
                                        AsciiReport.HeaderTraceFields.eg.RemoveAt(rowGrd)
                                    End If
                                Catch ex As Exception
                                End Try

                                DgvAscHeaderTraces.DataSource = AsciiReport.HeaderTraceFields.eg
                            Case "DgvXlHeaderTraces"
                                Try
                                    If ExcelReport?.TraceFields?.HeaderTraceFields?.Count > 0 Then
                                        ExcelReport.TraceFields.HeaderTraceFields.RemoveAt(rowGrd)
                                    End If
                                Catch ex As Exception
                                End Try

                                DgvXlHeaderTraces.DataSource = ExcelReport.TraceFields?.HeaderTraceFields
                        End Select

                        ' The header grid is rebuilt so that it reflects the removed trace field.
                        FillHeaderTraces(DgvHeader)

                        ' Resetting row stops a later delete from acting on a stale index.
                        rowGrd = -1
                    End If
            End Select

            dataGrd = Nothing
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
    Private Sub CopyCells(dgv As DataGridView)
        Try
            Clipboard.SetDataObject(dgv.GetClipboardContent())
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
    Private Sub PasteCells(dgv As DataGridView)
        Try
            If Clipboard.ContainsText() Then
                Dim clpBoard As String = Clipboard.GetText
                Dim startColumnIndex As Integer = dgv.CurrentCell.ColumnIndex
                Dim startRowIndex As Integer = dgv.CurrentCell.RowIndex
                Dim numCols As Integer = dgv.Columns.Count

                ' Clipboard text is split into rows on CRLF and into columns on tabs, starting at
                ' the current cell. For example, "a<Tab>b<CRLF>c" pasted at column 1, row 0 puts a
                ' at (1,0), b at (2,0) and c at (1,1). Values beyond the last column or row are
                ' dropped.
                For Each row As String In clpBoard.Split(New String() {vbCrLf}, StringSplitOptions.None)
                    Dim columnIx As Integer = startColumnIndex
                    For Each value As String In row.Split(New Char() {CChar(vbTab)}, StringSplitOptions.None)
                        If columnIx >= numCols Then Exit For

                        dgv.CurrentCell = dgv.Item(columnIx, startRowIndex)
                        ' Values go through the editing control so they are committed like typed
                        ' input. Moving CurrentCell commits the previous cell, and EndEdit commits
                        ' the last one.
                        dgv.BeginEdit(False)
                        If dgv.EditingControl IsNot Nothing Then dgv.EditingControl.Text = value

                        columnIx += 1
                    Next

                    startRowIndex += 1
                    ' Read after each row: moving into the new row adds an item (NewRow_CellEnter).
                    If startRowIndex >= dgv.Rows.Count Then Exit For

                Next

                dgv.EndEdit()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub SetExportContext(pb As PictureBox)
        Try
            ' The export choice menu appears only when several files are loaded.
            If CbFileName.Items.Count > 1 Then
                Dim mn As New ContextMenuStrip() With {
                    .Padding = New Padding(0),
                    .Margin = New Padding(0),
                    .ShowCheckMargin = False,
                    .ShowImageMargin = False,
                    .AutoSize = True,
                    .Tag = pb
                }

                mn.Items.Add(New ToolStripMenuItem(LangString("RMC_ExportAll")))
                mn.Items.Add(New ToolStripMenuItem(LangString("RMC_ExportSelected")))
                mn.Items.Add(New ToolStripMenuItem(LangString("RMC_ExportLast")))
                For Each itm As ToolStripMenuItem In mn.Items
                    AddHandler itm.Click, AddressOf ExportContextItem

                    itm.Font = New Font("Open Sans", 9, FontStyle.Regular)

                    If Not AppSettings.General.ThemeLight Then
                        itm.ForeColor = Color.White
                        itm.BackColor = Color.FromArgb(0, 151, 186)
                        AddHandler itm.MouseEnter, AddressOf Item_MouseEnter
                        AddHandler itm.MouseLeave, AddressOf Item_MouseLeave

                    End If
                Next
                Dim cnt As Control = pb.Parent.Parent
                Dim ptLo As Point = pb.PointToClient(cnt.PointToScreen(pb.Location))
                ' The menu opens to the right of the icon, a fifth of its height down.
                mn.Show(pb, ptLo.X + pb.Width, ptLo.Y + CInt(pb.Height / 5))
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
    Private Sub ExportContextItem(sender As Object, e As EventArgs)
        Try
            Dim itm As ToolStripMenuItem = sender
            ' The menu keeps its icon in Tag: Mono's Show(control, x, y) leaves SourceControl empty.
            Dim pb As Control = CType(itm.Owner.Tag, Control)

            If itm.Text.Equals(LangString("RMC_ExportLast")) Then
                ' Selecting the last entry can raise CbFileName_SelectedIndexChanged before the
                ' export starts.
                CbFileName.SelectedIndex = CbFileName.Items.Count - 1
            End If

            If pb Is PbExportAscii Then
                ' The argument is True only for "Export all". "Selected" and "Last" both export
                ' the current selection.
                ExportAscii(itm.Text.Equals(LangString("RMC_ExportAll")))
            ElseIf pb Is PbExportExcel Then
                UseExcelFile(itm.Text.Equals(LangString("RMC_ExportAll")))
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub DgvHeaderTraces_KeyDown(sender As Object, e As KeyEventArgs) Handles DgvXlHeaderTraces.KeyDown, DgvAscHeaderTraces.KeyDown
        If e.Control Then
            Select Case e.KeyCode
                Case Keys.C
                    ' Handled keeps the grid's own Ctrl+C and Ctrl+V handling from running as
                    ' well.
                    CopyCells(CType(sender, DataGridView)) : e.Handled = True
                Case Keys.V
                    PasteCells(CType(sender, DataGridView)) : e.Handled = True
            End Select
        End If
    End Sub

End Class
