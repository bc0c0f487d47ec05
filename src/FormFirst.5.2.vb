' Runs the settings page and the main form's filter and report controls: the traffic-light picture
' boxes (Ampel), the characteristics grid, the ASCII output-file name preview and the Excel report
' design grid. A click on a light toggles its Fixed3D border, which SelectedQuantity turns into a
' quantity code; FillCharsDependsQuantity then refills the list, and RecolorAmpelBorder colours
' the matching text boxes once the form is loaded. Methods share form-level state: FormIsLoaded
' and SettingsPageLoaded guard work during start-up, ListIndex picks the active entry of
' myDimensions, and FromUserChanged is set True by ChangeDesign and cleared at the end of
' FillDgvReportData. AppSettings, AsciiReport and ExcelReport hold the values that the controls
' read and write.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO

Imports VelviLin.Mdl_Variables
Imports VelviLin.CustControl

Imports Engine
Imports System.Text

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The first call fills the three QDAS id combo boxes from AppSettings.General.QdasIdFrom
    ''' (controls 1 to 3 read indices 0 to 2) and loads the ASCII config, while later calls only
    ''' clear the selection of the grids; both paths then refill the Excel traces, the header traces
    ''' and the file name preview.
    ''' </summary>
    Private Sub LoadSettingsPage()
        Try
            If SettingsPageLoaded = True Then
                ' Clear DGV selection
                Dim SettingsPageDgv = From dgv In TlpSettings.Controls.Cast(Of Object)
                                      Where TypeOf dgv Is DataGridView
                                      Select dgv
                ' Only grids placed directly in TlpSettings are reached, since the query reads
                ' TlpSettings.Controls and not nested containers.
                For Each DgvItem As DataGridView In SettingsPageDgv
                    DgvItem.ClearSelection()
                    DgvItem.CurrentCell = Nothing
                Next
            Else
                ' Load settings
                For i As Integer = 1 To 3
                    ' The control name is built by number, e.g. i = 2 gives "CbIdFrom2"; if no
                    ' such control exists CType yields Nothing and the next line throws, which the
                    ' Catch reports.
                    Dim CbIdFrom As ComboBox = CType(TlpQdas.Controls("CbIdFrom" & i), ComboBox)
                    CbIdFrom.Text = AppSettings.General.QdasIdFrom(i - 1)
                Next

                LoadAsciiConfig(AppSettings?.ASCII?.AsciiConfigFile, False)

            End If

            FillGeneralExcelTraces(Mdl_Language.XlTFSource)

            FillXlHeaderTraces()

            UpdateLblOutputFileExample()

            ' Set only after every step succeeded, so an exception leaves it False and the next
            ' visit repeats the full load.
            SettingsPageLoaded = True

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

