' Copies edits made in the options panel into the shared report settings (ExcelReport,
' AsciiReport, AppSettings) and manages how the settings table TlpSettings collapses into
' sections. Most option handlers act only once FormIsLoaded is true, so filling the controls
' during load does not write back into the settings. Collapsing relies on SettingsRowsSize:
' GetCollapsing fills it from the designed row heights, CollapsExpandMenu and
' ShowHideAdvTraceFieldsRow restore rows from it, and it is refreshed with the current non-zero
' heights whenever the settings panel is hidden. A section's state is kept both as the button
' glyph, "⌄" for collapsed and "⌃" for expanded, and as a flag in My.Settings.
Imports System.Drawing.Drawing2D
Imports System.Resources
Imports System.IO
Imports Engine

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

#Region "Options"

#Region "General settings"

    ''' <summary>
    ''' Stores the raw SelectedIndex as the Excel feature filter, so the order of the combo box
    ''' items must match the values ExcelReport expects; a cleared selection would store -1.
    ''' </summary>
    Private Sub CbFeatureFilterExcel_SelectedIndexChanged(sender As Object,
                                          e As EventArgs) _
                                      Handles CbFeatureFilterExcel.SelectedIndexChanged
        If FormIsLoaded Then
            Dim comboBox = DirectCast(sender, ComboBox)
            ExcelReport.FeatureFilter = comboBox.SelectedIndex
        End If
    End Sub

    Private Sub TbInvAsc_TextChanged(sender As Object, e As EventArgs) _
        Handles TbInvAsc.TextChanged
        ' Unlike the Excel skipped-character handler below, the ASCII value is stored exactly as
        ' typed, without trimming or a fallback for empty input.
        If FormIsLoaded Then AsciiReport.SkippedChar = DirectCast(sender, TextBox).Text
    End Sub

#End Region

#Region "Ascii"

    Private Sub TbSkipped_TextChanged(sender As Object, e As EventArgs) _
        Handles TbInvXls.TextChanged
        If FormIsLoaded Then
            ' The text is trimmed and an empty result becomes a single space, so this handler
            ' never leaves ExcelReport.SkippedChar empty; for example, typing "  " stores " ".
            ExcelReport.SkippedChar = DirectCast(sender, TextBox).Text.Trim
            If ExcelReport.SkippedChar = "" Then ExcelReport.SkippedChar = " "
        End If
    End Sub

    Private Sub TbAsciiConfig_TextChanged(sender As Object, e As EventArgs) _
        Handles TbAsciiConfig.TextChanged
        ' The path is stored on every keystroke, so partial paths are written to AppSettings while
        ' the user types.
        If FormIsLoaded Then AppSettings.ASCII.AsciiConfigFile = DirectCast(sender, TextBox).Text
    End Sub

#End Region

#Region "Excel"

    Private Sub TbCfgFileReportData_TextChanged(sender As Object, e As EventArgs) _
        Handles TbConfigFile.TextChanged

        If FormIsLoaded Then AppSettings.ExcelReportSetup.ExcelConfigFile = DirectCast(sender, TextBox).Text
    End Sub

    Private Sub CbFeatureFilterAscii_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CbFeatureFilterAscii.SelectedIndexChanged
        If FormIsLoaded Then AsciiReport.FeatureFilter = DirectCast(sender, ComboBox).SelectedIndex
    End Sub

    Private Sub CbAsciiFileSeparator_TextChanged(sender As Object, e As EventArgs) _
        Handles CbAsciiFileSeparator.TextChanged
        ' Uses Text rather than the selected item, so a typed separator is taken as well as one
        ' picked from the list.
        If FormIsLoaded Then AsciiReport.Separator = DirectCast(sender, ComboBox).Text
    End Sub

    ''' <summary>
    ''' The dialog opens at My.Settings.LastPathAscii. The text box and AsciiReport.OutputFile.Path
    ''' change only when the user confirms with OK, and LastPathAscii itself is not updated here.
    ''' </summary>
    Private Sub BtOutputPath_Click(sender As Object, e As EventArgs) Handles BtOutputPath.Click
        Try
            Dim dialogTitle = LangString("FolderBrowserTitle")
            Dim fld As New OpenFolderDialog With {.Title = dialogTitle, .InitialDirectory = My.Settings.LastPathAscii}
            If fld.ShowDialog = DialogResult.OK Then
                TbOutputPath.Text = fld.SelectedPath
                AsciiReport.OutputFile.Path = fld.SelectedPath
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

