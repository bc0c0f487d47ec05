Imports System.Threading
Imports Engine
Imports Newtonsoft.Json
Imports Text = System.Text
Imports VelviLin.Result

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

#Region "Fill Components"

    Private Sub ClearHome()
        Try
            CbFileName.Items.Clear()
            CbFileName.Text = ""
            CbFileName.DropDownStyle = ComboBoxStyle.Simple

            ' Only TextBoxes that are direct children of TlpHome are emptied.
            For Each txt As TextBox In TlpHome.Controls.Cast(Of Object).Where(Function(t) TypeOf t Is TextBox).Select(Function(t) t)
                txt.Text = ""
            Next
            LblTotal.Visible = False
            PanAmpel.Visible = False
            PbOpenFile.Visible = False
            PbOpenFolder.Visible = False
            LblCharacteristics.Visible = False
            LblCharacteristicValues.Visible = False

            ' The handler is detached while the grid is cleared so that Dgv_RowsRemoved does not
            ' run once per removed row. Re-adding it afterwards leaves exactly one subscription.
            RemoveHandler DgvHeader.RowsRemoved, AddressOf Dgv_RowsRemoved
            DgvHeader.Rows.Clear()
            DgvCharacteristics.Rows.Clear()
            DgvCharacteristicProperties.Rows.Clear()

            LblCharacteristics.Visible = True
            LblCharacteristicValues.Visible = True
            AddHandler DgvHeader.RowsRemoved, AddressOf Dgv_RowsRemoved

            Thread.Sleep(100)
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Function FillData() As Boolean
        Try
            DimResult = New ClsResults

            If myDimensions IsNot Nothing Then
                If myDimensions(ListIndex).ca.Count > 0 Then
                    ' When called from a worker thread, the grid work is marshalled to the UI
                    ' thread with Invoke.
                    If Me.InvokeRequired Then
                        Me.Invoke(Sub()
                                      GetDimData()

                                      DgvCharacteristics.Rows.Clear()

                                      FillCharacteristicsData()
                                  End Sub)
                    Else
                        GetDimData()
                        DgvCharacteristics.Rows.Clear()
                        FillCharacteristicsData()
                    End If

                    ' Returns True only when the current file has at least one characteristic. It
                    ' returns False when there is no data or an exception occurred.
                    Return True
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

        Return False
    End Function
#End Region