#Region "Ampel"

    ''' <summary>
    ''' All five lights share this handler: a click toggles the clicked box between Fixed3D
    ''' (selected) and None; the box whose Tag is "0" deselects all others, and any other box
    ''' deselects PboxAll.
    ''' </summary>
    Private Sub PbAmpel_Click(sender As Object, e As EventArgs) Handles PboxGreen.Click, PboxYellow.Click, PboxRed.Click, PboxAll.Click, PboxInvalid.Click
        Try
            Dim PboxSelected As PictureBox = DirectCast(sender, PictureBox)
            Dim NoneBorder As BorderStyle = BorderStyle.None
            Dim FixedBorder As BorderStyle = BorderStyle.Fixed3D

            Select Case PboxSelected.BorderStyle
                Case FixedBorder
                    PboxSelected.BorderStyle = NoneBorder
                Case Else
                    PboxSelected.BorderStyle = FixedBorder
            End Select

            Dim PicBoxList As List(Of PictureBox) = PanAmpel.Controls.OfType(Of PictureBox).ToList

            ' Tag must be set on every light, otherwise ToString on Nothing throws and the Catch
            ' reports it.
            Select Case PboxSelected.Tag.ToString
                Case "0"
                    For Each PicBox As PictureBox In PicBoxList
                        If PicBox.Tag.ToString <> "0" Then
                            PicBox.BorderStyle = NoneBorder
                        End If
                    Next
                Case Else
                    PboxAll.BorderStyle = NoneBorder
            End Select

            ' First crystal of Ampel must be unselected by starting the software. 
            ' Therefore Qty must be "1" also when the user does not click on Ampel.
            ' The same must need to happend when the user selects more than 3 crystals.
            ' Then Qty = "3" ist the highest possibility.
            ' Therefore in FillCharsDependsQuantity, the first crystal will be always selected (check the region "Selection of crystals")

            FillCharsDependsQuantity(False)

            ' During start-up the borders stay unchanged, and only the list is refilled.
            If FormIsLoaded = True Then
                RecolorAmpelBorder()
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Pairs lights and CustomTextBoxes by their numeric Tag order, so each text box must share the
    ''' Tag of its light; a selected light gives its text box a gray (light theme) or AliceBlue
    ''' border, an unselected one gives it the light's own BackColor. Fewer text boxes than lights
    ''' raises an index error, caught below.
    ''' </summary>
    Private Sub RecolorAmpelBorder()
        Try
            Dim PicBoxList As List(Of PictureBox) = PanAmpel.Controls.OfType(Of PictureBox).OrderBy(Function(x) Val(x.Tag)).ToList
            Dim TxtBoxList As List(Of CustomTextBox) = PanAmpel.Controls.OfType(Of CustomTextBox).OrderBy(Function(x) Val(x.Tag)).ToList

            ' IIf returns Object, hence the CType back to Color.
            Dim GrayColor As Color = CType(IIf(AppSettings.General.ThemeLight, Color.Gray, Color.AliceBlue), Color)

            For i As Integer = 0 To PicBoxList.Count - 1
                TxtBoxList(i).BorderColor = CType(IIf(PicBoxList(i).BorderStyle = BorderStyle.Fixed3D, GrayColor, PicBoxList(i).BackColor), Color)
            Next

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

#End Region

#Region "Characteristics"

    ''' <summary>
    ''' Appends one row: column 0 is the 1-based row number (RowCount after the add), column 1 the
    ''' quantity colour, column 2 a checked box, column 3 the display id and column 4 the zero-based
    ''' dimension index read by the click and key handlers.
    ''' </summary>
    Private Sub FillChars(myChar As ClsCharacteristics)
        Try
            With DgvCharacteristics
                .SuspendLayout()
                .Rows.Add()

                .Rows(.RowCount - 1).Cells(0).Value = .RowCount
                .Rows(.RowCount - 1).Cells(1).Style.BackColor = CellColor(myChar)
                .Rows(.RowCount - 1).Cells(2).Value = True
                .Rows(.RowCount - 1).Cells(3).Value = myChar.DisplayID

                ' Dim name CharNumber is just a number with +1 to the list index. 
                ' Within the forms of main settings, the drop down begins with descending products (and not with characteristic properties!).
                ' Products are not within the dimensions list (only the first product).
                ' The first controll fill lists. The first element is well described.
                ' So Charnumber is to add for selecting the right characteristic in this list
                '(only one dimension to write in the file (combined product with CharNumber = 1)).
                .Rows(.RowCount - 1).Cells(4).Value = myChar.DimNumber - 1

                .ResumeLayout()
            End With

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Maps quantity 1, 2 and 3 to green, yellow and red, like the lights; any other quantity shows
    ''' Silver.
    ''' </summary>
    Private Function CellColor(myChar As ClsCharacteristics) As Color
        Select Case myChar.Quantity
            Case 1
                Return Color.FromArgb(0, 192, 0)
            Case 2
                Return Color.Yellow
            Case 3
                Return Color.Red
            Case Else
                Return Color.Silver
        End Select
    End Function

    ''' <summary>
    ''' Collects the Tags of all Fixed3D lights, sorts them numerically in descending order, drops
    ''' the smallest when more than one is selected and either "0" is among them or more than three
    ''' are, then joins the digits into one integer; with nothing selected it returns -1. Example:
    ''' Tags 1 and 3 give "3","1" and 31; Tags 0, 1 and 2 give "2","1","0", the "0" is dropped and
    ''' 21 results.
    ''' </summary>
    Private Function SelectedQuantity() As Integer
        Dim _qty As Integer = -1
        Try
            ' Build an array from the selected characteristic index items of the amper symbols.
            ' The quantity value is the characteristic index plus 1 (index of list starts at 0).
            ' E.g. X-Width has CType(0) and makes quantity value 1. 
            ' Characteristic index can also be a combination of quantities
            ' e.g. "1", "2", "12", "123"
            ' The sorted list (highest index - quantity - first) will join to a number
            ' MySelectedCharacteristics 321 means, characteristic at index 3, 2 and 1 are selected.
            ' Quantity must be reduced to the lowest number: 123 - 3 = 021. This zero will be removed to "21".
            ' In case of all three characteristics are selected, the lasr number of the array will be removed.

            ' Possible characteristic quantities: 1  2  12  21  123  321
            ' Removed:                            0  0  0   1   3    2

            Dim MySelectedCharacteristics As New List(Of String)

            MySelectedCharacteristics = (From pBox In PanAmpel.Controls.OfType(Of PictureBox).ToList
                                         Where pBox.BorderStyle = BorderStyle.Fixed3D
                                         Select CType(pBox.Tag, String)).ToList

            ' A Tag that is not an integer throws here, so _qty stays -1 and QuantityIndex is left
            ' unchanged.
            MySelectedCharacteristics = (From s In MySelectedCharacteristics
                                         Order By CType(s, Integer) Descending).ToList

            If MySelectedCharacteristics.Count > 0 Then
                If MySelectedCharacteristics.Count > 1 Then
                    If MySelectedCharacteristics.Count > 3 Or MySelectedCharacteristics.Contains("0") Then
                        MySelectedCharacteristics.RemoveAt(MySelectedCharacteristics.Count - 1)
                    End If
                End If
                ' E.g. "3","2","1" joins to "321" and converts to 321.
                _qty = CType(String.Join("", MySelectedCharacteristics), Integer)
            End If

            ' Stored even when it is -1, so the setting always reflects the current lights.
            AppSettings.General.QuantityIndex = _qty

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

        Return _qty
    End Function

    ''' <summary>
    ''' A click on any data row selects that whole row and loads the property grid for the dimension
    ''' index kept in column 4; clicks on the header row (index -1) are ignored.
    ''' </summary>
    Private Sub DgvCharacteristics_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DgvCharacteristics.CellMouseClick
        Try
            If e.RowIndex > -1 Then
                Dim DgvSender As DataGridView = CType(sender, DataGridView)

                DgvSender.ClearSelection()
                DgvSender.Rows(e.RowIndex).Selected = True

                Dim Dimension As Integer = CInt(DgvSender.Rows(e.RowIndex).Cells(4).Value)

                DgvCharValuesFill(DgvCharacteristicProperties, Dimension)
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Reads EditedFormattedValue because, during CellContentClick, a check box's new state is not
    ''' yet committed to Value. The flag is written to myDimensions(ListIndex).ca at the row's
    ''' column 4 index, so ListIndex must point at the file whose rows are shown.
    ''' </summary>
    Private Sub DgvCharacteristics_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvCharacteristics.CellContentClick
        Try
            If e.RowIndex > -1 Then
                Dim DgvSender As DataGridView = CType(sender, DataGridView)
                If TypeOf DgvSender.CurrentCell Is DataGridViewCheckBoxCell Then
                    ' Needs a cell to the right, because selection moves to the next column.
                    If e.ColumnIndex < DgvSender.ColumnCount - 1 Then
                        DgvSender.Item(e.ColumnIndex + 1, e.RowIndex).Selected = True

                        Dim CharIsSelected As Boolean = CType(DgvSender.Item(2, e.RowIndex).EditedFormattedValue, Boolean)
                        Dim Dimension As Integer = CInt(DgvSender.Rows(e.RowIndex).Cells(4).Value)

                        myDimensions(ListIndex).ca(Dimension).Selected = CharIsSelected
                    End If
                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' KeyDown fires before the grid moves its current row, so the properties of the row above or
    ''' below, which the arrow key is about to reach, are loaded in advance; at the first or last
    ''' row nothing is loaded.
    ''' </summary>
    Private Sub DgvCharacteristics_KeyDown(sender As Object, e As KeyEventArgs) Handles DgvCharacteristics.KeyDown
        Dim DgvSender As DataGridView = CType(sender, DataGridView)

        Try
            If DgvSender.RowCount > 1 Then
                Select Case e.KeyCode
                    Case Keys.Up
                        If DgvSender.CurrentRow.Index <> 0 Then
                            Dim Dimension As Integer = CInt(DgvSender.Rows(DgvSender.CurrentRow.Index - 1).Cells(4).Value)
                            DgvCharValuesFill(DgvCharacteristicProperties, Dimension)
                        End If
                    Case Keys.Down
                        If DgvSender.CurrentRow.Index <> DgvSender.RowCount - 1 Then
                            Dim Dimension As Integer = CInt(DgvSender.Rows(DgvSender.CurrentRow.Index + 1).Cells(4).Value)
                            DgvCharValuesFill(DgvCharacteristicProperties, Dimension)
                        End If
                End Select
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Clears all light borders and the text of every TextBox in the panel; the quantity list is
    ''' not refilled here.
    ''' </summary>
    Private Sub ResetAmpel()
        Try
            For Each picBox As PictureBox In PanAmpel.Controls.OfType(Of PictureBox)
                picBox.BorderStyle = BorderStyle.None
            Next
            For Each txtBox As TextBox In PanAmpel.Controls.OfType(Of TextBox)
                txtBox.Text = ""
            Next

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub BtBatch_Click(sender As Object, e As EventArgs) Handles BtBatch.Click
        My.Forms.FormBatch.Show()
    End Sub


#End Region


#Region "ASCII Setup"


    ''' <summary>
    ''' Every finished cell edit rebuilds the ASCII source from the whole grid.
    ''' </summary>
    Private Sub DgvAsciiValues_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DgvAsciiValues.CellEndEdit
        Try
            RecreateAsciiSource(DgvAsciiValues)

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' When the current cell moves to column 0, it enters edit mode, opens the combo box drop-down
    ''' and writes the 1-based row number into the row header (row index 9 shows "10"). Column 0
    ''' must be a combo box column, otherwise the editing-control cast throws.
    ''' </summary>
    Private Sub DgvAsciiValues_CurrentCellChanged(sender As Object, e As EventArgs) Handles DgvAsciiValues.CurrentCellChanged
        Try
            Dim DgvSender As DataGridView = CType(sender, DataGridView)

            ' When CurrentCell is Nothing this comparison gives Nothing, which the If below treats
            ' as False.
            Dim IsFirstColumn As Boolean? = DgvSender.CurrentCell?.ColumnIndex = 0

            If IsFirstColumn AndAlso
                DgvSender.CurrentCell?.RowIndex > -1 AndAlso
                IsFirstColumn.HasValue = True Then

                DgvSender.BeginEdit(False)
                Dim RowSelected As String = (DgvSender.CurrentCell.RowIndex + 1).ToString
                DgvSender.Rows(DgvSender.CurrentCell.RowIndex).HeaderCell.Value = RowSelected
                CType(DgvSender.EditingControl, DataGridViewComboBoxEditingControl).DroppedDown = True

                Dim sizeOfSelectedRowNumber As Size = TextRenderer.MeasureText(RowSelected, DgvSender.Font)
                ' The header width only grows: it widens to the text width plus 35 pixels but
                ' never shrinks.
                If DgvSender.RowHeadersWidth < sizeOfSelectedRowNumber.Width + 35 Then
                    DgvSender.RowHeadersWidth = sizeOfSelectedRowNumber.Width + 35
                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Ignored until the form is loaded; a missing dot is prefixed, so "csv" is stored as ".csv".
    ''' </summary>
    Private Sub CbAsciFileExtension_TextChanged(sender As Object, e As EventArgs) Handles CbAsciFileExtension.TextChanged
        If FormIsLoaded = True Then
            Dim CbSender As ComboBox = CType(sender, ComboBox)
            AsciiReport.OutputFile.FileExtension = CbSender.Text
            If AsciiReport.OutputFile.FileExtension.StartsWith(".") = False Then
                AsciiReport.OutputFile.FileExtension = "." & AsciiReport.OutputFile.FileExtension
            End If
            UpdateLblOutputFileExample()
        End If
    End Sub

    ''' <summary>
    ''' Ignored until the form is loaded; otherwise the separator is stored and the preview
    ''' refreshed.
    ''' </summary>
    Private Sub CbOutputFileSeparator_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbOutputFileSeparator.SelectedIndexChanged
        If FormIsLoaded = True Then
            Dim CbSender As ComboBox = CType(sender, ComboBox)
            AsciiReport.OutputFile.Separator = CbSender.Text
            UpdateLblOutputFileExample()
        End If
    End Sub

    ''' <summary>
    ''' Ignored until the form is loaded; otherwise the counter flag is stored and the preview
    ''' refreshed.
    ''' </summary>
    Private Sub ChbUse4Digits_CheckedChanged(sender As Object, e As EventArgs) Handles ChbUseOutputFileCounter.CheckedChanged
        If FormIsLoaded = True Then
            Dim ChbSender As CheckBox = CType(sender, CheckBox)
            AsciiReport.OutputFile.UseCounter = ChbSender.Checked
            UpdateLblOutputFileExample()
        End If
    End Sub

    ''' <summary>
    ''' Builds the preview from the combo boxes CbOutputFileName1 to MaxCbxOutputFileName, skipping
    ''' missing ones and those at index 0 or none, each part followed by the separator. Example with
    ''' separator "_", parts "Part" and the date, counter off: "Part_&lt;date&gt;_" loses its
    ''' trailing "_" and gets the extension; with the counter on it ends "_0001".
    ''' </summary>
    Private Sub UpdateLblOutputFileExample()
        Try
            Dim fileName As String = ""
            Dim sep As String = CbOutputFileSeparator.Text
            Dim resource As New Resources.ResourceManager(GetType(FormFirst))

            ' The label's base text comes from the form's resources for the current UICulture, not
            ' from the control.
            Dim _description As String = CType(resource.GetObject("LblOutputFileNameExample.Text", System.Globalization.CultureInfo.GetCultureInfo(UICulture)), String)
            Dim _fileNameList As List(Of String) = Mdl_Language.SetAscOutputFileNameCb

            For i As Integer = 1 To MaxCbxOutputFileName
                Dim cb As ComboBox = CType(TlpAsciiOutputFile.Controls("CbOutputFileName" & i), ComboBox)
                If cb IsNot Nothing Then
                    If cb.SelectedIndex > 0 Then
                        Select Case cb.Text
                            ' Matched by display text, so entries 4 and 5 of the language list
                            ' must equal the combo item texts.
                            Case _fileNameList(4) 'FileDate
                                fileName += GetDate(Now) & sep
                            Case _fileNameList(5) 'FileTime
                                fileName += Now.ToString(CultureInfo.InvariantCulture.DateTimeFormat.LongTimePattern) & sep
                            Case Else
                                fileName += cb.Text & sep
                        End Select
                    End If
                End If
            Next

            ' With no part selected the name starts from Nameless.
            If String.IsNullOrEmpty(fileName) Then
                fileName = Nameless & sep
            End If

            If ChbUseOutputFileCounter.Checked = True Then
                Const zeroCounter As String = "0001"
                fileName += zeroCounter
            End If

            ' With an empty separator EndsWith is True but nothing is cut.
            If fileName.EndsWith(sep) = True Then
                fileName = fileName.Substring(0, fileName.Length - sep.Length)
            End If
            ' If AsciiReport or its OutputFile is Nothing, the extension part adds an empty
            ' string.
            fileName = CleanFilename(fileName, "_") & AsciiReport?.OutputFile?.FileExtension

            LblOutputFileNameExample.Text = _description & "   " & fileName

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