#End Region

#End Region


#Region "Set environnement"

    ''' <summary>
    ''' CheckedChanged fires on both radio buttons when the choice moves, so only the newly checked
    ''' one acts. Unlike the option handlers above, these two also run while the form is loading.
    ''' Rows gives ExcelColumnFormat = False and ReportFormat "Row", which SetReportImage later
    ''' reads.
    ''' </summary>
    Private Sub RbDimInRows_CheckedChanged(sender As Object, e As EventArgs) _
        Handles RbDimInRows.CheckedChanged
        If DirectCast(sender, RadioButton).Checked Then
            AppSettings.ExcelReportSetup.ExcelColumnFormat = Not DirectCast(sender, RadioButton).Checked
            ExcelReport.ReportFormat = "Row"
            If Not FromUserChanged Then FillDgvReportData("")
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the row handler: ExcelColumnFormat becomes True and ReportFormat "Column"; the
    ''' data grid is refilled only when FromUserChanged is false.
    ''' </summary>
    Private Sub RbDimInColumns_CheckedChanged(sender As Object, e As EventArgs) _
        Handles RbDimInColumns.CheckedChanged
        If DirectCast(sender, RadioButton).Checked Then
            AppSettings.ExcelReportSetup.ExcelColumnFormat = DirectCast(sender, RadioButton).Checked
            ExcelReport.ReportFormat = "Column"
            If Not FromUserChanged Then FillDgvReportData("")
        End If
    End Sub

    ''' <summary>
    ''' Each time the home panel is shown, the preview image is refreshed first and then the config
    ''' path. ShowConfigFile is marshalled to the UI thread when the event arrives from another
    ''' thread, but SetReportImage is called outside that branch.
    ''' </summary>
    Private Sub SplitContHome_VisibleChanged(sender As Object, e As EventArgs) _
        Handles SplitContHome.VisibleChanged
        Try
            If DirectCast(sender, SplitContainer).Visible Then
                SetReportImage()
                If Me.InvokeRequired Then
                    Me.Invoke(Sub()
                                  ShowConfigFile()
                              End Sub)
                Else
                    ShowConfigFile()
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Picks the path for TbCurrentCfg. A start parameter wins only when its Export value matches
    ''' the checked report type and its config parameter is not empty; otherwise the path saved in
    ''' AppSettings is used. Example: RbExcel checked, Export "excel", ExcelConfig empty gives
    ''' ExcelReportSetup.ExcelConfigFile. If neither radio button is checked, the text box is left
    ''' as it is.
    ''' </summary>
    Private Sub ShowConfigFile()

        Try

            Dim config As TextBox = Me.TbCurrentCfg

            Dim rbList = New List(Of RadioButton)
            rbList.Add(Me.RbAscii)
            rbList.Add(Me.RbExcel)

            ' Select Case True runs the first case whose expression is True; rbList(0) is RbAscii
            ' and rbList(1) is RbExcel.
            Select Case True
                Case rbList(0).Checked
                    Select Case StartArgs.StartParameter("Export").ToUpper
                        Case "ASCII", "ASCI"
                            If StartArgs.StartParameter("AsciiConfig") = String.Empty Then
                                ' The null-conditional chain yields Nothing when AppSettings or
                                ' ASCII is missing, which clears the text box instead of throwing.
                                config.Text = AppSettings?.ASCII?.AsciiConfigFile
                            Else
                                config.Text = StartArgs.StartParameter("AsciiConfig")
                            End If
                            Exit Select
                        Case Else
                            config.Text = AppSettings?.ASCII?.AsciiConfigFile
                    End Select
                Case rbList(1).Checked
                    Select Case StartArgs.StartParameter("Export").ToUpper
                        Case "EXCEL"
                            If StartArgs.StartParameter("ExcelConfig") = String.Empty Then
                                config.Text = AppSettings?.ExcelReportSetup?.ExcelConfigFile
                            Else
                                config.Text = StartArgs.StartParameter("ExcelConfig")
                            End If
                        Case Else
                            config.Text = AppSettings?.ExcelReportSetup?.ExcelConfigFile

                    End Select
            End Select

        Catch ex As Exception
            WriteErrorMessage(ex, True)

        End Try

    End Sub

    ''' <summary>
    ''' Shows no preview while the Excel config path is empty or the placeholder "..."; otherwise it
    ''' shows the column or row layout image, with the tooltip taken from the matching radio
    ''' button's localized resource text for UICulture.
    ''' </summary>
    Private Sub SetReportImage()

        If AppSettings Is Nothing Then Exit Sub
        Select Case AppSettings.ExcelReportSetup.ExcelConfigFile
            Case "", "..."
                PbExcelReportDesign.Image = Nothing
            Case Else
                Dim resources = New ResourceManager(GetType(FormFirst))
                ' Any ReportFormat other than "COLUMN", including Nothing, falls through to the
                ' row image.
                Select Case ExcelReport?.ReportFormat?.ToUpper
                    Case "COLUMN"
                        ' With ThemeLight set, the Dark variant of the image is used, and the
                        ' Light variant otherwise.
                        Select Case AppSettings.General.ThemeLight
                            Case True
                                PbExcelReportDesign.Image = My.Resources.ColumnDark
                            Case Else
                                PbExcelReportDesign.Image = My.Resources.ColumnLight
                        End Select
                        ToolTip1.SetToolTip(PbExcelReportDesign, resources.GetObject("RbDimInColumns.Text", System.Globalization.CultureInfo.GetCultureInfo(UICulture)))
                    Case Else
                        Select Case AppSettings.General.ThemeLight
                            Case True
                                PbExcelReportDesign.Image = My.Resources.RowDark
                            Case Else
                                PbExcelReportDesign.Image = My.Resources.RowLight
                        End Select
                        ToolTip1.SetToolTip(PbExcelReportDesign, resources.GetObject("RbDimInRows.Text", System.Globalization.CultureInfo.GetCultureInfo(UICulture)))
                End Select
        End Select
    End Sub

#End Region

#Region "Report selection Ascii/Excel"

    ''' <summary>
    ''' The last DgvHeader column is visible only in ASCII mode. Its visibility is set on both check
    ''' and uncheck, so either radio button's event keeps it in step.
    ''' </summary>
    Private Sub RbAscii_CheckedChanged(sender As Object, e As EventArgs) _
        Handles RbAscii.CheckedChanged

        Dim rb As RadioButton = DirectCast(sender, RadioButton)
        DgvHeader.Columns(DgvHeader.ColumnCount - 1).Visible = rb.Checked
        If rb.Checked Then
            ShowConfigFile()
            If FormIsLoaded Then
                ' HeaderType 0 stands for ASCII and 1 for Excel (see RbExcel_CheckedChanged); the
                ' header grid is refilled only after load, while the config path is shown in every
                ' case.
                AppSettings.General.HeaderType = 0
                FillHeaderTraces(DgvHeader)
            End If
        End If
    End Sub

    Private Sub RbExcel_CheckedChanged(sender As Object, e As EventArgs) _
        Handles RbExcel.CheckedChanged

        Dim rb As RadioButton = DirectCast(sender, RadioButton)
        DgvHeader.Columns(DgvHeader.ColumnCount - 1).Visible = Not rb.Checked
        If rb.Checked Then
            ShowConfigFile()
            If FormIsLoaded Then
                AppSettings.General.HeaderType = 1
                FillHeaderTraces(DgvHeader)
            End If
        End If
    End Sub

    Private Sub ChbAlwaysAll_CheckedChanged(sender As Object, e As EventArgs) _
        Handles ChbAlwaysAll.CheckedChanged
        If FormIsLoaded Then
            Dim cb As CheckBox = DirectCast(sender, CheckBox)
            ' The flag is stored before FillCharsDependsQuantity runs so that the refill sees the
            ' new value.
            AppSettings.General.AlwaysAllCharacteristics = cb.Checked
            FillCharsDependsQuantity(False)
        End If
    End Sub

#End Region

#Region "Private def"


    ''' <summary>
    ''' Has no Handles clause and is attached with AddHandler. It serves three combo boxes in
    ''' TlpQdas whose names differ only in a final digit 1 to 3: a sender named "X2" gives idName
    ''' "X" and index 2. The text is cut to 5 characters.
    ''' </summary>
    Private Sub CbIdFrom_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim cbSender = DirectCast(sender, ComboBox)
            Dim idName = cbSender.Name.Remove(cbSender.Name.Length - 1)
            Dim idNameIndex = CInt(cbSender.Name.Substring(cbSender.Name.Length - 1))
            cbSender.Text = Strings.Left(cbSender.Text, 5)

            If cbSender.DataSource IsNot Nothing Then

                Dim cb As ComboBox
                Dim cbSameValue = cbSender
                Dim items As List(Of String) = CType(cbSender.DataSource, IEnumerable).OfType(Of String).ToList()

                ' Resets every box after the sender. Each gets the sender's items minus the
                ' sender's text and an empty text, and is visible only if the box before it has
                ' text. Example: changing box 1 to "K1001" shows and clears box 2; box 3 then sees
                ' the just-cleared box 2 and is hidden.
                For cbSource = idNameIndex To 2
                    cb = DirectCast(Me.TlpQdas.Controls($"{idName}{cbSource + 1}"), ComboBox)
                    If cbSource > 1 Then cbSameValue = DirectCast(Me.TlpQdas.Controls($"{idName}{cbSource}"), ComboBox)
                    cb.Visible = cbSameValue.Text.Length > 0
                    ' The handler is detached while DataSource and Text change so that these
                    ' changes do not re-enter this method. Text is cleared after DataSource,
                    ' because assigning a list can select its first item.
                    RemoveHandler cb.TextChanged, AddressOf CbIdFrom_TextChanged
                    ' Filtering from the sender's own list means box 3 also excludes box 1's
                    ' choice when box 2 is the sender, since box 2's list already lacks it.
                    cb.DataSource = items.Where(Function(item) Not item = cbSender.Text).ToList()
                    cb.Text = ""
                    AddHandler cb.TextChanged, AddressOf CbIdFrom_TextChanged

                Next

            End If

            If FormIsLoaded Then
                Dim idFrom As List(Of String) = New List(Of String)
                For i = 1 To 3
                    cbSender = DirectCast(Me.TlpQdas.Controls($"{idName}{i}"), ComboBox)
                    ' Only a complete 5-character entry counts, and it is uppercased; shorter text
                    ' becomes "". For example, "k1001" becomes "K1001" and "K10" becomes "".
                    idFrom.Add(If(cbSender.Text.Length = 5, cbSender.Text.ToUpper, "").ToString())
                Next
                ' The display ID and the characteristics are recalculated only when the list
                ' really changed, so resets that end with the same values cost nothing.
                Dim sequenceEquals As Boolean = AppSettings.General.QdasIdFrom.SequenceEqual(idFrom)
                If Not sequenceEquals Then
                    AppSettings.General.QdasIdFrom = idFrom
                    Call GetDisplayId()
                    If Not ImportFrom.ToUpper = "QUINDOS" Then Call FillCharsDependsQuantity(True)
                End If

            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try
    End Sub