#Region "Characteristics"
    Private Sub FillCharacteristicsData()
        Try
            TbPartDescription.Text = myDimensions(ListIndex).DPartDescript
            TbPartAmendmentStatus.Text = myDimensions(ListIndex).DPartAmendment
            TbPartNumber.Text = myDimensions(ListIndex).DPartNumber


            ' The result type filter comes from the start parameters and decides which
            ' characteristics are checked.
            Dim selectedResult As Integer = GetSelectedResult(StartArgs.StartParameter("ResultType"))
            Dim srl As List(Of String) = SelectedResultList(selectedResult)

            GetDisplayId()
            If AppSettings.General.AlwaysAllCharacteristics Then
                CreateCharDgv(selectedResult, srl)
            Else
                CreateCharDgvDependsQuantity(selectedResult, srl, True)
            End If

            'Labeling Us Border depends on selected Quantity
            For Each pb As PictureBox In PanAmpel.Controls.OfType(Of PictureBox).ToList
                ' Only the status icons whose tag is among the selected digits get the raised
                ' border.
                If srl.Contains(pb.Tag.ToString) Then
                    pb.BorderStyle = BorderStyle.Fixed3D
                Else
                    pb.BorderStyle = BorderStyle.None
                End If
            Next

            RecolorAmpelBorder()

            TbRed.Text = DimResult.Bad.ToString
            TbYellow.Text = DimResult.Crit.ToString
            TbGreen.Text = DimResult.Ok.ToString
            TbInvalid.Text = DimResult.Inv.ToString
            ' All is the sum of the four counts, e.g. 3 bad + 1 critical + 10 ok + 0 invalid = 14.
            DimResult.All = DimResult.Bad + DimResult.Crit + DimResult.Ok + DimResult.Inv
            TbAll.Text = DimResult.All.ToString

            LblTotal.Visible = True
            PanAmpel.Visible = True

            FillHeaderTraces(DgvHeader)

            PrepareDgvChar(DgvCharacteristicProperties)

            If DgvCharacteristics.RowCount > 0 Then
                ' Column 4 holds the zero-based characteristic index, so the first row's values
                ' are shown in the property grid.
                Dim index As Integer = DgvCharacteristics.Rows(0).Cells(4).Value
                DgvCharValuesFill(DgvCharacteristicProperties, index)
            Else
                ' With no listed characteristic, the value column is blanked instead of showing
                ' the previous characteristic.
                With DgvCharacteristicProperties
                    For i As Integer = 0 To .RowCount - 1
                        .Rows(i).Cells(1).Value = ""
                    Next
                End With
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
            ' After a failure the counters are reset so that no partial totals stay on screen.
            ResetAmpel()
        End Try
    End Sub
    Private Function SelectedResultList(selResult As Integer) As List(Of String)
        SelectedResultList = New List(Of String)

        Try
            Select Case selResult
                Case -1
                    SelectedResultList.Add(selResult.ToString)
                Case Else
                    ' Each decimal digit becomes its own entry, so 13 gives {"1","3"} and 0 gives
                    ' {"0"}. -1 is kept whole, because splitting it would give "-" and "1".
                    ' Entries are compared with Quantity.ToString and with the status PictureBox
                    ' tags.
                    SelectedResultList = selResult.ToString.ToCharArray.Select(Function(x) x.ToString).ToList
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Function
    Private Sub FillCharsDependsQuantity(Optional rbIdChanged As Boolean = False)
        Try
            If myDimensions IsNot Nothing Then
                Dim dgv As DataGridView = DgvCharacteristics
                Dim selectedResult As Integer = SelectedQuantity()
                Dim srl As List(Of String) = SelectedResultList(selectedResult)

                If AppSettings.General.AlwaysAllCharacteristics Then
                    ' Existing rows are only updated in place when the grid has one row per
                    ' characteristic. Otherwise the grid is rebuilt from scratch.
                    If dgv.RowCount = myDimensions(ListIndex).ca.Count Then
                        dgv.SuspendLayout()
                        Dim caL As List(Of ClsCharacteristics) = myDimensions(ListIndex).ca.ToList

                        For i As Integer = 0 To caL.Count - 1
                            ' DisplayID is only rewritten when the ID display mode changed.
                            If rbIdChanged Then dgv.Rows(i).Cells(3).Value = caL(i).DisplayID
                            Select Case selectedResult
                                Case -1
                                    dgv.Rows(i).Cells(2).Value = False
                                Case 0
                                    dgv.Rows(i).Cells(2).Value = True
                                Case Else
                                    dgv.Rows(i).Cells(2).Value = srl.Contains(caL(i).Quantity.ToString)
                            End Select
                            caL(i).Selected = dgv.Rows(i).Cells(2).Value
                        Next
                        dgv.ResumeLayout()
                    Else
                        dgv.Rows.Clear()
                        CreateCharDgv(selectedResult, srl)
                    End If
                Else
                    CreateCharDgvDependsQuantity(selectedResult, srl, False)
                End If

                If dgv.RowCount > 0 Then
                    dgv.CurrentCell = dgv.Rows(0).Cells(0)
                    Dim index As Integer = CInt(dgv.Rows(0).Cells(4).Value)
                    DgvCharValuesFill(DgvCharacteristicProperties, index)
                Else
                    With DgvCharacteristicProperties
                        For i As Integer = 0 To .RowCount - 1
                            .Rows(i).Cells(1).Value = ""
                        Next
                    End With
                End If

                For Each pb As PictureBox In PanAmpel.Controls.OfType(Of PictureBox).ToList
                    If srl.Contains(pb.Tag.ToString) Then
                        pb.BorderStyle = BorderStyle.Fixed3D
                    Else
                        pb.BorderStyle = BorderStyle.None
                    End If
                Next
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub CreateCharDgv(selectedResult As Integer, srl As List(Of String))
        Try
            Dim cBlocks As List(Of ClsCharacteristics) = myDimensions(ListIndex).ca.ToList
            If AppSettings.General.OutputTPAxisOnly = True Then cBlocks = RemoveTruePosAxis(cBlocks)

            With DgvCharacteristics
                .SuspendLayout()
                For i As Integer = 0 To cBlocks.Count - 1
                    .Rows.Add()
                    ' Column 0 holds the one-based row number and column 4 the zero-based index
                    ' DimNumber - 1. For example, DimNumber 5 is stored as 4.
                    .Rows(i).Cells(0).Value = i + 1
                    .Rows(i).Cells(3).Value = cBlocks(i).DisplayID
                    .Rows(i).Cells(4).Value = cBlocks(i).DimNumber - 1

                    ' GetQuantity must run before Quantity is read for the checkbox and the cell
                    ' colour.
                    GetQuantity(cBlocks(i).DimNumber - 1, Val(AppSettings.General.ActionLimit))

                    Dim chk As DataGridViewCell = .Rows(i).Cells(2)
                    ' -1 leaves every row unchecked, 0 checks every row, and any other value
                    ' checks rows whose Quantity digit is in srl.
                    Select Case selectedResult
                        Case -1
                            chk.Value = False
                        Case 0
                            chk.Value = True
                        Case Else
                            chk.Value = srl.Contains(cBlocks(i).Quantity.ToString)
                    End Select
                    ' Selected always mirrors the checkbox state.
                    cBlocks(i).Selected = chk.Value

                    'Color Characteristics depends on Quantity
                    Dim cel As DataGridViewCell = .Rows(i).Cells(1)
                    cel.Style.BackColor = CellColor(cBlocks(i))
                Next
                .ResumeLayout()
            End With
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
    Private Sub CreateCharDgvDependsQuantity(selectedResult As Integer, srl As List(Of String), determineQuantity As Boolean)
        Try
            DgvCharacteristics.Rows.Clear()

            Dim chList As List(Of ClsCharacteristics) = myDimensions(ListIndex).ca.ToList
            If AppSettings.General.OutputTPAxisOnly = True Then chList = RemoveTruePosAxis(chList)

            For i As Integer = 0 To chList.Count - 1
                If determineQuantity Then
                    ' With determineQuantity False, the Quantity computed in an earlier pass is
                    ' reused.
                    GetQuantity(chList(i).DimNumber - 1, Val(AppSettings.General.ActionLimit))

                End If
                ' With 0, every characteristic is listed. Otherwise only matching ones are added
                ' to the grid, and the rest are marked unselected.
                Select Case selectedResult
                    Case 0
                        FillChars(chList(i))
                        chList(i).Selected = True
                    Case Else
                        If srl.Contains(chList(i).Quantity.ToString) Then
                            FillChars(chList(i))
                            chList(i).Selected = True
                        Else
                            chList(i).Selected = False
                        End If
                End Select
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

