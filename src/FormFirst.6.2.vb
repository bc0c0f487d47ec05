' Keeps the form's report grids and option controls in step with the Excel and ASCII report
' objects and with AppSettings.General. Binding helpers attach report lists to grids and clear the
' selection afterwards. Cell-end-edit handlers rebuild the header and general trace lists from
' scratch out of the grid rows and write them back into ExcelReport or AsciiReport. Most option
' handlers act only once FormIsLoaded is set, so filling the controls at load time does not write
' back into settings. A confirmed language change saves settings and restarts the application.
' Exceptions are passed to WriteErrorMessage rather than rethrown.
Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports VelviLin.Result

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

#Region " Parameters & variables "

#End Region

#Region " Events "


#End Region

#Region " Methods "

    ''' <summary>
    ''' Selects the design-type combo entry whose pair Value equals ExcelReport.DesignType, and does
    ''' nothing while no report exists.
    ''' </summary>
    Private Sub SetXlsDesignType()

        Try
            If ExcelReport Is Nothing Then Return

            With CbExcelDesignType
                For Each it In .Items
                    ' Each combo item is a KeyValuePair(Of String, String); the Value holds the
                    ' design type and is what gets compared.
                    Dim item As KeyValuePair(Of String, String) = it
                    If item.Value = ExcelReport.DesignType Then
                        .SelectedItem = it
                        Exit For
                    End If
                Next
                ' Falls back to the first entry only when nothing is selected at all; if an
                ' earlier selection exists and no Value matches, that earlier entry stays
                ' selected.
                If .SelectedIndex = -1 Then .SelectedIndex = 0
            End With

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Binds the Excel header trace list to its grid; if ExcelReport or its TraceFields is Nothing,
    ''' the data source becomes Nothing and the grid is emptied.
    ''' </summary>
    Private Sub FillXlHeaderTraces()
        Try
            With DgvXlHeaderTraces
                .DataSource = ExcelReport?.TraceFields?.HeaderTraceFields
                ' Clearing the selection and the current cell leaves no row looking chosen
                ' straight after binding.
                .ClearSelection()
                .CurrentCell = Nothing
            End With

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the ASCII output values grid; AsciiReport itself must exist, only OutputValues may
    ''' be Nothing.
    ''' </summary>
    Private Sub FillDgvAscii()
        Try
            With DgvAsciiValues
                ' The CurrentCellChanged handler is detached while the data source is swapped, so
                ' the cell changes caused by rebinding do not reach it, and it is attached again
                ' afterwards.
                RemoveHandler .CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged
                .DataSource = AsciiReport.OutputValues?.AscValue
                AddHandler .CurrentCellChanged, AddressOf DgvAsciiValues_CurrentCellChanged

                .ClearSelection()
                .CurrentCell = Nothing
            End With
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a blank Excel design with the given report format (default "Row") and the design type
    ''' taken from the Value of the selected combo pair, then adds one report row for each
    ''' description string.
    ''' </summary>
    Private Sub CreateEmptyReportData(Optional ReportFormat As String = "Row")
        Try
            ExcelReport = New ExcelDesign With {.ReportFormat = ReportFormat, .DesignType = CType(CbExcelDesignType.SelectedItem, KeyValuePair(Of String, String)).Value}
            Dim tmpReportDescription As List(Of String) = DescriptReportDesign()
            For i As Integer = 0 To tmpReportDescription.Count - 1
                ' Every row starts unused with empty column and row references.
                Dim tmpRepResult As New Excel_Report With {.Description = tmpReportDescription(i), .Use = False, .Column = "", .Row = ""}
                ' Only the seventh description (index 6) starts enabled; with ten descriptions,
                ' rows 0 to 9 are created and just row 6 has Use = True, and with fewer than seven
                ' none is enabled.
                If i = 6 Then tmpRepResult.Use = True
                ExcelReport.Report.Add(tmpRepResult)
            Next
            ' FeatureFilter is used directly as a combo index, so it must lie within the combo's
            ' item range.
            CbFeatureFilterExcel.SelectedIndex = ExcelReport.FeatureFilter
            TbInvXls.Text = ExcelReport.SkippedChar
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

#End Region

#Region " Events & methods linked to the GUI "

    ''' <summary>
    ''' Marks read-only cells beyond the first two columns with a red diagonal line.
    ''' </summary>
    Private Sub DgvReportData_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DgvReportData.CellPainting

        Try
            ' The column header row has index -1 and is left to default painting.
            If e.RowIndex < 0 Then Exit Sub

            If e.ColumnIndex > 1 Then
                With DgvReportData
                    Dim dgc As DataGridViewCell = .Rows(e.RowIndex).Cells(e.ColumnIndex)
                    If dgc.ReadOnly Then
                        ' The cell is first painted normally, then the line is drawn from
                        ' bottom-left to top-right on top of it; Handled = True stops the grid
                        ' painting over the line afterwards.
                        e.Paint(e.CellBounds, e.PaintParts)
                        Using redPen As New Pen(Color.Red, 1)
                            e.Graphics.DrawLine(redPen, New Point(e.CellBounds.Left, e.CellBounds.Bottom), New Point(e.CellBounds.Right, e.CellBounds.Top))
                        End Using
                        e.Handled = True
                    End If
                End With
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Strips at most one non-alphanumeric character from each end of the edited text, working on
    ''' CurrentCell rather than the event's indices.
    ''' </summary>
    Private Sub DgvReportData_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DgvReportData.CellEndEdit

        Try
            Dim dgv As DataGridView = DgvReportData
            Dim dgc As DataGridViewCell = dgv.CurrentCell
            Dim txt As String = dgc.FormattedValue.ToString
            If String.IsNullOrEmpty(txt) Then Exit Sub
            ' Both flags come from the text as typed, before any trimming.
            Dim isAlphaDgc As Boolean = Char.IsLetterOrDigit(txt.First)
            Dim isNumDgc As Boolean = Char.IsLetterOrDigit(txt.Last)
            ' Example: "-A12." loses the leading "-" and becomes "A12.", and the trailing check
            ' below then turns it into "A12"; "--A" only becomes "-A".
            If Not isAlphaDgc Then
                dgc.Value = txt.Substring(1)
                txt = dgc.FormattedValue.ToString
            End If
            ' A trailing "*" is kept, so "#B7*" ends as "B7*".
            If Not isNumDgc AndAlso Not txt.EndsWith("*") Then
                If ExcelReport.DesignType.ToUpper.Equals("DEFAULT") AndAlso txt.EndsWith("*") Then
                    Exit Sub
                End If
                dgc.Value = txt.Substring(0, txt.Length - 1)
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Remembers the language index before the user picks from the list, so the change handler can
    ''' tell a real change from a revert.
    ''' </summary>
    Private Sub CbLanguage_MouseDown(sender As Object, e As MouseEventArgs) Handles CbLanguage.MouseDown
        curLanguageIndex = CbLanguage.SelectedIndex
    End Sub
    Private Sub CbLanguage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbLanguage.SelectedIndexChanged

        Try
            Dim cbo As ComboBox = CType(sender, ComboBox)
            ' Also stops the second event raised when a declined change resets SelectedIndex
            ' further down.
            If cbo.SelectedIndex = curLanguageIndex Then Exit Sub
            Dim msg As String = LangString("Msg_ChangeLanguage")
            If ShowOnTop(msg, FormTitle(False, False), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ChangeLanguage(cbo.SelectedIndex)
                Dim rsx As ResourceManager
                ' Builds the resource key: index 0 reads "CbLanguage.Items" and index n reads
                ' "CbLanguage.Items" followed by n, for example "CbLanguage.Items2" for index 2.
                Select Case cbo.SelectedIndex
                    Case 0
                        msg = "CbLanguage.Items"
                    Case Else
                        msg = "CbLanguage.Items" & CStr(cbo.SelectedIndex)
                End Select
                rsx = New ResourceManager(GetType(FormFirst))
                ' The name is read from the form's resources with the invariant culture, so the
                ' stored value does not depend on the current UI language.
                AppSettings.General.Language = CType(rsx.GetObject(msg, CultureInfo.InvariantCulture), String)
                My.Settings.UILanguage = cbo.SelectedIndex
                RewriteAsciiCbItems(DgvAsciiValues)
                ' Settings are saved before Application.Restart, so the restarted process starts
                ' with the new language.
                SaveSettingsBeforeClose()
                Application.Restart()
            Else
                ' Declining puts the previous language back in the combo.
                CbLanguage.SelectedIndex = curLanguageIndex
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on every text change, even before the form has loaded.
    ''' </summary>
    Private Sub CbDateFormat_TextChanged(sender As Object, e As EventArgs) Handles CbDateFormat.TextChanged
        ' In .NET format strings "m" means minutes and "M" means months, so "dd.mm.yyyy" is stored
        ' as "dd.MM.yyyy"; every lowercase m is replaced.
        AppSettings.General.DateFormat = CbDateFormat.Text.Replace("m", "M")
        UpdateLblOutputFileExample()

    End Sub

#Region " Trace analysis "

#Region " Ascii header traces'"
    Private Sub DgvAscHeaderTraces_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DgvAscHeaderTraces.CellEndEdit
        AscHeaderTraces_CellEndEdit(CType(sender, DataGridView))
    End Sub
    ''' <summary>
    ''' Builds a fresh ASCII header trace list from all grid rows and replaces the stored list with
    ''' it, so rows removed from the grid drop out of the report.
    ''' </summary>
    Private Sub AscHeaderTraces_CellEndEdit(dgv As DataGridView)

        Try
            Dim NewTraceField As New TraceFields

            For Each dgr As DataGridViewRow In dgv.Rows
                ' Skips rows with a blank name, which includes the grid's empty new-row line.
                If String.IsNullOrWhiteSpace(dgr.Cells(0)?.FormattedValue.ToString) Then Continue For
                Dim FieldName As String = dgr.Cells(0).Value.ToString
                If String.IsNullOrWhiteSpace(FieldName) Then Continue For
                ' field name exists?
                Dim fieldExists As Boolean
                ' For a QUINDOS import, or when no source is set, existing names are compared with
                ' the upper-cased field name; any other source compares names exactly as typed.
                Select Case ImportFrom.ToUpper
                    Case "QUINDOS", ""
                        fieldExists = NewTraceField.HeaderTraceFields?.Any(Function(h) h.Name = FieldName.ToUpper)
                    Case Else
                        fieldExists = NewTraceField.HeaderTraceFields?.Any(Function(h) h.Name = FieldName)
                End Select
                If Not fieldExists Then
                    ' The name is stored exactly as typed; the description comes from the second
                    ' column and may be Nothing.
                    NewTraceField.HeaderTraceFields.Add(New Asc_Header With {.Name = FieldName, .Description = dgr.Cells(1).FormattedValue?.ToString})
                End If
            Next
            AsciiReport.HeaderTraceFields.HeaderTraceFields = NewTraceField.HeaderTraceFields
            ' Refreshes the header grid so it shows the list just stored.
            FillHeaderTraces(DgvHeader)

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub
#End Region

#Region " Excel header traces "
    Private Sub DgvXlHeaderTraces_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DgvXlHeaderTraces.CellEndEdit
        XlHeaderTraces_CellEndEdit(CType(sender, DataGridView))
    End Sub
    ''' <summary>
    ''' Builds a fresh Excel header trace list from the grid and replaces the stored one; the same
    ''' name and duplicate rules apply as for ASCII traces.
    ''' </summary>
    Private Sub XlHeaderTraces_CellEndEdit(dgv As DataGridView)

        Try
            Dim NewTraceField As New XlTraceFields

            For Each dgr As DataGridViewRow In dgv.Rows

                If String.IsNullOrWhiteSpace(dgr.Cells(0)?.FormattedValue.ToString) Then Continue For

                Dim FieldName As String = dgr.Cells(0).Value.ToString
                If String.IsNullOrWhiteSpace(FieldName) Then Continue For
                ' Unticked rows are left out entirely, so every stored entry ends up with Use =
                ' True.
                If Not CBool(dgr.Cells(1)?.Value) Then Continue For

                ' A row also needs both a column and a row reference before it is kept.
                If dgr.Cells(2)?.Value Is Nothing OrElse dgr.Cells(3)?.Value Is Nothing Then Continue For

                '  field name exists?
                Dim fieldExists As Boolean
                Select Case ImportFrom.ToUpper
                    Case "QUINDOS", ""
                        fieldExists = NewTraceField.HeaderTraceFields?.Any(Function(h) h.Name = FieldName.ToUpper)
                    Case Else
                        fieldExists = NewTraceField.HeaderTraceFields?.Any(Function(h) h.Name = FieldName)
                End Select

                If Not fieldExists Then NewTraceField.HeaderTraceFields.Add(New XlHeaderTraceField With {.Name = FieldName, .Use = CBool(dgr.Cells(1).Value), .XlColumn = dgr.Cells(2).Value.ToString, .XlRow = dgr.Cells(3).Value.ToString})
            Next
            ExcelReport.TraceFields.HeaderTraceFields = NewTraceField.HeaderTraceFields
            FillHeaderTraces(DgvHeader)

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub
#End Region

#Region " Excel general traces "
    ''' <summary>
    ''' Rebuilds the Excel general traces by matching each row's first-column label to one of three
    ''' fields.
    ''' </summary>
    Private Sub DgvXlGeneralTraces_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DgvXlGeneralTraces.CellEndEdit

        Try
            Dim dgv As DataGridView = CType(sender, DataGridView)
            ' Starting from a new object means any field whose label row is missing reverts to the
            ' GenTraceFields default.
            ExcelReport.TraceFields.GeneralTraceFields = New GenTraceFields
            ' The labels are looked up in the current language, so the grid must show the same
            ' localized texts for rows to match.
            Dim sCbCol As String = LangString("DgvTracesCb1")
            Dim sCbSheet As String = LangString("DgvTracesCb2")
            Dim sCbMeas As String = LangString("DgvTracesCb3")

            For Each dgr As DataGridViewRow In dgv.Rows
                With ExcelReport.TraceFields.GeneralTraceFields
                    ' Rows with an unknown label are ignored; if a label appears twice, the later
                    ' row's value wins.
                    Select Case dgr.Cells(0).FormattedValue?.ToString
                        Case sCbCol
                            .BookName = dgr.Cells(1).FormattedValue?.ToString
                        Case sCbSheet
                            .SheetName = dgr.Cells(1).FormattedValue?.ToString
                        Case sCbMeas
                            .MeasNumber = dgr.Cells(1).FormattedValue?.ToString
                        Case Else

                    End Select
                End With
            Next

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub
    ''' <summary>
    ''' Moving into the first column of any row except the first starts editing at once and drops
    ''' the list open, saving an extra click.
    ''' </summary>
    Private Sub DgvXlGeneralTraces_CurrentCellChanged(sender As Object, e As EventArgs) Handles DgvXlGeneralTraces.CurrentCellChanged
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If IsNothing(dgv.CurrentCell) Then Exit Sub
        If dgv.CurrentCell.ColumnIndex = 0 AndAlso dgv.CurrentCell.RowIndex > 0 Then
            dgv.BeginEdit(False)
            ' The editing control is cast to a combo box editor, so column 0 must be a combo box
            ' column.
            CType(dgv.EditingControl, DataGridViewComboBoxEditingControl).DroppedDown = True
        End If
    End Sub

#End Region

#End Region
    Private Sub CbDecimalPlaces_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbDecimalPlaces.SelectedIndexChanged

        Try
            If FormIsLoaded Then
                Dim cbo As ComboBox = CType(sender, ComboBox)
                ' The selected index itself is stored as the number of decimal places.
                AppSettings.General.DecimalPlaces = cbo.SelectedIndex
                Dim ctRows As Integer = DgvCharacteristics.RowCount
                If ctRows > 0 Then
                    ' Column 4 of the current row holds the characteristic's index, which is used
                    ' to refresh the properties grid; a current row is needed whenever rows exist.
                    Dim idxCh As Integer = CInt(DgvCharacteristics.Item(4, DgvCharacteristics.CurrentRow.Index).Value)
                    DgvCharValuesFill(DgvCharacteristicProperties, idxCh)
                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub
    Private Sub CbIdSeparator_TextChanged(sender As Object, e As EventArgs) Handles CbIdSeparator.TextChanged

        If FormIsLoaded Then
            Dim cbo As ComboBox = CType(sender, ComboBox)
            AppSettings.General.IdSeparator = cbo.Text
        End If

    End Sub

    ''' <summary>
    ''' Minimize-to-tray and show-progress exclude each other: ticking one unticks the other, whose
    ''' own handler then stores its new value.
    ''' </summary>
    Private Sub ChbMinimizeToTray_CheckedChanged(sender As Object, e As EventArgs) Handles ChbMinimizeToTray.CheckedChanged

        If FormIsLoaded Then
            Dim chb As CheckBox = CType(sender, CheckBox)
            AppSettings.General.MinimizeToTray = chb.Checked
            If chb.CheckState = CheckState.Checked Then
                ChbShowProgress.Checked = False
            End If
        End If

    End Sub

    Private Sub ChbMultilineComments_CheckedChanged(sender As Object, e As EventArgs) Handles ChbMultilineComments.CheckedChanged

        Try
            If FormIsLoaded Then
                AppSettings.General.MultiLineComments = CType(sender, CheckBox).Checked
                If ImportFrom.ToUpper = "PCD" Then
                    ' For PCD imports the comment of every characteristic in the first dimension
                    ' entry is rebuilt with the new multiline setting before the properties grid
                    ' is refreshed.
                    For Each comm As ClsCharacteristics In myDimensions(0).ca
                        comm.Comm = GetComment(comm)
                    Next
                    With DgvCharacteristics
                        Dim ctRows As Integer = .RowCount
                        If ctRows > 0 Then
                            ' Here the row is taken from CurrentCell, so a current cell must exist
                            ' when rows are present.
                            Dim idxCh As Integer = CInt(.Item(4, .CurrentCell.RowIndex).Value)
                            DgvCharValuesFill(DgvCharacteristicProperties, idxCh)
                        End If
                    End With
                End If

            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    Private Sub ChbTruePos_CheckedChanged(sender As Object, e As EventArgs) Handles ChbTruePos.CheckedChanged

        Try
            If FormIsLoaded Then
                AppSettings.General.OutputTPAxisOnly = CType(sender, CheckBox).Checked

                If ImportFrom.ToUpper = "PCD" Then
                    With DgvCharacteristics
                        Dim ctRows As Integer = .RowCount
                        If ctRows > 0 Then
                            ' For PCD imports with rows shown, the grid is cleared and filled
                            ' again from a new results object so the option applies to every row;
                            ' with no rows only the setting changes.
                            .Rows.Clear()
                            DimResult = New ClsResults
                            FillCharacteristicsData()
                        End If
                    End With
                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    Private Sub ChbShowProgress_CheckedChanged(sender As Object, e As EventArgs) Handles ChbShowProgress.CheckedChanged

        Try
            If FormIsLoaded Then
                Dim chb As CheckBox = CType(sender, CheckBox)
                AppSettings.General.ShowProgress = chb.Checked
                If chb.CheckState = CheckState.Checked Then
                    ChbMinimizeToTray.Checked = False
                Else
                    ' Unticking also stops any running progress bar and clears the status text.
                    StopProgressBar(StStripFirst)
                    UpdateStatusLabel("", StatusFirst, False)
                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    Private Sub ChbUseAxisLetter_CheckedChanged(sender As Object, e As EventArgs) Handles ChbUseAxisLetter.CheckedChanged

        Try
            If FormIsLoaded Then
                Dim chb As CheckBox = CType(sender, CheckBox)
                With DgvCharacteristics
                    AppSettings.General.UseAxisLetter = chb.Checked

                    If Not chb.Checked Then
                        ' Turning the axis letter off also turns the extended variant off, which
                        ' raises that box's handler.
                        ChbUseAxisLetterEx.Checked = False
                    End If

                    If ImportFrom <> "QDAS" Then
                        If .RowCount > 0 Then
                            ' GetDisplayId recomputes the display IDs, then column 3 of each row
                            ' receives the ID of the characteristic whose index sits in column 4
                            ' of the current dimension list.
                            GetDisplayId()
                            For i As Integer = 0 To .RowCount - 1
                                Dim idxChar As Integer = CInt(.Rows(i).Cells(4).Value)
                                .Rows(i).Cells(3).Value = myDimensions(ListIndex).ca.Item(idxChar).DisplayID
                            Next

                        End If
                    End If

                End With
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' The extended axis letter only applies when the plain axis letter is on; otherwise the box is
    ''' forced back off.
    ''' </summary>
    Private Sub ChbAxisLetterEx_CheckedChanged(sender As Object, e As EventArgs) Handles ChbUseAxisLetterEx.CheckedChanged

        Try
            If FormIsLoaded Then
                Dim chb As CheckBox = CType(sender, CheckBox)
                With DgvCharacteristics
                    AppSettings.General.AxLetterExtended = chb.Checked
                    If ChbUseAxisLetter.Checked = True Then
                        If ImportFrom <> "QDAS" Then
                            If .RowCount > 0 Then
                                GetDisplayId()
                                For i As Integer = 0 To .RowCount - 1
                                    Dim idxChar As Integer = CInt(.Rows(i).Cells(4).Value)
                                    .Rows(i).Cells(3).Value = myDimensions(ListIndex).ca.Item(idxChar).DisplayID
                                Next
                            End If
                        End If
                    Else
                        ' Unticking here raises this handler again, which takes the same branch
                        ' with the box already off and so ends there.
                        chb.Checked = False
                    End If
                    ' Stored a second time so the setting matches the box after a possible forced
                    ' reset.
                    AppSettings.General.AxLetterExtended = chb.Checked
                End With
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Each of the three radio buttons writes its own mode number (0, 1 or 2); only the button that
    ''' becomes checked writes, because the one being unchecked raises the event too.
    ''' </summary>
    Private Sub RbPcdCmdModeVisible_CheckedChanged(sender As Object, e As EventArgs) Handles RbPcdCmdModeDefault.CheckedChanged

        If FormIsLoaded Then
            Dim rb As RadioButton = CType(sender, RadioButton)
            If rb.Checked Then AppSettings.General.PcdCmdMode = 0
        End If

    End Sub

    Private Sub RbPcdCmdModeExec_CheckedChanged(sender As Object, e As EventArgs) Handles RbPcdCmdModeExec.CheckedChanged

        If FormIsLoaded Then
            Dim rb As RadioButton = CType(sender, RadioButton)
            If rb.Checked Then AppSettings.General.PcdCmdMode = 1
        End If

    End Sub

    Private Sub RbPcdCmdModeEx_CheckedChanged(sender As Object, e As EventArgs) Handles RbPcdCmdModeEx.CheckedChanged

        If FormIsLoaded Then
            Dim rb As RadioButton = CType(sender, RadioButton)
            If rb.Checked Then AppSettings.General.PcdCmdMode = 2
        End If

    End Sub

    Private Sub TbActionLimit_TextChanged(sender As Object, e As EventArgs) Handles TbActionLimit.TextChanged

        If FormIsLoaded Then
            ' The limit is stored as raw text on every keystroke.
            AppSettings.General.ActionLimit = CType(sender, TextBox).Text
        End If

    End Sub

    ''' <summary>
    ''' The characteristics grid is rebuilt only when the box loses focus, once per edit rather than
    ''' once per keystroke.
    ''' </summary>
    Private Sub TbActionLimit_LostFocus(sender As Object, e As EventArgs) Handles TbActionLimit.LostFocus

        If FormIsLoaded Then
            DgvCharacteristics.Rows.Clear()
            FillData()
        End If

    End Sub

    Private Sub TbOutputPath_TextChanged(sender As Object, e As EventArgs) Handles TbOutputPath.TextChanged

        If FormIsLoaded Then
            Dim tb As TextBox = CType(sender, TextBox)
            ' Only paths to existing folders are remembered, so half-typed paths are ignored.
            If Directory.Exists(tb.Text) Then
                My.Settings.LastPathAscii = tb.Text
            End If
        End If

    End Sub

    Private Sub CbExcelDesignType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbExcelDesignType.SelectedIndexChanged

        If FormIsLoaded Then
            ' Excel design type has changed
            Dim dType As String = CType(CbExcelDesignType.SelectedItem, KeyValuePair(Of String, String)).Value
            ' Acts only when the selected Value differs from the current design type; picking the
            ' same type again keeps the existing report.
            If Not dType.Equals(ExcelReport.DesignType) Then
                ' The current design is discarded, then the report format table is rebuilt empty,
                ' the general traces are cleared and the advanced trace row is shown or hidden
                ' again.
                ExcelReport = New ExcelDesign
                ' create empty report format table
                FillDgvReportData("")
                FillGeneralExcelTraces(Nothing)
                ShowHideAdvTraceFieldsRow()
                If Not ExcelReport.DesignType.ToUpper.Equals("DEFAULT") Then
                    ' if report design type changed to Custom or MaskLinked, reset excel general traces 
                    ExcelReport.TraceFields.GeneralTraceFields = New GenTraceFields
                End If
            End If
        End If

    End Sub

#End Region

End Class
