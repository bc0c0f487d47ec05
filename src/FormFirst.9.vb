Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window
Imports Engine
Imports Telerik.Windows.Data

Partial Public Class FormFirst
    Inherits Form

#Region "Form variables"

#End Region

#Region " General Events "

    ''' <summary>
    ''' Once the form is loaded, every text change, including an empty text, is copied straight into
    ''' AppSettings.QDAS.IdSeparator.
    ''' </summary>
    Private Sub CbIdSeparator_TextChanged(sender As Object, e As EventArgs) Handles CbIdSeparator.TextChanged
        If formIsLoaded Then
            AppSettings.QDAS.IdSeparator = CbIdSeparator.Text
        End If
    End Sub

    ''' <summary>
    ''' The decision reads AppSettings.PCDMIS.MinimizeToTray rather than the checkbox, so it relies
    ''' on the setting already holding the new state; turning tray mode on switches progress display
    ''' off, which mirrors the rule kept in ChbShowProgress_CheckStateChanged.
    ''' </summary>
    Private Sub ChbMinimizeToTray_CheckStateChanged(sender As Object, e As EventArgs) Handles ChbMinimizeToTray.CheckStateChanged
        If formIsLoaded AndAlso AppSettings.PCDMIS.MinimizeToTray Then
            AppSettings.Advanced.ShowProgress = False
        End If
    End Sub

    ''' <summary>
    ''' Only for PCD import, the comment of every characteristic in the displayed dimension list
    ''' (AllDimensions(ListIndex)) is rebuilt through GetComment, so the multiline setting takes effect on
    ''' data already loaded.
    ''' </summary>
    Private Sub ChbMultilineComments_CheckStateChanged(sender As Object, e As EventArgs) Handles ChbMultilineComments.CheckStateChanged
        Try
            If formIsLoaded AndAlso AppSettings.Import = ImportType.PCD Then
                For Each charItem As Characteristic In AllDimensions(ListIndex).Characteristics
                    charItem.Comm = GetComment(charItem)
                Next

                ' The property grid shows the selected characteristic, so it is refilled to show
                ' the rebuilt comment; the RowCount check avoids reading CurrentCell of an empty
                ' grid.
                Dim dgv As DataGridView = DgvCharacteristics
                If dgv.RowCount > 0 Then
                    ' SelectedCharIndex turns the grid row into the index of the characteristic
                    ' whose properties are shown.
                    Dim charIndex As Integer = SelectedCharIndex(dgv, dgv.CurrentCell.RowIndex)
                    FillDgvCharProperties(DgvCharacteristicProperties, charIndex)
                End If
            End If
        Catch ex As Exception
            ' Any exception, including one from missing dimension data, is reported through
            ' WriteErrorMessage instead of leaving the handler.
            WriteErrorMessage(ex, True, "ChbMultilineComments_CheckStateChanged", MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub ChbTruePos_CheckStateChanged(sender As Object, e As EventArgs) Handles ChbTruePos.CheckStateChanged
        Try
            If formIsLoaded AndAlso AppSettings.Import = ImportType.PCD Then
                ' For PCD import, toggling true position re-runs PrepareData so the characteristic
                ' data reflects the new option.
                PrepareData()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ChbTruePos_CheckStateChanged", MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub ChbInternalPosReporting_CheckStateChanged(sender As Object, e As EventArgs) Handles ChbInternalPosReporting.CheckStateChanged
        Try
            If formIsLoaded AndAlso AppSettings.Import = ImportType.PCD Then
                ' Unlike the comment handler, this one skips the loop when there are no
                ' dimensions or the list is empty.
                If AllDimensions IsNot Nothing AndAlso AllDimensions(ListIndex).Characteristics.Count > 0 Then
                    For Each charItem As Characteristic In AllDimensions(ListIndex).Characteristics
                        ' Each characteristic is adjusted in place for the internal position
                        ' reporting option before the property grid is refreshed.
                        ChangeValuesInternalPosReporting(charItem)
                    Next
                End If

                Dim dgv As DataGridView = DgvCharacteristics
                If dgv.RowCount > 0 Then
                    Dim charIndex As Integer = SelectedCharIndex(dgv, dgv.CurrentCell.RowIndex)
                    FillDgvCharProperties(DgvCharacteristicProperties, charIndex)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ChbInternalPosReporting_CheckStateChanged", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' The three radio buttons map to PcdCmdMode 0, 1 and 2; CheckedChanged fires on both the
    ''' button being cleared and the one being set, and the rb.Checked test lets only the newly
    ''' selected button write its value.
    ''' </summary>
    Private Sub RbPcdCmdModeDefault_CheckedChanged(sender As Object, e As EventArgs) Handles RbPcdCmdModeDefault.CheckedChanged
        Dim rb As RadioButton = CType(sender, RadioButton)
        If formIsLoaded AndAlso rb.Checked Then
            AppSettings.PCDMIS.PcdCmdMode = 0
        End If
    End Sub

    Private Sub RbPcdCmdModeExec_CheckedChanged(sender As Object, e As EventArgs) Handles RbPcdCmdModeExec.CheckedChanged
        Dim rb As RadioButton = CType(sender, RadioButton)
        If formIsLoaded AndAlso rb.Checked Then
            AppSettings.PCDMIS.PcdCmdMode = 1
        End If
    End Sub

    Private Sub RbPcdCmdModeEx_CheckedChanged(sender As Object, e As EventArgs) Handles RbPcdCmdModeEx.CheckedChanged
        Dim rb As RadioButton = CType(sender, RadioButton)
        If formIsLoaded AndAlso rb.Checked Then
            AppSettings.PCDMIS.PcdCmdMode = 2
        End If
    End Sub

    ''' <summary>
    ''' Showing progress and minimizing to tray exclude each other: turning progress on clears
    ''' MinimizeToTray, and turning it off stops the status strip progress bar and empties the
    ''' status label.
    ''' </summary>
    Private Sub ChbShowProgress_CheckStateChanged(sender As Object, e As EventArgs) Handles ChbShowProgress.CheckStateChanged
        Try
            If formIsLoaded Then
                If AppSettings.Advanced.ShowProgress Then
                    AppSettings.PCDMIS.MinimizeToTray = False
                Else
                    StopProgressBar(StStripFirst)
                    UpdateStatusLabel("", StatusFirst, False)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ChbShowProgress_CheckStateChanged", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' A change to the axis-letter option recalculates the displayed IDs of the characteristics.
    ''' </summary>
    Private Sub ChbUseAxisLetter_CheckStateChanged(sender As Object, e As EventArgs) Handles ChbUseAxisLetter.CheckStateChanged
        If formIsLoaded Then
            UpdateDgvCharacteristicsDisplayId()
        End If
    End Sub

    Private Sub ChbAxisLetterEx_CheckStateChanged(sender As Object, e As EventArgs) Handles ChbUseAxisLetterEx.CheckStateChanged
        ' The extended axis-letter option only changes the displayed IDs while UseAxisLetter is
        ' on, so the recalculation is skipped otherwise.
        If formIsLoaded AndAlso AppSettings.Advanced.UseAxisLetter Then
            UpdateDgvCharacteristicsDisplayId()
        End If
    End Sub

    Private Sub UpdateDgvCharacteristicsDisplayId()
        Try
            ' QDAS imports keep their IDs as read, so CalculateDisplayId runs only for other
            ' import types.
            If AppSettings.Import <> ImportType.QDAS Then
                CalculateDisplayId()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "UpdateDgvCharacteristicsDisplayId", MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub CbDecimalPlaces_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbDecimalPlaces.SelectedIndexChanged
        Try
            If formIsLoaded Then
                Dim cb As ComboBox = CType(sender, ComboBox)
                ' The selected position itself is stored as the setting, so picking the item at
                ' index 3 stores DecimalPlaces = 3, and the property grid is redrawn with that
                ' precision.
                AppSettings.Advanced.DecimalPlaces = cb.SelectedIndex
                Dim dgv As DataGridView = DgvCharacteristics
                If dgv.RowCount > 0 Then
                    ' Like the other handlers, the grid row is mapped through SelectedCharIndex.
                    Dim charIndex As Integer = SelectedCharIndex(dgv, dgv.CurrentCell.RowIndex)
                    FillDgvCharProperties(DgvCharacteristicProperties, charIndex)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "CbDecimalPlaces_SelectedIndexChanged", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' The action limit is applied when the text box loses focus rather than on every keystroke;
    ''' each characteristic's Quantity is recomputed, then PrepareData rebuilds the data.
    ''' </summary>
    Private Sub TbActionLimit_LostFocus(sender As Object, e As EventArgs) Handles TbActionLimit.LostFocus
        If formIsLoaded AndAlso AllDimensions IsNot Nothing AndAlso AllDimensions(ListIndex).Characteristics.Count > 0 Then
            For Each charItem As Characteristic In AllDimensions(ListIndex).Characteristics
                charItem.Quantity = GetQuantity(charItem)
            Next
            PrepareData()
        End If
    End Sub

#End Region


#Region " Gerenal Traces "


#Region " Trace Fields for ascii output "
#End Region

#Region " Trace fields for Excel output "
    ''' <summary>
    ''' triggered after X-Design1 headers were entered or changed 
    ''' </summary>
    ''' <param name="dgv">Datagrid with headers</param>
    ''' <remarks></remarks>
    Private Sub XlHeaderTraces_CellEndEdit(dgv As DataGridView)
        ' A new XlTraceFields collection is built from the grid rows on every edit, so rows
        ' removed from the grid drop out of the report's header fields.
        Try
            ' Header of Excel-Design 1
            Dim trcKeys As New XlTraceFields()

            For Each row As DataGridViewRow In dgv.Rows
                ' A row is taken only when its name cell is non-blank and both the column cell (2)
                ' and the row cell (3) hold values; incomplete rows are skipped silently.
                If Not String.IsNullOrWhiteSpace(row.Cells(0)?.FormattedValue.ToString) Then
                    Dim headerName As String = row.Cells(0).Value.ToString
                    If Not String.IsNullOrWhiteSpace(headerName) Then
                        If row.Cells(2)?.Value IsNot Nothing Then
                            If row.Cells(3)?.Value IsNot Nothing Then
                                ' Duplicates are detected against entries already added: for
                                ' QUINDOS import the header name is compared with their XlRow,
                                ' otherwise with their XlColumn, and a row that matches is not
                                ' added again.
                                Dim isInList As Boolean = If(AppSettings.Import = ImportType.QUINDOS,
                                                             trcKeys.HeaderTraceFields?.Any(Function(x) x.XlRow = headerName),
                                                             trcKeys.HeaderTraceFields?.Any(Function(x) x.XlColumn = headerName)).Value
                                If Not isInList Then
                                    trcKeys.HeaderTraceFields.Add(New XlHeaderTraceField() With {
                                        .Name = headerName,
                                        .Use = CBool(row.Cells(1).Value),
                                        .XlColumn = row.Cells(2).Value.ToString,
                                        .XlRow = row.Cells(3).Value.ToString})
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' The rebuilt list replaces the header traces of the Excel report, then DgvHeader is
            ' refilled from it.
            ExcelReport.TraceFields.HeaderTraceFields = trcKeys.HeaderTraceFields
            FillHeaderTraces(DgvHeader)
        Catch ex As Exception
            WriteErrorMessage(ex, True, "XlHeaderTraces_CellEndEdit", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' set value for BookName, SheetName and MeasNumber 
    ''' </summary>
    Private Sub DgvXlGeneralTraces_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DgvXlGeneralTraces.CellEndEdit
        Try
            Dim dgv As DataGridView = CType(sender, DataGridView)

            ' General traces start empty on every edit, so a field with no matching row stays
            ' Nothing.
            ExcelReport.TraceFields.GeneralTraceFields = New GenTraceFields

            ' The labels in the first column are matched against these localized strings, so
            ' matching depends on the current UI language.
            Dim bN As String = LangString("DgvTracesCb1", False)
            Dim sN As String = LangString("DgvTracesCb2", False)
            Dim mN As String = LangString("DgvTracesCb3", False)

            For Each row As DataGridViewRow In dgv.Rows
                With ExcelReport.TraceFields.GeneralTraceFields
                    ' Rows are matched by their displayed label; if two rows carry the same label,
                    ' the later row's value wins.
                    Select Case row.Cells(0).FormattedValue?.ToString()
                        Case bN
                            .BookName = row.Cells(1).FormattedValue?.ToString()
                        Case sN
                            .SheetName = row.Cells(1).FormattedValue?.ToString()
                        Case mN
                            .MeasNumber = row.Cells(1).FormattedValue?.ToString()
                    End Select
                End With
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, "DgvXlGeneralTraces_CellEndEdit", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' activate editing mode for first column
    ''' </summary>
    Private Sub DgvXlGeneralTraces_CurrentCellChanged(sender As Object, e As EventArgs) Handles DgvXlGeneralTraces.CurrentCellChanged
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If Not IsNothing(dgv.CurrentCell) Then
            ' Row 0 and columns other than the first are left alone; for the other rows the editor
            ' opens at once with its drop-down shown.
            If dgv.CurrentCell.ColumnIndex = 0 AndAlso dgv.CurrentCell.RowIndex > 0 Then
                dgv.BeginEdit(False)
                ' The cast requires column 0 to be a combo box column; this handler has no Try
                ' block, so a failure here is not caught.
                CType(dgv.EditingControl, DataGridViewComboBoxEditingControl).DroppedDown = True
            End If
        End If
    End Sub

#End Region


#End Region


#Region " Ascii Output "

    Private Sub TbOutputPath_TextChanged(sender As Object, e As EventArgs) Handles TbOutputPath.TextChanged
        If formIsLoaded Then
            Dim tb As TextBox = CType(sender, TextBox)
            ' The path is remembered only when the folder exists, so partly typed paths never
            ' overwrite LastPathAscii.
            If Directory.Exists(tb.Text) Then
                My.Settings.LastPathAscii = tb.Text
            End If
        End If
    End Sub

    Private Sub SetAscDataBindings()
        Try
            Dim cbControl As CustomComboBox = Nothing
            ' The combo boxes in the file-name panel set how many name parts exist.
            Dim nameCtrl = TlpAsciiOutputFile.Controls.
                OfType(Of ComboBox)().
                ToArray()

            If AsciiReport.OutputFile Is Nothing OrElse AsciiReport.OutputFile.Name Is Nothing Then
                ' When no output file or name list exists, one is created with one empty part per
                ' combo box; for example, three combo boxes give Name = {"", "", ""}.
                AsciiReport.OutputFile = New OutFile() With {
                .Name = nameCtrl.Select(Function(x) String.Empty).ToList()
            }
            End If

            With AsciiReport.OutputFile
                ' The name-part combo boxes are wired to the Name list before the other bindings.
                SetOutputFileNameSource(TlpAsciiOutputFile, .Name)

                With TbOutputPath
                    Dim outputPath = LangString("Hint_OutputPath", False)
                    .Hint = outputPath
                    ' Every binding is cleared before it is added, so the method can run again
                    ' without a duplicate binding on the same property, which Windows Forms
                    ' rejects.
                    .DataBindings.Clear()
                    ' OnPropertyChanged pushes each edit into AsciiReport.OutputFile at once, not
                    ' only when the control is validated.
                    .DataBindings.Add("Text", AsciiReport.OutputFile, "Path", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                '----------------------------------------------------------------
                ' X-Output file extension
                cbControl = CbAsciFileExtension
                With cbControl
                    .DataBindings.Clear()
                    ' A stored extension that is not in the list is added first, so the bound Text
                    ' can show it.
                    If Not .Items.Contains(AsciiReport.OutputFile.FileExtension) Then
                        .Items.Add(AsciiReport.OutputFile.FileExtension)
                    End If
                    .DataBindings.Add("Text", AsciiReport.OutputFile, "FileExtension", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                '------------------------------------------------------------------------------
                ' Output file separator
                cbControl = CbOutputFileSeparator
                With cbControl
                    .DataBindings.Clear()
                    ' Separator choices come from OutputFileNameSeparatorSource through a
                    ' BindingSource, with Key as the value and Value as the shown text, while the
                    ' binding writes the control's Text to Separator.
                    .DataSource = New BindingSource(OutputFileNameSeparatorSource(), Nothing)
                    .ValueMember = "Key"
                    .DisplayMember = "Value"
                    .DataBindings.Add("Text", AsciiReport.OutputFile, "Separator", True, DataSourceUpdateMode.OnPropertyChanged)
                End With

                '------------------------------------------------------------------------------
                ' Option use feature name counter in output file name
                With ChbUseOutputFileCounter
                    .DataBindings.Clear()
                    .DataBindings.Add("Checked", AsciiReport.OutputFile, "UseCounter", True, DataSourceUpdateMode.OnPropertyChanged)
                End With
            End With

            '-----------------------------------------------------------------------------
            ' Feature filter of output file
            cbControl = CbFeatureFilterAscii
            With cbControl
                .DataBindings.Clear()
                ' The feature filter is stored as the list position of the selected item, so the
                ' item order must match the values FeatureFilter expects.
                .DataBindings.Add("SelectedIndex", AsciiReport, "FeatureFilter", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            '--------------------------------------------------------------------------------------
            ' x-Output file seperator
            cbControl = CbAsciiFileSeparator
            With cbControl
                .DataBindings.Clear()
                ' The data source is cleared before a new list is assigned.
                .DataSource = Nothing
                Dim operators As New List(Of String) From {
                         ",", ";", "|"
                         }

                ' The default choices are comma, semicolon and pipe; a custom stored separator is
                ' appended, so a stored tab yields four entries and the bound Text still finds it.
                If Not operators.Contains(AsciiReport.Separator) Then
                    operators.Add(AsciiReport.Separator)
                End If

                .DataSource = operators
                .DataBindings.Add("Text", AsciiReport, "Separator", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            '-------------------------------------------------------------------------------
            With TbInvAsc
                .DataBindings.Clear()
                .DataBindings.Add("Text", AsciiReport, "SkippedChar", True, DataSourceUpdateMode.OnPropertyChanged)
            End With

            ' With all bindings in place, the example label is refreshed from the current output
            ' file settings.
            UpdateLblOutputFileExample()
        Catch ex As Exception
            WriteErrorMessage(ex, True, "SetAscDataBindings", MessageBoxIcon.Hand)
        End Try
    End Sub

#End Region

#Region " Excel Output "

    ''' <summary>
    ''' open explorer window to specify output path
    ''' </summary>
    Private Sub BtXlOutputPath_MouseDown(sender As Object, e As MouseEventArgs) Handles BtXlOutputPath.MouseDown
        Try
            ' Only a left-button press opens the folder dialog, which starts in the last Excel
            ' folder.
            If e.Button = MouseButtons.Left Then
                Dim dialogTitle = LangString("FolderBrowserTitle", False)
                Dim odf As New Engine.OpenFolderDialog With {
                    .Title = dialogTitle,
                    .InitialDirectory = My.Settings.LastPathExcel
                    }

                If odf.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The chosen folder is saved as LastPathExcel and written into the text box;
                    ' bindings are created only when no Excel output file exists yet.
                    My.Settings.LastPathExcel = odf.SelectedPath
                    TbXlOutputPath.Text = odf.SelectedPath
                    If ExcelReport.OutputFile Is Nothing Then
                        SetXlDataBindings()
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "BtXlOutputPath_MouseDown", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' triggered, when X-Design changed 
    ''' </summary>
    Private Sub CbXlDesignType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbXlDesignType.SelectedIndexChanged
        ' Events raised during loading, and a reselection of the current design, do nothing, so
        ' existing Excel settings are kept.
        If Not formIsLoaded Then Return

        Dim xlKey As XlDesignType = GetSelectedXlDesignType(CbXlDesignType)
        If xlKey = ExcelReport.DesignType Then Return

        ' refresh ExcelData object
        ExcelReport = New ExcelDesign()

        ' After the report object is replaced, the report data grid, general traces, part rows and
        ' bindings are refreshed in this order so every control reflects the new object.
        FillDgvReportData("")
        FillGeneralExcelTraces(Nothing)
        ShowHideXlPartRows()
        SetXlDataBindings()
        ' For design 1 the general traces are reset to an empty set after binding.
        If ExcelReport.DesignType = XlDesignType.XlDesign1 Then
            ExcelReport.TraceFields.GeneralTraceFields = New GenTraceFields()
        End If
    End Sub

#End Region

#Region " Output File counter "

    Private Sub CbXlOutputFileSeparator_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbXlOutputFileSeparator.SelectedIndexChanged
        If Not formIsLoaded Then Return
        ' A change of separator rebuilds the example file name.
        UpdateLbXlOutputFileExample()
    End Sub

    Private Sub ChbUseXlOutputFileCounter_CheckStateChanged(sender As Object, e As EventArgs) Handles ChbUseXlOutputFileCounter.CheckStateChanged
        If Not formIsLoaded Then Return
        ' Switching the counter on or off adds or removes the "0001" part of the example.
        UpdateLbXlOutputFileExample()
    End Sub

    ''' <summary>
    ''' Create the file example name, for Excel output 
    ''' </summary>
    Private Sub UpdateLbXlOutputFileExample()
        Try
            ' Only design 2 shows an example name; for other designs the label is left as it is.
            If ExcelReport?.DesignType = XlDesignType.XlDesign2 Then
                ' Excel output file name filter on/off, Excel2-Design, else if Excel did not change.
                Dim fileNameExample As String = Nothing
                With LbXlOutputFileNameExample
                    ' The null-conditional read gives Nothing when no output file exists, and
                    ' String.Join treats a Nothing separator as an empty string.
                    Dim outputFileSeparator As String = ExcelReport.OutputFile?.Separator

                    Dim cmbCtrl = TlpXlOutputFile.Controls.
                        OfType(Of ComboBox)().
                        ToArray()

                    '-------------------------------------------------------------------------
                    ' output file name

                    Dim resources As New ResourceManager(GetType(FormFirst))
                    ' The caption is read again from the form's resources in the UI culture each
                    ' time, so the example replaces the previous one instead of being appended to
                    ' it.
                    Dim labelText As String = CStr(resources.GetObject("LbXlOutputFileNameExample.Text", System.Globalization.CultureInfo.GetCultureInfo(UICultureName)))

                    .Text = labelText

                    ' The key of the measurement date item is read in the invariant culture so it
                    ' compares equal to the data source keys.
                    Dim item3 = My.Resources.ResourceManager.GetString("CbXlOutputFileNameItem3", Globalization.CultureInfo.InvariantCulture)

                    ' Empty name parts are dropped before the example is built.
                    Dim items As List(Of String) = ExcelReport.OutputFile.Name.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList()
                    Dim dct = OutputFileNameDataSource(cmbCtrl, "CbXlOutputFileNameItem").
                        Where(Function(x) Not String.IsNullOrEmpty(x.Key)).
                        ToDictionary(Function(k) k.Key, Function(v) v.Value)

                    For i As Integer = 0 To items.Count - 1
                        Dim item = items(i)
                        ' Each part is looked up by its stored key; with no match, kv is the
                        ' default pair whose Key and Value are Nothing, so the part keeps its own
                        ' text.
                        Dim kv = dct.FirstOrDefault(Function(kvp) kvp.Key.Equals(item))

                        ' The measurement date part is replaced by the text of the date format
                        ' example label.
                        If kv.Key?.Equals(item3) Then
                            ' i.e. measdate
                            items(i) = item.Replace(item, LbDateFormatExample.Text)
                        Else
                            ' Replacing the whole string with itself as the search text makes the
                            ' result the mapped value; parts are never empty here, so Replace
                            ' never gets an empty search string.
                            items(i) = item.Replace(item, If(kv.Value, item))
                        End If
                    Next

                    ' add default counter value
                    If (ExcelReport.OutputFile?.UseCounter).GetValueOrDefault Then
                        ' "0001" stands for the counter at the end of the name.
                        items.Add("0001")
                    End If

                    ' Blank parts are skipped before joining; for example, parts "Part" and the
                    ' date example with "_" and the counter give "Part_<date example>_0001".
                    fileNameExample = String.Join(outputFileSeparator, items.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))
                    If Not String.IsNullOrWhiteSpace(fileNameExample) Then
                        ' The joined name is run through CleanFilename with "_" and gets ".xlsx";
                        ' if nothing remains, the label keeps only its caption.
                        fileNameExample = CleanFilename(fileNameExample, "_") & ".xlsx"
                        .Text = $"{labelText}   {fileNameExample}"
                    End If
                End With
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "UpdateLbXlOutputFileExample", MessageBoxIcon.Hand)
        End Try
    End Sub

#End Region

End Class