#End Region

#Region "Expand/Depress"

    Private Sub GetCollapsing()
        Try
            ' Snapshots the designed row heights (Single rounded by CInt) for later restoring.
            ' This must run while every row still has its full height, because a row captured as 0
            ' would be restored as 0. Only the glyphs and tooltips are set here; the rows
            ' themselves are collapsed when the settings panel is shown.
            SettingsRowsSize = New List(Of Integer)
            For i = 0 To Me.TlpSettings.RowCount - 1
                SettingsRowsSize.Add(CInt(Me.TlpSettings.RowStyles(i).Height))
            Next
            Me.BtPcd.Text = IIf(My.Settings.CollapsPcdMenu, "⌄", "⌃")
            Me.BtQdas.Text = IIf(My.Settings.CollapsQdasMenu, "⌄", "⌃")
            Me.BtAscii.Text = IIf(My.Settings.CollapsAsciiMenu, "⌄", "⌃")
            Me.BtExcel.Text = IIf(My.Settings.CollapsExcelMenu, "⌄", "⌃")
            Me.BtGeneral.Text = IIf(My.Settings.CollapsGeneralMenu, "⌄", "⌃")
            Me.BtAdvanced.Text = IIf(My.Settings.CollapsAdvancedMenu, "⌄", "⌃")
            ' The tooltip says "Click to collapse" or "Click to expand"
            Dim expandTt = LangString("ToolTip1_ExpandMenu")
            Dim collapsTt = LangString("ToolTip1_CollapsMenu")

            Dim ctrls = {Me.BtGeneral, Me.BtPcd, Me.BtQdas, Me.BtAdvanced, Me.BtAscii, Me.BtExcel}
            For Each btn In ctrls
                ToolTip1.SetToolTip(btn, If(btn.Text.Equals("⌃"), collapsTt, expandTt))
            Next

        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the PCD section for good: every row from the LineEndQdas marker through the row just
    ''' above LineEndPcd gets height 0, and its controls are hidden. This assumes the PCD rows
    ''' follow the QDAS end marker. Hiding PbPcdOnline also makes SplitContSettings_VisibleChanged
    ''' skip the PCD section.
    ''' </summary>
    Private Sub HidePcdOption()
        Try
            With Me.TlpSettings
                Dim rs = .GetRow(Me.LineEndQdas)
                Dim r = .GetRow(Me.LineEndPcd) - 1
                .SuspendLayout()
                Me.PbPcdOnline.Visible = False
                Me.PbImportPcd.Visible = False
                For i = rs To r
                    .RowStyles(i).Height = 0
                    For j = 0 To .ColumnCount - 1

                        Dim control = .GetControlFromPosition(j, i)
                        If control IsNot Nothing Then
                            control.Visible = False
                        End If
                    Next
                Next
                .ResumeLayout()
            End With
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' expand or collapse settings field
    ''' </summary>
    ''' <param name="sender">button [_collaps]</param>
    ''' <param name="e">click</param>
    Private Sub BtExpand_Click(sender As Object,
                               e As EventArgs) _
        Handles _
            BtPcd.Click,
            BtQdas.Click,
            BtAscii.Click,
            BtExcel.Click,
            BtGeneral.Click,
                BtAdvanced.Click
        ' Each button marks the top of its section and the matching LineEnd picture box marks the
        ' bottom. The rows between them are toggled, and the glyph is flipped because changeSymbol
        ' is True.
        Dim ctr As Control = DirectCast(sender, Control)
        Dim endPos As PictureBox = Nothing
        Select Case True
            Case ctr Is BtPcd
                endPos = Me.LineEndPcd
            Case ctr Is BtQdas
                endPos = Me.LineEndQdas
            Case ctr Is BtAscii
                endPos = Me.LineEndAsci
            Case ctr Is BtExcel
                endPos = Me.LineEndExcel
            Case ctr Is BtGeneral
                endPos = Me.LineEndGeneral
            Case ctr Is BtAdvanced
                endPos = Me.LineEndAdvanced
        End Select
        CollapsExpandMenu(ctr, endPos, True)
    End Sub

    ''' <summary>
    ''' expand or collapse settings field
    ''' </summary>
    ''' <param name="sender">label [Lbl_Expand]</param>
    ''' <param name="e">click</param>
    Private Sub LblExpand_MouseClick(sender As Object, e As MouseEventArgs) _
        Handles _
            LblPcd.MouseClick,
            LblQdas.MouseClick,
            LblAscii.MouseClick,
            LblExcel.MouseClick,
            LblGeneral.MouseClick,
            LblAdvanced.MouseClick

        ' Only the left button acts. Each label is mapped to its section button, so the glyph and
        ' the stored state live on the button in either case.
        If e.Button = MouseButtons.Left Then
            Dim sndr As Label = DirectCast(sender, Label)
            Dim endPoint As PictureBox = Nothing
            Dim ctrl As Control = Nothing
            Select Case True
                Case sndr Is LblPcd
                    ctrl = Me.BtPcd
                    endPoint = Me.LineEndPcd
                Case sndr Is LblQdas
                    ctrl = Me.BtQdas
                    endPoint = Me.LineEndQdas
                Case sndr Is LblAscii
                    ctrl = Me.BtAscii
                    endPoint = Me.LineEndAsci
                Case sndr Is LblExcel
                    ctrl = Me.BtExcel
                    endPoint = Me.LineEndExcel
                Case sndr Is LblGeneral
                    ctrl = Me.BtGeneral
                    endPoint = Me.LineEndGeneral
                Case sndr Is LblAdvanced
                    ctrl = Me.BtAdvanced
                    endPoint = Me.LineEndAdvanced
            End Select
            CollapsExpandMenu(ctrl, endPoint, True)
        End If
    End Sub

    ''' <summary>
    ''' The rows strictly between ctr and endPos are affected; for example, a button in row 4 and a
    ''' marker in row 9 give rows 5 to 8. When changeSymbol is set the glyph flips first, and the
    ''' new glyph then decides the outcome: "⌃" restores heights from SettingsRowsSize, while "⌄"
    ''' sets them to 0. Called with False, it just applies the current glyph.
    ''' </summary>
    Private Sub CollapsExpandMenu(ctr As Control, endPos As Control, Optional changeSymbol As Boolean = False)
        Try
            With Me.TlpSettings
                Dim start = .GetRow(ctr) + 1
                Dim quit = .GetRow(endPos) - 1
                If changeSymbol Then ctr.Text = IIf(ctr.Text.Equals("⌄"), "⌃", "⌄")
                ' Despite its name, collaps is True when the section is being shown.
                Dim collaps As Boolean = IIf(ctr.Text.Equals("⌃"), True, False)
                ' SuspendLayout and ResumeLayout group all row changes into a single layout pass.
                .SuspendLayout()
                For i = start To quit

                    Select Case collaps
                        Case True
                            .RowStyles(i).Height = SettingsRowsSize(i)
                        Case Else
                            .RowStyles(i).Height = 0
                    End Select
                    For j = 0 To .ColumnCount - 1
                        Dim control = .GetControlFromPosition(j, i)
                        If control IsNot Nothing Then
                            control.Visible = collaps
                        End If
                    Next
                Next

                .ResumeLayout()

                Dim expandTt = LangString("ToolTip1_ExpandMenu")
                Dim collapsTt = LangString("ToolTip1_CollapsMenu")
                ToolTip1.SetToolTip(ctr, IIf(collaps, collapsTt, expandTt))

            End With
            ' The stored flag is True when the section ends collapsed, which matches how
            ' GetCollapsing reads it back into the glyph.
            Select Case True
                Case ctr Is BtPcd : My.Settings.CollapsPcdMenu = ctr.Text.Equals("⌄")
                Case ctr Is BtQdas : My.Settings.CollapsQdasMenu = ctr.Text.Equals("⌄")
                Case ctr Is BtAscii : My.Settings.CollapsAsciiMenu = ctr.Text.Equals("⌄")
                Case ctr Is BtExcel : My.Settings.CollapsExcelMenu = ctr.Text.Equals("⌄")
                Case ctr Is BtGeneral : My.Settings.CollapsGeneralMenu = ctr.Text.Equals("⌄")
                Case ctr Is BtAdvanced : My.Settings.CollapsAdvancedMenu = ctr.Text.Equals("⌄")
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Save collapse / expand settings
    ''' </summary>
    Private Sub SplitContSettings_VisibleChanged(sender As Object, e As EventArgs) _
        Handles SplitContSettings.VisibleChanged
        Try
            Dim splCtn As SplitContainer = DirectCast(sender, SplitContainer)
            If FormIsLoaded Then
                Select Case splCtn.Visible
                    Case True
                        If Me.PbPcdOnline.Visible Then
                            If BtPcd.Text = "⌄" Then CollapsExpandMenu(BtPcd, LineEndPcd, False)
                        End If
                        If BtQdas.Text = "⌄" Then CollapsExpandMenu(BtQdas, LineEndQdas, False)
                        If BtAscii.Text = "⌄" Then CollapsExpandMenu(BtAscii, LineEndAsci, False)
                        If BtExcel.Text = "⌄" Then CollapsExpandMenu(BtExcel, LineEndExcel, False)
                        If BtGeneral.Text = "⌄" Then CollapsExpandMenu(BtGeneral, LineEndGeneral, False)
                        If BtAdvanced.Text = "⌄" Then CollapsExpandMenu(BtAdvanced, LineEndAdvanced, False)
                    Case Else
                        With Me.TlpSettings
                            For i = 0 To .RowCount - 1
                                Dim rowHeight = .RowStyles(i).Height
                                If rowHeight > 0 Then SettingsRowsSize(i) = CInt(rowHeight)
                            Next
                        End With
                End Select

            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Shows the rows from LblXlTraces through LineEndXlTraces, both included, unless the Excel
    ''' DesignType is "DEFAULT" (case-insensitive).
    ''' </summary>
    Private Sub ShowHideAdvTraceFieldsRow()
        Try
            Dim dgv = Me.DgvXlGeneralTraces
            With Me.TlpSettings
                Dim row = .GetRow(dgv)
                Dim start = .GetRow(Me.LblXlTraces)
                Dim quit = .GetRow(Me.LineEndXlTraces)
                Dim visible As Boolean = IIf(ExcelReport.DesignType.ToUpper.Equals("DEFAULT"), False, True)
                .SuspendLayout()

                For i = start To quit
                    Select Case visible
                        Case True
                            .RowStyles(i).Height = SettingsRowsSize(i)

                        Case Else
                            .RowStyles(i).Height = 0
                    End Select
                    For j = 0 To .ColumnCount - 1
                        Dim control = .GetControlFromPosition(j, i)
                        If control IsNot Nothing Then
                            control.Visible = visible
                        End If
                    Next
                Next
                ' When visible, the grid row is sized to fit all rows without scrolling; for
                ' example, a header of 23, 4 rows of 22 and a margin of 10 give 23 + 88 + 10 =
                ' 121.
                If visible Then .RowStyles(row).Height = dgv.ColumnHeadersHeight + dgv.RowCount * dgv.RowTemplate.Height + 10

                ' Recording the new non-zero heights lets a later CollapsExpandMenu restore the
                ' fitted grid height rather than the designed one.
                For i = 0 To Me.TlpSettings.RowCount - 1
                    Dim rowHeight = Me.TlpSettings.RowStyles(i).Height
                    If rowHeight > 0 Then SettingsRowsSize(i) = CInt(rowHeight)
                Next

                .ResumeLayout()
            End With
        Catch ex As Exception
            WriteErrorMessage(ex, True)
        End Try

    End Sub

End Class
