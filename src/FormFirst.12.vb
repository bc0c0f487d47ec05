Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Text.RegularExpressions
Imports VelviLin.Interop
Imports VelviLin.Progress
Imports VelviLin.CustControl
Imports VelviLin.XlGlobal
Imports Engine_PCDLRN
Imports Engine_PCDLRN.Utils

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form


#Region "XL Report and Traces to output Excel"

    ''' <summary>
    ''' Lets the user pick a workbook and exports into it, returning the path that was written to,
    ''' or Nothing when the dialog is cancelled, no report format is set, the copy is missing or an
    ''' error is shown. When the user ticks read-only in the open dialog, the chosen file is left
    ''' untouched and the export goes into a copy. With ctrKeyPressed True, every entry in
    ''' CbFileName is exported instead of only the selected one.
    ''' </summary>
    Private Function UseExcelFile(ctrKeyPressed As Boolean) As String
        Const usedTarget As Boolean = True

        Try
            Dim selectedFile As String = Nothing
            'init
            AppSettings.EXCEL.ExcelColumnFormat = RbDimInColumns.Checked
            ' Without a report format there is nothing to lay out, so no dialog is shown and
            ' Nothing is returned.
            If Not ExcelReport?.ReportFormat Is Nothing Then
                ' CheckFileExists is False, so a name typed for a workbook that does not exist yet
                ' is accepted as well.
                Using frmOpen As New OpenFileDialog With {.ShowReadOnly = True, .DefaultExt = ".xlsx", .Filter = "Excel Files (*.xlsx;*.xls)|*.xlsx;*.xls|Excel Macro Files (*.xlsm)|*.xlsm", .RestoreDirectory = True, .CheckFileExists = False, .InitialDirectory = My.Settings.LastPathExcel}
                    If frmOpen.ShowDialog() = DialogResult.OK Then
                        If frmOpen.ReadOnlyChecked = usedTarget Then
                            'read only
                            Using bfrmSaveAs As New SaveFileDialog
                                bfrmSaveAs.InitialDirectory = My.Settings.LastPathExcel
                                bfrmSaveAs.Filter = "Excel Files (*.xlsx;*.xls)|*.xlsx;*.xls|Excel Macro Files (*.xlsm)|*.xlsm"
                                ' The copy keeps the extension and adds a suffix, e.g.
                                ' "Report.xlsx" is proposed as "Report_Copy.xlsx" in the chosen
                                ' folder.
                                bfrmSaveAs.FileName = $"{Path.GetFileNameWithoutExtension(frmOpen.FileName)}_Copy{Path.GetExtension(frmOpen.FileName)}"
                                If bfrmSaveAs.ShowDialog() = DialogResult.OK Then
                                    ' The copy overwrites an existing file of the same name, and
                                    ' the export only runs if the copy is actually present
                                    ' afterwards.
                                    File.Copy(frmOpen.FileName, bfrmSaveAs.FileName, True)
                                    If File.Exists(bfrmSaveAs.FileName) Then
                                        ExportExcel(bfrmSaveAs.FileName, ctrKeyPressed)
                                        selectedFile = bfrmSaveAs.FileName
                                    End If
                                End If
                            End Using
                        Else
                            'normal open
                            ExportExcel(frmOpen.FileName, ctrKeyPressed)
                            ' The remembered folder is updated only on this branch; the read-only
                            ' branch leaves LastPathExcel unchanged.
                            My.Settings.LastPathExcel = Path.GetDirectoryName(frmOpen.FileName)
                            selectedFile = frmOpen.FileName
                        End If
                    End If
                End Using
            End If
            Return selectedFile
        Catch ex As Exception
            WriteErrorMessage(ex, True, "UseExcelFile", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Decides whether a second workbook must be written for AppStartParameter.SecondResultType,
    ''' and as a side effect rewrites the Selected flag of every characteristic in the current
    ''' dimension. Returns True only when at least one characteristic matches, and then also fills
    ''' SecondExcelFile if it is still empty.
    ''' </summary>
    Private Function SecondXlFileNeeded(sFile As String) As Boolean
        Try
            'check if in some characteristics a result type has other selected
            If Not AppStartParameter.SecondResultType Is Nothing Then
                Dim secondNumbers As Integer = SelectedQuantity(AppStartParameter.SecondResultType)
                ' The quantity number is split into single digits. For example, 13 becomes
                ' {"1","3"}, so characteristics with Quantity 1 or 3 are selected and those with
                ' Quantity 2 are not.
                Dim usedAppStartQuantity As String() = secondNumbers.ToString.ToCharArray.Select(Function(x) x.ToString).ToArray
                For Each c As Characteristic In UsedDimensions(Mdl_Declarations.ListIndex).Characteristics.ToList
                    c.Selected = usedAppStartQuantity.Contains(c.Quantity.ToString)
                Next

                Dim usedChar As Characteristic() = UsedDimensions(Mdl_Declarations.ListIndex).Characteristics.ToList.Where(Function(x) x.Selected).ToArray
                If usedChar.Length > 0 Then
                    'Die Datei für die zweite Ergebnisart hat den identischen Namen (mit "Second_x"), der aktualisiert wurde
                    If String.IsNullOrWhiteSpace(AppStartParameter.SecondExcelFile) Then AppStartParameter.SecondExcelFile = Path.Combine(Path.GetDirectoryName(sFile), $"Second_{Path.GetFileName(sFile)}")
                    Return True
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "SecondXlFileNeeded", MessageBoxIcon.Hand)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes the selected results into the workbook sFile. It stops early on an invalid licence or
    ''' when CharacteristicsAvailable returns False. Template and target names are resolved once,
    ''' then one or two SingleXlExport calls run per exported entry, sharing the copy path and sheet
    ''' between them. Failures are shown in the status label and the progress bar is stopped.
    ''' </summary>
    Private Sub ExportExcel(sFile As String, Optional multiExport As Boolean = False)
        Const usedTarget As Boolean = True

        Dim xlExp As New XlExport
        Dim startTime As Date = Now()

        Try
            'licence check
            If LicenseValid = False Then Exit Sub
            UpdateStatusLabel("", StatusFirst, False)
            'check message for user
            If CharacteristicsAvailable() = False Then Exit Sub
            'check min 1 property to use
            Dim useProps As Excel_Report() = (New Excel_Report() {ExcelReport.Report(11), ExcelReport.Report(12), ExcelReport.Report(13)}).Where(Function(x) x.Use AndAlso Not String.IsNullOrWhiteSpace((If(ExcelReport.ReportFormat = XlDirection.Column, x.Row, x.Column)))).ToArray()
            If useProps.Length > 0 Then
                'begin report
                If Not UsedDimensions Is Nothing Then
                    'progress for user
                    StartProgressBar(StStripFirst)
                    'correct empty SearchString
                    If ExcelReport.SkippedChar = "" Then
                        ' Empty SearchString is not allowed, because all Cell will be found
                        ExcelReport.SkippedChar = " "
                    End If
                    If AppSettings.Advanced.ShowProgress Then
                        UpdateProgressBar(StStripFirst, 50)
                    Else
                        UpdateStatusLabel(LangString("Status_ExcelFileWrite", False), CType(StStripFirst.Items(0), ToolStripStatusLabel), False)
                    End If
                    'report to targetSheet
                    AppSettings.General.HeaderType = 1 'the bez.grenzen heading

                    'XL find Template File, could be an identical file name with different upper/lower case, so we have to use a sorted dictionary key
                    Dim templates As Dictionary(Of String, String) = ExcelTemplateFileName(sFile)
                    'XL original target file
                    Dim origFile As String = ExcelFileName(TlpXlOutputFile, templates.Values(0))
                    'XL template file
                    Dim template As String = If(templates.Keys(0), origFile)
                    'XL copy
                    Dim copFile As String = origFile
                    'XL sheet name
                    Dim mastSheet As String = If(String.IsNullOrWhiteSpace(ExcelReport.SheetName), "Master", ExcelReport.SheetName)
                    Dim usedSheet As String = Nothing

                    ' In multi-export mode each entry is selected in turn. The copy path and used
                    ' sheet returned by the first-result export are carried into the next entry,
                    ' so all entries land in the same target. The second-result export's Copy and
                    ' UsedSheet are not carried forward.
                    If multiExport Then
                        For i As Integer = 0 To CbFileName.Items.Count - 1
                            CbFileName.SelectedIndex = i
                            'first result
                            xlExp = SingleXlExport(i, template, copFile, mastSheet, usedSheet, False)
                            copFile = xlExp.Copy
                            usedSheet = xlExp.UsedSheet
                            ' The check receives the template path, so a default second file name
                            ' is derived from the template, not from the copy.
                            If SecondXlFileNeeded(template) Then
                                'second result
                                xlExp = SingleXlExport(i, template, copFile, mastSheet, usedSheet, True)
                            End If
                        Next
                    Else
                        Dim i As Integer = CbFileName.SelectedIndex
                        'first result
                        xlExp = SingleXlExport(i, template, copFile, mastSheet, usedSheet, False)
                        copFile = xlExp.Copy
                        usedSheet = xlExp.UsedSheet
                        If SecondXlFileNeeded(template) Then
                            'second result
                            xlExp = SingleXlExport(i, template, copFile, mastSheet, usedSheet, True)
                        End If
                    End If

                    ' The open-file icon reflects only the last export's Success, while the
                    ' open-folder icon is always shown once an export ran.
                    PbOpenFile.Visible = xlExp.Success
                    PbOpenFolder.Visible = usedTarget

                    StopProgressBar(StStripFirst)
                End If
            Else
                'missing/wrong used ui properties
                UpdateStatusLabel(LangString("Status_ExcelImportantPropsMissing", False), StatusFirst, True)
            End If
        Catch ex As FileNotFoundException
            UpdateStatusLabel(LangString("Status_ExcelCantWritten", False), StatusFirst, True)
            StopProgressBar(StStripFirst)
            WriteErrorMessage(ex, True, "ExportExcel", MessageBoxIcon.Hand)
        Catch ex As Exception
            UpdateStatusLabel(LangString("Status_ExcelCantWritten", False), StatusFirst, True)
            StopProgressBar(StStripFirst)
            WriteErrorMessage(ex, True, "ExportExcel", MessageBoxIcon.Hand)
        Finally
            ' Only under a debugger, the elapsed time is shown, e.g. 1534 ms gives "Elapsed = 1534
            ' milliseconds (1.5 seconds)". The caption names the interop path when UseExcelInterop
            ' is set.
            If Debugger.IsAttached Then
                Dim runTime As TimeSpan = Now().Subtract(startTime)
                Dim caption As String = "Telerik elapsed time"
                Dim message As String = $"Elapsed = {Math.Round(runTime.TotalMilliseconds, 0)} milliseconds ({Math.Round(runTime.TotalSeconds, 1)} seconds)"
                If ExcelReport?.UseExcelInterop Then caption = "Excel interop elapsed time"
                MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Exports the entry at index of UsedDimensions as the first or second result. It returns the
    ''' XlExport from CanExportExcel, or an empty XlExport when the entry has no characteristics or
    ''' an error occurs. Callers read Copy and UsedSheet from the result to chain further exports.
    ''' </summary>
    Private Function SingleXlExport(index As Integer, oriFile As String, copyFile As String, masterSheet As String, usedSheet As String, second As Boolean) As XlExport
        Try
            ' hexadisp mode was on, and turned off before this code
            ' Now in hexadisp mode and normal mode the characteristics will be used again and regenerate the AsciiTraces
            ' because the AsciiTraces are used to export data to excel in normal mode
            If UsedDimensions(index).Characteristics?.Count > 0 Then
                ' Some characteristics exist
                If UsedDimensions(index).AsciiTraces Is Nothing OrElse UsedDimensions(index).AsciiTraces.Count = 0 Then
                    ' No AsciiTraces exist, because we are in hexadisplay mode and the hexadisp mode was switched off.
                    ' Regenerate AsciiTraces from characteristics, which exist, but has no Traces
                    ' GetExcelTraces only regenerate traces for existing characteristics
                    ' GetExcelTraces get used characteristics from UsedCharList in the dimension and create Traces for each characteristic
                    GetExcelTraces()
                End If
                'init
                Dim export As New XlExport With {.File = oriFile, .Copy = copyFile, .UsedSheet = usedSheet, .MasterSheet = masterSheet, .SecondFile = AppStartParameter.SecondExcelFile, .IsSecond = second}
                Return CanExportExcel(export)
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "SingleXlExport", MessageBoxIcon.Hand)
        End Try
        Return New XlExport
    End Function

    ''' <summary>
    ''' Filters UsedCharList through OutputList, then writes with the writer matching
    ''' ExcelReport.DesignType and UseExcelInterop. Each writer returns an updated XlExport. If the
    ''' list is empty or the design type is none of the three, the export is returned unchanged.
    ''' UpdateStatus always runs in Finally, so the user gets a status message in every case.
    ''' </summary>
    Private Function CanExportExcel(export As XlExport) As XlExport
        Try
            Dim dType As XlDesignType = ExcelReport.DesignType
            ' The filtered list replaces the shared UsedCharList, which the writers below use.
            UsedCharList = OutputList(UsedCharList)
            If UsedCharList?.Count > 0 Then
                If dType = XlDesignType.Default Then
                    If ExcelReport.UseExcelInterop Then
                        'computer with installed MS-Office-Excel
                        export = Mdl_XlDefault.CreateExcelData(export, StStripFirst)
                    Else
                        'use telerik library
                        Dim xlDef As New ExcelDefault(export, StStripFirst)
                        export = xlDef.XlsData
                    End If
                ElseIf dType = XlDesignType.XlDesign1 Then
                    Dim sheetTrace As String = Nothing

                    Dim trSheet As String = Nothing
                    Dim trMeas As String = Nothing
                    ' Design 1 can take its sheet name and measurement number from general trace
                    ' fields whose IDs are configured in the report.
                    If Not ExcelReport.TraceFields?.GeneralTraceFields Is Nothing Then
                        trSheet = ExcelReport.TraceFields?.GeneralTraceFields.SheetName
                        trMeas = ExcelReport.TraceFields?.GeneralTraceFields.MeasNumber
                    End If
                    If Not trSheet Is Nothing Then
                        ' General trace fields
                        Dim traces As List(Of ClsTrace) = PcdTraces.ToList
                        ' Trace IDs are matched without regard to case, and a missing trace leaves
                        ' the sheet name Nothing.
                        Dim comparison As StringComparison = StringComparison.InvariantCultureIgnoreCase
                        Dim tSheet As ClsTrace = traces?.FirstOrDefault(Function(x) String.Equals(x.TraceID, trSheet, comparison))
                        Dim tMeas As ClsTrace = traces?.FirstOrDefault(Function(x) String.Equals(x.TraceID, trMeas, comparison))
                        sheetTrace = tSheet?.Value
                        ' Val reads the leading number of the trace value, so "12 abc" gives 12
                        ' and a missing trace gives 0.
                        export.Number = CInt(Val(tMeas?.Value))
                    End If
                    ' A sheet name found in the traces overrides the master sheet passed in from
                    ' ExportExcel.
                    If Not sheetTrace Is Nothing Then export.MasterSheet = sheetTrace

                    ' Design 1 writes into the master sheet directly. Without any sheet name
                    ' nothing is written, and Error carries a message with the design type
                    ' inserted for {0}.
                    If Not export.MasterSheet Is Nothing Then
                        export.UsedSheet = export.MasterSheet
                        If ExcelReport.UseExcelInterop Then
                            'computer with installed MS-Office-Excel
                            export = Mdl_XlDesign1.CreateExcelDataXD1(export, StStripFirst)
                        Else
                            'use telerik library
                            Dim xlD1 As New ExcelDesign1(export, StStripFirst)
                            export = xlD1.XlsData
                        End If
                    Else
                        'complete message
                        export.Error = LangString("Status_ExcelSheetNameNeeded", False).Replace("{0}", XlDesignTypeValue(dType))
                    End If
                ElseIf dType = XlDesignType.XlDesign2 Then
                    If ExcelReport.UseExcelInterop Then
                        'computer with installed MS-Office-Excel
                        Dim xlD0 As New ClsXlDesign2(export, StStripFirst)
                        export = xlD0.XlsData
                    Else
                        'use telerik library
                        Dim xlD2 As New ExcelDesign2(export, StStripFirst)
                        export = xlD2.XlsData
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "CanExportExcel", MessageBoxIcon.Hand)
        Finally
            UpdateStatus(export)
        End Try
        Return export
    End Function

    ''' <summary>
    ''' Shows the result of one export in the status label and, if configured, opens the written
    ''' file. Error text from the writer replaces the generic failure message, and an empty Copy
    ''' falls back to File, so {0} always receives a path.
    ''' </summary>
    Private Sub UpdateStatus(export As XlExport)
        Try
            Dim msgOk As String = LangString("Status_ExcelFileWritten", False)
            Dim msgNok As String = LangString("Status_ExcelCantWritten", False)
            If Not String.IsNullOrEmpty(export.Error) Then msgNok = export.Error
            If String.IsNullOrEmpty(export.Copy) Then export.Copy = export.File
            'new excel filename to
            If export.Success Then
                UpdateStatusLabel(msgOk.Replace("{0}", export.Copy), StatusFirst, False)
                If ExcelReport.AutoOpenTargetFile Then
                    Dim usedFile As String = export.Copy
                    Dim openTempFile As Boolean = False
                    ' When a temporary target name is configured, FileToOpen decides which file to
                    ' open. A second-result export opens nothing, so only one file opens per
                    ' entry.
                    If Not ExcelReport.OutputFile Is Nothing AndAlso Not String.IsNullOrEmpty(ExcelReport.OutputFile.TempTargetName) Then
                        usedFile = If(export.IsSecond, Nothing, FileToOpen(export.Copy, ExcelReport.OutputFile.TempTargetName))
                        openTempFile = True
                    End If
                    ' open only if original or temporary output file is explicit selected
                    If Not String.IsNullOrWhiteSpace(usedFile) Then Task.Run(Sub() OpenFileWithDefaultApp(usedFile)).Wait()
                End If
            Else
                'error message
                UpdateStatusLabel(msgNok.Replace("{0}", export.Copy), StatusFirst, True)
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "UpdateStatus", MessageBoxIcon.Hand)
        End Try
    End Sub

#End Region


#Region "Information load"

    ''' <summary>
    ''' Fills the about page: the application title with version, the framework text, licence
    ''' details, the licence buttons and the recoloured logo. It then shows the page. Layout is
    ''' suspended while rows are added and resumed on both the success and the error path, so the
    ''' panel never stays suspended.
    ''' </summary>
    Private Sub InfoPage()
        Const boxLight As Boolean = True

        Dim tlp As TableLayoutPanel = TlpInfo
        Try
            Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
            Dim verApp As String = $"{fvi.FileMinorPart}.{fvi.FileBuildPart}.{fvi.FilePrivatePart}"
            Dim beta As String = If(IsBeta, " BETA", Nothing)
            Dim rm As New ResourceManager(GetType(FormFirst))
            ' The localized form title holds a {0} placeholder that receives the version string
            ' below.
            Dim feName As String = CType(rm.GetObject("$this.Text", CultureInfo.GetCultureInfo(UICultureName)), String)
            tlp.SuspendLayout()
            ' Both licence buttons depend on administrator rights. Rehost additionally requires
            ' volume "1" and an existing licence or request file in the startup folder. A Nothing
            ' volume counts as False.
            BtLicRequest.Enabled = IsAdmin()
            If BtLicRequest.Enabled Then
                If LicenseInfo.Volume?.Equals("1") OrElse False Then
                    Dim lFile As String = Path.Combine(Application.StartupPath, AppInformations.LicenseOrLicenseRequestFile)
                    BtLicRehost.Visible = File.Exists(lFile)
                End If
            End If
            LblAboutApp.Text = $"{feName.Replace("{0}", verApp)}{beta}"
            LblFramework.Text = AssemblyFrameWork()
            With LicenseInfo
                Dim indexText As New List(Of String)
                SetLicenseInfo(tlp, LblLicOwner, .CustomerName, volume:="VOLUME")
                SetLicenseInfo(tlp, LblLicCity, .Plant, volume:="VOLUME")
                SetLicenseInfo(tlp, LblLicOrderNo, .OrderNumber, volume:="VOLUME")
                SetLicenseInfo(tlp, LblLicVersion, .Version, volume:="VOLUME")
                ' Only type and volume are looked up as resource texts; the other values are shown
                ' as they are.
                SetLicenseInfo(tlp, LblLicType, .Type, True, volume:="TYPE")
                SetLicenseInfo(tlp, LblLicVolume, .Volume, True, volume:="VOLUME")
                If .AdditionalOptions?.Count > 0 Then
                    ' Info page for additional licence options
                    For i As Integer = 0 To .AdditionalOptions.Count - 1
                        Dim index As String
                        Try
                            ' Each option value is an index into the language list, and braces are
                            ' stripped from the text. An entry that cannot be converted or found
                            ' is reported and skipped, so the remaining options still show.
                            index = AppInformations.LanguageStrings.AdditionalOptions(Convert.ToInt32(.AdditionalOptions.Item(i)))
                            index = Regex.Replace(index, "[{}]", String.Empty)
                            indexText.Add(index)
                        Catch ex As Exception
                            WriteErrorMessage(ex, False, "InfoPage", MessageBoxIcon.Hand)
                        End Try
                    Next
                    ' Options are joined by a comma and three spaces on a single label.
                    SetLicenseInfo(tlp, LblLicOptions, String.Join(",   ", indexText.ToArray), volume:="VOLUME")
                End If
                Select Case True
                    Case Not String.IsNullOrWhiteSpace(.ExpiryDate)
                        ' "UNBEGRENZT", in any case, shows a dash. Other values are read as
                        ' day.month.four-digit year in German format and shown in the UI culture's
                        ' short date pattern. Text that does not parse is shown unchanged.
                        Select Case .ExpiryDate.ToUpper
                            Case "UNBEGRENZT"
                                SetLicenseInfo(tlp, LblLicExpiration, "-", volume:="VOLUME")
                            Case Else
                                Try
                                    Dim format As String = CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern
                                    Dim ed As Date = Date.ParseExact(.ExpiryDate, "dd.MM.yyyy", CultureInfo.GetCultureInfo("de-DE"))
                                    SetLicenseInfo(tlp, LblLicExpiration, ed.ToString(format), volume:="VOLUME")
                                Catch ex As Exception
                                    SetLicenseInfo(tlp, LblLicExpiration, .ExpiryDate, volume:="VOLUME")
                                End Try
                        End Select
                End Select
                If Not .DongleID Is Nothing Then SetLicenseInfo(tlp, LblLicKey, .DongleID, volume:="VOLUME")
            End With
            With PboxHexLogo
                ' The logo colours are swapped by theme: the light theme turns white into the dark
                ' colour, and the dark theme does the reverse.
                If AppSettings.General.ThemeLight = boxLight Then
                    .Image = RecolorImage(.Image, Color.White, Color.FromArgb(255, 9, 60, 67))
                Else
                    .Image = RecolorImage(.Image, Color.FromArgb(255, 9, 60, 67), Color.White)
                End If
            End With

            tlp.ResumeLayout()
            ShowPage(SplitContInfo)
        Catch ex As Exception
            tlp.ResumeLayout()
            WriteErrorMessage(ex, True, "InfoPage", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a value label beside the caption label lbl, in the next column of the same row. Nothing
    ''' is added when licInfoText is Nothing, or when a label named after lbl with "2" appended
    ''' already exists. That makes repeated calls harmless, but an earlier text is never refreshed.
    ''' </summary>
    Private Sub SetLicenseInfo(tlp As TableLayoutPanel, lbl As Label, licInfoText As String, Optional isIndex As Boolean = False, Optional volume As String = "VOLUME")
        Try
            If Not licInfoText Is Nothing Then
                ' Define language index
                Dim index As String = Nothing
                ' The interpolated 2 is appended as text, e.g. LblLicOwner gives "LblLicOwner2".
                Dim lblInfo As New Label With {.Name = $"{lbl.Name}{2}"}
                If tlp.Controls.Find(lblInfo.Name, True).Length = 0 Then
                    If isIndex = True Then
                        ' With isIndex, the value is appended to a resource key prefix, e.g.
                        ' volume "1" gives "LicenseVolume1". Any other volume argument leaves the
                        ' prefix empty, so the value alone is the key.
                        Select Case volume
                            Case "TYPE"
                                index = "LicenseType"
                            Case "VOLUME"
                                index = "LicenseVolume"
                        End Select
                        index &= licInfoText
                        ' Define text and language string according to index
                        lblInfo.Text = My.Resources.Resources.ResourceManager.GetString(index, CultureInfo.GetCultureInfo(UICultureName))
                    Else
                        lblInfo.Text = licInfoText.ToString
                    End If
                    lblInfo.AutoSize = True
                    ' The left margin is fixed at 5 so the value sits close to its caption; the
                    ' other margins follow the caption label.
                    lblInfo.Margin = New Padding(5, lbl.Margin.Top, lbl.Margin.Right, lbl.Margin.Bottom)
                    tlp.Controls.Add(lblInfo, tlp.GetColumn(lbl) + 1, tlp.GetRow(lbl))
                    ' Only the licence key value can be copied by double-click.
                    If lbl Is LblLicKey Then AddHandler lblInfo.DoubleClick, AddressOf LblTextCopy_DoubleClick
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, False, "SetLicenseInfo", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the licence request dialog modally and then shows this form again.
    ''' </summary>
    Private Sub BtLicRequest_Click(sender As Object, e As EventArgs) Handles BtLicRequest.Click
        Dim lr As New FrmLicenseRequest
        lr.ShowDialog()
        Show()
    End Sub

    ''' <summary>
    ''' Asks for confirmation in a topmost message box with No as the default button; only Yes
    ''' proceeds. The licence file in the startup folder is then rehosted. On success all options
    ''' are disabled and the user is told; a False result shows no message.
    ''' </summary>
    Private Sub BtLicRehost_Click(sender As Object, e As EventArgs) Handles BtLicRehost.Click
        Dim msg As String = LangString("Msg_RehostLicense", False)
        Try
            Dim questFrm As New Form() With {.TopMost = True}
            If MessageBox.Show(questFrm, msg, FormTitle(True), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim lr As New Engine_PCDLRN.License()
                Dim licFile As String = Path.Combine(Application.StartupPath, AppInformations.LicenseOrLicenseRequestFile)
                Dim res As Boolean = lr.RehostLicense(licFile)
                If res = True Then
                    DisableAllOptions()
                    msg = LangString("Msg_Rehosted", False)
                    Dim infoFrm As New Form() With {.TopMost = True}
                    MessageBox.Show(infoFrm, msg, FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "BtLicRehost_Click", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the text of the double-clicked label, which is the licence key value added in
    ''' SetLicenseInfo.
    ''' </summary>
    Private Sub LblTextCopy_DoubleClick(sender As Object, e As EventArgs)
        Clipboard.SetText(CType(sender, Label).Text)
    End Sub

    ''' <summary>
    ''' Only a left click opens the manual.
    ''' </summary>
    Private Sub LnkManual_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkManual.LinkClicked
        If e.Button = MouseButtons.Left Then
            OpenManual()
        End If
    End Sub

#End Region

End Class