#End Region

#Region "GetData"
    Private Sub GetDimData()
        Try
            If myDimensions IsNot Nothing Then
                Select Case ImportFrom.ToUpper
                    Case "QDAS", "QUINDOS"
                        ' The file list is only filled while it is empty. ClearHome empties it, so
                        ' the next load refills it.
                        If CbFileName.Items.Count = 0 Then
                            For i As Integer = 0 To myDimensions.Count - 1
                                CbFileName.Items.Add(myDimensions(i).DFileName)
                            Next

                            If myDimensions.Count > 0 Then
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
                    Case "PCD"
                        If CbFileName.Items.Count = 0 Then
                            ' For PCD only the current file is listed, and the trace grids are
                            ' reloaded on every call.
                            CbFileName.Items.Add(myDimensions(ListIndex).DFileName)

                            RemoveHandler CbFileName.SelectedIndexChanged, AddressOf CbFileName_SelectedIndexChanged

                            If myDimensions.Count > 0 Then CbFileName.SelectedIndex = 0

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
                row = e.RowIndex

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
                    If row > -1 Then
                        Select Case dataGrd.Name
                            Case "DgvAscHeaderTraces"
                                Try
                                    ' RemoveAt uses the grid row index, so it relies on grid rows
                                    ' matching the list order. Removal errors are swallowed, and
                                    ' rebinding the DataSource refreshes the grid either way.
                                    If AsciiReport?.HeaderTraceFields?.bz?.Count > 0 Then
                                        AsciiReport.HeaderTraceFields.bz.RemoveAt(row)
                                    End If
                                Catch ex As Exception
                                End Try

                                DgvAscHeaderTraces.DataSource = AsciiReport.HeaderTraceFields.bz
                            Case "DgvXlHeaderTraces"
                                Try
                                    If ExcelReport?.TraceFields?.HeaderTraceFields?.Count > 0 Then
                                        ExcelReport.TraceFields.HeaderTraceFields.RemoveAt(row)
                                    End If
                                Catch ex As Exception
                                End Try

                                DgvXlHeaderTraces.DataSource = ExcelReport.TraceFields?.HeaderTraceFields
                        End Select

                        ' The header grid is rebuilt so that it reflects the removed trace field.
                        FillHeaderTraces(DgvHeader)

                        ' Resetting row stops a later delete from acting on a stale index.
                        row = -1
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
                Dim numRows As Integer = dgv.Rows.Count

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
                    If startRowIndex >= numRows Then Exit For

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
                    .AutoSize = True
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
            Dim pb As Control = CType(itm.Owner, ContextMenuStrip).SourceControl

            If itm.Text.Equals(LangString("RMC_ExportLast")) Then
                ' Selecting the last entry can raise CbFileName_SelectedIndexChanged before the
                ' export starts.
                CbFileName.SelectedIndex = CbFileName.Items.Count - 1
            End If

            If pb Is PbExportAscii Then
                ' The argument is True only for "Export all". "Selected" and "Last" both export
                ' the current selection.
                FireAsciiExport(itm.Text.Equals(LangString("RMC_ExportAll")))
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