#End Region

#Region "Excel"


    ''' <summary>
    ''' Empties the grid, then adds one key/value row per dictionary entry; passing Nothing leaves
    ''' it empty, which ChangeDesign uses to clear the traces.
    ''' </summary>
    Private Sub FillGeneralExcelTraces(source As Dictionary(Of String, String))
        Try
            With DgvXlGeneralTraces
                DgvXlGeneralTraces.Rows.Clear()
                If source IsNot Nothing Then

                    For Each itm As KeyValuePair(Of String, String) In source

                        DgvXlGeneralTraces.Rows.Add(itm.Key, itm.Value)

                    Next
                End If

                .ClearSelection()
                .CurrentCell = Nothing
            End With

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

#End Region


#Region "Reset"


    Private Sub BtResetSettings_Click(sender As Object, e As EventArgs) Handles BtResetSettings.Click
        Try
            Dim MsgTxt As String = LangString("Msg_ResetSettings")

            ' Only Yes resets; No is the default button, and Cancel also leaves the settings
            ' unchanged.
            If ShowOnTop(MsgTxt,
                               FormTitle(False, False),
                               MessageBoxButtons.YesNoCancel,
                               MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

                ' The settings object is replaced before LoadSettings pushes the values into the
                ' controls.
                AppSettings = JsonHandling.Mdl_JsonHandling.GetAppSettings(SettingsFile, True)

                LoadSettings()
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' ChangedIndex is taken before ListIndex is overwritten, because ListIndex is the form-wide
    ''' index into myDimensions used by other handlers.
    ''' </summary>
    Private Sub CbFileName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbFileName.SelectedIndexChanged
        Try
            Dim CbFileNameSelect As ComboBox = CType(sender, ComboBox)
            Dim ChangedIndex As Boolean = CbFileNameSelect.SelectedIndex <> ListIndex
            ListIndex = CbFileNameSelect.SelectedIndex

            If ListIndex > -1 Then

                If CbFileNameSelect.Items.Count > 1 Then
                    ' With one file the list cannot drop down, and the box is shown in Simple
                    ' style.
                    CbFileNameSelect.DropDownStyle = ComboBoxStyle.DropDown
                Else
                    CbFileNameSelect.DropDownStyle = ComboBoxStyle.Simple
                End If

                If ChangedIndex = True OrElse CbFileNameSelect.Items.Count = 1 Then
                    ' If there are traces only of one file, but these traces contains different property traces (e.g. different dates)  
                    ' then only one file name in the file list but more than one array within myDimensions.
                    ' Example: Test1.gge with Dates 2024.03.01, then another file Test1.gge with DateT 2023.01.01 and so on.
                    ' So selected file canges not but the data content of the dimensions array.

                    FillData()
                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

#Region "Excel Report Setup"


    ''' <summary>
    ''' MouseDown fires before the click changes the radio button, so the confirmation in
    ''' ChangeDesign runs first.
    ''' </summary>
    Private Sub RbDimInRows_MouseDown(sender As Object, e As MouseEventArgs) Handles RbDimInRows.MouseDown
        ChangeDesign("Row")
    End Sub

    Private Sub RbDimInColumns_MouseDown(sender As Object, e As MouseEventArgs) Handles RbDimInColumns.MouseDown
        ChangeDesign("Column")
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when a config path longer than 3 characters is shown (the
    ''' placeholder "..." has exactly 3), then rebuilds empty report data in the new format, clears
    ''' the general traces and refills the grid without a config file.
    ''' </summary>
    Private Sub ChangeDesign(designFormat As String)
        If TbConfigFile.Text.Length > 3 Then
            Dim msgTxt As String = LangString("Msg_SwitchDesign")

            If ShowOnTop(msgTxt,
                               FormTitle(False, False),
                               MessageBoxButtons.YesNoCancel,
                               MessageBoxIcon.Question) <> DialogResult.Yes Then
                Exit Sub
            End If
        End If

        CreateEmptyReportData(designFormat)

        ' Stays True only while the grid is refilled; FillDgvReportData sets it False at its end.
        FromUserChanged = True

        FillGeneralExcelTraces(Nothing)

        ShowHideAdvTraceFieldsRow()

        FillDgvReportData("")

        DgvReportData.Select()
    End Sub

    ''' <summary>
    ''' Binds the report list to the grid after making sure it has data, relabels each entry from
    ''' the language list, syncs the design type and radio buttons, and shows the config path or the
    ''' "..." placeholder. The report must have at least as many entries as DescriptionList.
    ''' </summary>
    Private Sub FillDgvReportData(Optional xlConfigFile As String = "")
        Try
            UpdatingOff(DgvReportData, True)

            If ExcelReport.Report.Count = 0 Then
                CreateEmptyReportData("Row")
            End If

            Dim DescriptionList As List(Of String) = Mdl_Language.DescriptReportDesign

            For i As Integer = 0 To DescriptionList.Count - 1
                ExcelReport.Report(i).Description = DescriptionList(i)
                ' The entry at index 6 is forced to Use = True on every fill, whatever was loaded.
                If i = 6 Then ExcelReport.Report(i).Use = True
            Next

            If Not CbExcelDesignType.SelectedItem.Equals(ExcelReport.DesignType) Then
                SetXlsDesignType()
            End If

            With DgvReportData
                .DataSource = ExcelReport.Report

                Select Case ExcelReport.ReportFormat.ToUpper
                    Case "ROW"
                        ' The handler is detached so that setting Checked from code does not run
                        ' RbDimInRows_CheckedChanged.
                        RemoveHandler RbDimInRows.CheckedChanged, AddressOf RbDimInRows_CheckedChanged
                        RbDimInRows.Checked = True
                        AddHandler RbDimInRows.CheckedChanged, AddressOf RbDimInRows_CheckedChanged
                        .Rows(0).Cells(2).Selected = True
                    Case "COLUMN"
                        RemoveHandler RbDimInColumns.CheckedChanged, AddressOf RbDimInColumns_CheckedChanged
                        RbDimInColumns.Checked = True
                        AddHandler RbDimInColumns.CheckedChanged, AddressOf RbDimInColumns_CheckedChanged
                        .Rows(0).Cells(3).Selected = True
                End Select

                .ClearSelection()
                .CurrentCell = Nothing
            End With

            DgvCellsReadOnly()

            ' File.Exists is False for an empty path, so the default call always resets the path
            ' to "..." in the box and in the settings.
            If File.Exists(xlConfigFile) = True Then
                TbConfigFile.Text = xlConfigFile
            Else
                TbConfigFile.Text = "..."
                AppSettings.ExcelReportSetup.ExcelConfigFile = "..."
            End If

            FillXlHeaderTraces()

            FromUserChanged = False

            UpdatingOff(DgvReportData, False)
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

#End Region

End Class
