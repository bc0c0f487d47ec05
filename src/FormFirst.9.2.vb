' Handles four jobs on the main form: exporting measurement data to Excel, importing measurement
' files, showing the info and license page, and switching the colour theme. OpenFile fills
' ImportFiles and calls ImportData. ImportData rebuilds myDimensions and adds to CbFileName only
' the parts that have characteristics. ExportExcel later maps combo positions back to myDimensions
' indexes through PartIndexOfComboItem, sets ListIndex, calls the export routines and passes each
' result tuple to UpdateStatus. Exporting therefore depends on an earlier import that left the
' combo box and myDimensions in step.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Resources
Imports System.Text.RegularExpressions

Partial Public Class FormFirst
    Inherits System.Windows.Forms.Form

#Region "Methoden"
    ' -----------------------------------------------------------------------
    ' | EXCEL EXPORTIEREN                                                   |
    ' | Excel-Datei mit Messdaten erstellen                                |
    ' -----------------------------------------------------------------------
    Private Sub ExportExcel(sFile As String, Optional multiExport As Boolean = False)
        ' The tuple starts as a failed result with no file names. Item1 and Item2 are file paths
        ' and Item3 is the success flag, as UpdateStatus reads them. If no export call replaces
        ' this tuple, the status reports a failure for sFile.
        Dim exportResult As New Tuple(Of String, String, Boolean)(Nothing, Nothing, False)

        Try
            ' Clears the status text left by any earlier action before the export starts.
            [UpdateStatusLabel]("", StatusFirst, False)
            ' Both early exits happen before the progress bar starts, so they need no
            ' StopProgressBar call.
            If Not CharacteristicsAvailable() Then
                Exit Sub
            End If

            ' Nothing has been imported yet. PartIndexOfComboItem would also fail on a missing
            ' list, so the method leaves here.
            If myDimensions Is Nothing Then
                Exit Sub
            End If

            ' The bar is stopped after a normal run or in either Catch block.
            StartProgressBar(StStripFirst)

            ' The header type is reset to the default before every export, whatever it was set to
            ' before.
            AppSettings.General.HeaderType = XlHeaderTypes.Default
            ' tempFile starts as sFile. After each DEFAULT export in the loop it takes Item2 of
            ' the result, so the next part's CreateExcelData call receives the path the previous
            ' call returned.
            Dim tempFile As String = sFile
            Select Case multiExport
                Case True
                    ' The combo box position c is mapped to the index i in myDimensions, because
                    ' ImportData leaves parts without characteristics out of the combo box.
                    For c = 0 To CbFileName.Items.Count - 1
                        ' Each combo entry is selected in turn, so the last entry stays selected
                        ' when the loop ends.
                        CbFileName.SelectedIndex = c
                        Dim i = PartIndexOfComboItem(c)
                        ' The export reads myDimensions(ListIndex), so ListIndex is set to that part too.
                        ListIndex = i

                        ' When ca is Nothing the comparison yields Nothing, which If treats as
                        ' False, so parts without a characteristic list are skipped.
                        If myDimensions(i).ca?.Count > 0 Then

                            ' When AsciiTraces is Nothing this nullable stays Nothing, which
                            ' GetValueOrDefault reads as False. So GetExcelTraces runs when the
                            ' list is missing or empty.
                            Dim isTraceDataTable As Boolean? = myDimensions(i).AsciiTraces?.Count > 0
                            If Not isTraceDataTable.GetValueOrDefault() Then
                                GetExcelTraces()
                            End If
                            ' Upper-casing makes the design name case-insensitive, so "Default"
                            ' and "DEFAULT" take the same branch.
                            Select Case ExcelReport.DesignType.ToUpper()
                                Case "DEFAULT"
                                    exportResult = CreateExcelData(sFile, tempFile, StStripFirst, False)
                                    UpdateStatus(sFile, exportResult)
                                    ' The returned path becomes the second argument of the next
                                    ' part's export.
                                    tempFile = exportResult.Item2

                                    ' Fallunterscheidung Quindos / DataMaticExcel
                                    If SecondXlFileNeeded() Then
                                        ' The second workbook is named by a start parameter, and
                                        ' the call passes True as the last argument. Its result
                                        ' overwrites exportResult, so the status ends with the
                                        ' second file.
                                        Dim secondExcelFile = StartArgs.StartParameter("SecondExcelFile")
                                        exportResult = CreateExcelData(secondExcelFile, secondExcelFile, StStripFirst, True)
                                        UpdateStatus(secondExcelFile, exportResult)
                                    End If

                                Case "XLDESIGN1"
                                    ' The result is reset for each part, so a part without a
                                    ' sheet-name trace is never reported with the previous part's
                                    ' success.
                                    exportResult = New Tuple(Of String, String, Boolean)(Nothing, Nothing, False)
                                    If PcdTraces?.Count > 0 Then
                                        Dim charNameStartValue = ExcelReport.TraceFields?.GeneralTraceFields?.SheetName
                                        Dim measNumber = ExcelReport.TraceFields?.GeneralTraceFields?.MeasNumber
                                        If Not charNameStartValue Is Nothing Then
                                            Dim pcdTraceData = PcdTraces
                                            ' FirstOrDefault returns the first trace whose name
                                            ' matches, or Nothing when none does.
                                            Dim nameTrace = pcdTraceData.Where(Function(t) t.Name_ = charNameStartValue).FirstOrDefault()
                                            Dim measNumberTrace = pcdTraceData.Where(Function(t) t.Name_ = measNumber).FirstOrDefault()
                                            ' Val reads the leading number of the trace value, so
                                            ' "12abc" gives 12. A missing trace gives 0. CInt then
                                            ' rounds, so "3.5" becomes 4.
                                            Dim measNumberIndex = CInt(Val(measNumberTrace?.Value_))
                                            ' Without a sheet-name trace nothing is exported. The
                                            ' status below then reports the unwritten result.
                                            If nameTrace?.Name_ IsNot Nothing Then
                                                ' The value of the sheet-name trace is passed as the
                                                ' sheet name, together with the parsed measurement
                                                ' number.
                                                exportResult = CreateExcelDataXD1(sFile, nameTrace.Value_, measNumberIndex, StStripFirst)
                                            End If
                                        End If
                                    End If
                                    ' The XLDESIGN1 status uses Item1. When that is Nothing,
                                    ' UpdateStatus falls back to sFile.
                                    UpdateStatus(sFile, exportResult)

                                Case Else
                                    ' Design types other than the two known ones skip the part
                                    ' without writing a status.
                                    Continue For
                            End Select
                        End If
                    Next

                Case Else
                    ' Single export maps the currently selected combo entry to its myDimensions
                    ' index and makes it the ListIndex part.
                    Dim nr = PartIndexOfComboItem(CbFileName.SelectedIndex)
                    ListIndex = nr
                    If myDimensions(nr).ca?.Count > 0 Then

                        ' Same nullable rule as in the loop: GetExcelTraces runs when the
                        ' AsciiTraces list is missing or empty.
                        Dim isTraceDataTable As Boolean? = myDimensions(nr).AsciiTraces?.Count > 0
                        If Not isTraceDataTable.GetValueOrDefault() Then
                            GetExcelTraces()
                        End If

                        ' An unknown design type matches no branch here, so nothing is exported
                        ' and no status is written.
                        Select Case ExcelReport.DesignType.ToUpper()
                            Case "DEFAULT"
                                ' On this path tempFile still equals sFile, so both path arguments
                                ' are the same file.
                                exportResult = CreateExcelData(sFile, tempFile, StStripFirst, False)
                                UpdateStatus(sFile, exportResult)

                                ' Fallunterscheidung Quindos / DataMaticExcel
                                Dim secondExcelFile As String
                                If SecondXlFileNeeded() Then
                                    secondExcelFile = StartArgs.StartParameter("SecondExcelFile")
                                    exportResult = CreateExcelData(secondExcelFile, secondExcelFile, StStripFirst, True)
                                    UpdateStatus(secondExcelFile, exportResult)
                                End If

                            ' exportResult still holds the initial failure tuple here, so a
                            ' missing trace or sheet name is reported as a failed write.
                            Case "XLDESIGN1"
                                If PcdTraces?.Count > 0 Then
                                    Dim charNameStartValue = ExcelReport.TraceFields?.GeneralTraceFields?.SheetName
                                    Dim measNumber = ExcelReport.TraceFields?.GeneralTraceFields?.MeasNumber
                                    If Not charNameStartValue Is Nothing Then
                                        Dim pcdTraceData = PcdTraces
                                        Dim nameTrace = pcdTraceData.Where(Function(t) t.Name_ = charNameStartValue).FirstOrDefault()
                                        Dim measNumberTrace = pcdTraceData.Where(Function(t) t.Name_ = measNumber).FirstOrDefault()
                                        Dim measNumberIndex = CInt(Val(measNumberTrace?.Value_))
                                        If nameTrace?.Name_ IsNot Nothing Then
                                            exportResult = CreateExcelDataXD1(sFile, nameTrace.Value_, measNumberIndex, StStripFirst)
                                        End If
                                    End If
                                End If
                                UpdateStatus(sFile, exportResult)
                        End Select
                    End If
            End Select

            ' The open-file and open-folder buttons appear whenever the export ends without an
            ' exception, even if Item3 reported a failure.
            PbOpenFile.Visible = True
            PbOpenFolder.Visible = True
            StopProgressBar(StStripFirst)
        Catch ex As FileNotFoundException
            [UpdateStatusLabel](LangString("Status_ExcelCantWritten"), StatusFirst, True)
            StopProgressBar(StStripFirst)
            WriteErrorMessage(ex, True, Nothing)
        Catch ex As Exception
            [UpdateStatusLabel](LangString("Status_ExcelCantWritten"), StatusFirst, True)
            StopProgressBar(StStripFirst)
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ' Returns the myDimensions index of the part shown at the given combo box position, or -1.
    Private Function PartIndexOfComboItem(comboIndex As Integer) As Integer
        ' pos counts only parts with characteristics, the same rule ImportData uses when it fills
        ' the combo box. For example, with ca counts 3, 0 and 2, combo position 1 returns index 2.
        Dim pos As Integer = -1
        For i = 0 To myDimensions.Count - 1
            If myDimensions(i).ca?.Count > 0 Then
                pos += 1
                If pos = comboIndex Then Return i
            End If
        Next
        ' A position beyond the listed parts, or a negative one, returns -1.
        Return -1
    End Function

    Private Sub UpdateStatus(ByVal xlFile As String, expo As Tuple(Of String, String, Boolean))
        Try
            ' Item2 is the default; the Select below picks the field that belongs to the current
            ' design type.
            Dim exportFile As String = expo.Item2
            ' Melde-Text aktualisieren:
            Dim fileWriteText As String = LangString("Status_ExcelFileWritten")
            '                                       "Die Datei '{0}' wurde geschrieben."
            Dim fileWriteErrorText As String = LangString("Status_ExcelCantWritten")
            '                                       "Die Datei '{0}' konnte nicht gespeichert werden (evt. bereits geöffnet?)"

            Select Case ExcelReport.DesignType.ToUpper()
                ' DEFAULT exports report Item2, the path that ExportExcel also carries forward in
                ' tempFile.
                Case "DEFAULT"
                    exportFile = expo.Item2
                Case "XLDESIGN1"
                    exportFile = expo.Item1
            End Select

            ' Falls back to the name the caller passed when the tuple holds no path.
            If exportFile Is Nothing Then exportFile = xlFile

            ' Item3 decides between the success text and the error text. Only the error case
            ' passes True to the status label.
            Select Case expo.Item3
                Case True
                    ' String.Replace fills the placeholder, so any other braces in the translated
                    ' text are left untouched.
                    [UpdateStatusLabel](fileWriteText.Replace("{0}", exportFile), StatusFirst, False)
                Case Else
                    [UpdateStatusLabel](fileWriteErrorText.Replace("{0}", exportFile), StatusFirst, True)
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ' -----------------------------------------------------------------------
    ' | INFO-SEITE ANZEIGEN                                               |
    ' -----------------------------------------------------------------------
    Private Sub InfoPage()

        Try
            Dim tlp As TableLayoutPanel = TlpInfo
            ' The form's own resource file holds the localized caption under "$this.Text". Its
            ' "{0}" placeholder is used as the version template.
            Dim resources As New ResourceManager(GetType(FormFirst))
            Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
            Dim infoText As String = CStr(resources.GetObject("$this.Text", CultureInfo.GetCultureInfo(UICulture)))
            Dim infoVers As Integer = info.FilePrivatePart

            ' Layout is suspended while value labels are added to the table and resumed once they
            ' are all in place.
            tlp.SuspendLayout()

            ' Only administrators can request a license.
            BtLicRequest.Enabled = IsAdmin()
            If BtLicRequest.Enabled Then
                ' Volume?.Equals yields Nothing when Volume is Nothing, which If treats as False.
                ' The rehost button's visibility is changed only inside this branch.
                If LicenseInfo.Volume?.Equals("1") Then
                    BtLicRehost.Visible = File.Exists(Path.Combine(Application.StartupPath, AppInformations.LicenseOrLicenseRequestFile))
                End If
            End If

            ' With minor 2, build 5 and private part 17, the "{0}" in the caption becomes "2.5"
            ' and ".17" is appended to the whole text.
            LblAboutApp.Text = infoText.Replace("{0}", info.FileMinorPart & "." & info.FileBuildPart) & "." & infoVers
            LblFramework.Text = AssemblyFrameWork()

            With LicenseInfo
                Dim addOptions As New List(Of String)

                ' The trailing empty argument keeps the default isIndex = False, so the value is
                ' shown as given.
                SetLicenseInfo(tlp, LblLicOwner, .CustomerName, )
                SetLicenseInfo(tlp, LblLicCity, .Plant, )
                SetLicenseInfo(tlp, LblLicOrderNo, .OrderNumber, )
                SetLicenseInfo(tlp, LblLicVersion, .Version, )
                ' Type and volume are codes. With isIndex = True, SetLicenseInfo turns them into
                ' resource keys.
                SetLicenseInfo(tlp, LblLicType, .Type, True, "TYPE")
                SetLicenseInfo(tlp, LblLicVolume, .Volume, True)

                ' Each option code is converted to an integer and used as an index into the
                ' language strings. A code that fails to convert or to look up is logged and left
                ' out.
                If .AdditionalOptions?.Count > 0 Then
                    For i = 0 To .AdditionalOptions.Count - 1
                        Dim addOpt As String
                        Try
                            addOpt = AppInformations.LanguageStrings.AdditionalOptions(Convert.ToInt32(.AdditionalOptions(i)))
                            ' Curly braces are removed from the option text before it is shown.
                            addOpt = Regex.Replace(addOpt, "[{}]", String.Empty)
                            addOptions.Add(addOpt)
                        Catch ex As Exception
                            WriteErrorMessage(ex, False, Nothing)
                        End Try
                    Next
                    ' The options row is filled only when there is at least one option. Entries
                    ' are joined by a comma and three spaces.
                    SetLicenseInfo(tlp, LblLicOptions, String.Join(",   ", addOptions.ToArray))
                End If

                If Not .ExpiryDate Is Nothing Then
                    Select Case .ExpiryDate.ToUpper
                        ' Because of ToUpper, "unbegrenzt" in any casing shows a dash instead of a
                        ' date.
                        Case "UNBEGRENZT"
                            SetLicenseInfo(tlp, LblLicExpiration, "-")
                        Case Else
                            Try
                                Dim dateFormat = CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern
                                ' The stored date must follow the German day.month.year pattern.
                                ' It is then shown in the UI culture's short date format.
                                Dim expiryDate = Date.ParseExact(.ExpiryDate, "dd.MM.yyyy", CultureInfo.GetCultureInfo("de-DE"))
                                Dim expiryDateLocal = expiryDate.ToString(dateFormat)
                                SetLicenseInfo(tlp, LblLicExpiration, expiryDateLocal, )
                            Catch ex As Exception
                                ' A date that cannot be parsed is shown exactly as stored.
                                SetLicenseInfo(tlp, LblLicExpiration, .ExpiryDate, )
                            End Try
                    End Select
                End If
                If Not .DongleID Is Nothing Then
                    SetLicenseInfo(tlp, LblLicKey, .DongleID, )
                End If
            End With

            tlp.ResumeLayout()

            ShowPage(SplitContInfo)
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

    End Sub

    Private Sub SetLicenseInfo(tlp As TableLayoutPanel, lbl As Label,
                               licInfoText As String, Optional isIndex As Boolean = False, Optional volume As String = "VOLUME")
        Try
            ' A Nothing value adds no label, so the row keeps only its caption.
            If Not licInfoText Is Nothing Then

                Dim ressourceText As String = Nothing

                ' The value label's name is the caption label's name with "2" appended, for
                ' example LblLicOwner2.
                Dim lblVal As New Label With {
                    .Name = lbl.Name & 2
                }

                ' If a label with that name already exists, nothing is added. Repeated calls to
                ' InfoPage therefore neither duplicate nor refresh a value.
                If tlp.Controls.Find(lblVal.Name, True).Length = 0 Then

                    Select Case isIndex
                        Case True
                            ' The prefix and the value form the resource key, so type "2" becomes
                            ' "LicenseType2". Any other volume argument leaves the prefix Nothing,
                            ' and the key is then the bare value.
                            Select Case volume
                                Case "TYPE"
                                    ressourceText = "LicenseType"
                                Case "VOLUME"
                                    ressourceText = "LicenseVolume"
                            End Select
                            ressourceText &= licInfoText
                            ' A key missing from the resources gives the label no text.
                            lblVal.Text = My.Resources.ResourceManager.GetString(ressourceText, CultureInfo.GetCultureInfo(UICulture))
                        Case Else
                            lblVal.Text = licInfoText.ToString
                    End Select

                    lblVal.AutoSize = True
                    ' The left margin is fixed at 5. The other margins are copied from the caption
                    ' label so both labels line up.
                    lblVal.Margin = New Padding(5, lbl.Margin.Top, lbl.Margin.Right, lbl.Margin.Bottom)

                    ' The value is placed in the cell to the right of its caption, in the same
                    ' row.
                    tlp.Controls.Add(lblVal, tlp.GetColumn(lbl) + 1, tlp.GetRow(lbl))

                    ' Only the dongle key label gets the double-click copy handler.
                    If lbl Is LblLicKey Then
                        AddHandler lblVal.DoubleClick, AddressOf LblTextCopy_DoubleClick
                    End If
                End If

            End If
        Catch ex As Exception
            ' Errors here are logged with False as the second argument, while most other methods
            ' in the file pass True.
            WriteErrorMessage(ex, False, Nothing)
        End Try
    End Sub

    ' -----------------------------------------------------------------------
    ' | LICENSE REQUEST ANZEIGEN                                             |
    ' -----------------------------------------------------------------------
    Private Sub BtLicRequest_Click(sender As Object, e As EventArgs) Handles BtLicRequest.Click
        Dim licRequestForm As New Engine_PCDLRN.frmLicenseRequest

        ' The request dialog is modal. Show is called afterwards to bring this form back up.
        licRequestForm.ShowDialog()
        Show()
    End Sub

    ' -----------------------------------------------------------------------
    ' | LIZENZ UMREGISTRIEREN                                                |
    ' -----------------------------------------------------------------------
    Private Sub BtLicRehost_Click(sender As Object, e As EventArgs) Handles BtLicRehost.Click
        Dim message As String = LangString("Msg_RehostLicense")
        ' "Möchten Sie die Lizenz wirklich umregistrieren?"

        Try
            ' A new top-most form is used as owner so the question appears above other windows.
            ' The default button is No, and only Yes continues; No and Cancel do nothing.
            If MessageBox.Show(New Form With {.TopMost = True}, message,
                FormTitle(False, False),
                MessageBoxButtons.YesNoCancel,
                MessageBoxIcon.Question,
                MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim lic As New Engine_PCDLRN.License
                ' Rehosting uses the license or request file in the application's startup folder,
                ' the same file whose existence makes the button visible.
                Dim rehostSuccess As Boolean = lic.RehostLicense(Path.Combine(Application.StartupPath, AppInformations.LicenseOrLicenseRequestFile))

                ' A failed rehost shows no message.
                If rehostSuccess Then
                    message = LangString("Msg_Rehosted")
                    ' "Die Lizenz wurde erfolgreich umregistriert."
                    MessageBox.Show(New Form With {.TopMost = True},
                        message, FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Private Sub LblTextCopy_DoubleClick(sender As Object, e As EventArgs)
        ' The handler is attached only to the dongle label in SetLicenseInfo, so the sender is
        ' always a Label.
        Dim lbl As Label = CType(sender, Label)
        Clipboard.SetText(lbl.Text)
    End Sub

    ' -----------------------------------------------------------------------
    ' | HANDBUCH ANZEIGEN                                                   |
    ' -----------------------------------------------------------------------
    Private Sub BtManual_Click(sender As Object, e As EventArgs) Handles BtManual.Click
        OpenManual()
    End Sub

    Private Sub TogButTheme_CheckedChanged(sender As Object, e As EventArgs) Handles TogButTheme.CheckedChanged
        ' The toggle's new state is applied through ChangeTheme.
        ChangeTheme(CType(sender, CustControl.CustomToggleButton))
    End Sub

    Private Sub LblThemeDark_Click(sender As Object, e As EventArgs) Handles LblThemeDark.Click
        ' Flipping the toggle raises its CheckedChanged event, so a click on the label also runs
        ' ChangeTheme.
        TogButTheme.Checked = Not TogButTheme.Checked
    End Sub

    Private Sub ChangeTheme(tog As CustControl.CustomToggleButton)
        Try
            ' While the form is still loading, toggling changes neither the setting nor any
            ' colours.
            If FormIsLoaded Then
                ' A checked toggle means the light theme.
                AppSettings.General.ThemeLight = tog.Checked
                RecolorThemes(SplitContBase.Panel2)
                ' The batch and search forms are recoloured only when they exist and are visible.
                If Not FormBatch.IsDisposed Then
                    If FormBatch.Visible Then
                        RecolorThemes(FormBatch.SplitContBatch.Panel2)
                    End If
                End If
                If Not FormSearch.IsDisposed Then
                    If FormSearch.Visible Then
                        RecolorThemes(FormSearch.PanSearch)
                    End If
                End If
                ' After recolouring, the grid, logo, separator lines and border are redrawn so
                ' they match the new theme.
                DgvCharValuesFill(DgvCharacteristicProperties, 0)
                HexLogo(tog)
                DrawLines(My.Settings.SeparateCategories)
                RecolorAmpelBorder()
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ' -----------------------------------------------------------------------
    ' | DATEI ÖFFNEN-DIALOG                                                 |
    ' | Öffnet einen Dateiauswahl-Dialog                                    |
    ' -----------------------------------------------------------------------
    Private Sub DlgOpenFile(pb As PictureBox, initDir As String, filter As String, ext As String)

        Try
            ' The settings are collected in an OpenFileDlg with multi-select always on, then
            ' handed to OpenFile.
            Dim ofd As New OpenFileDlg With {
                .Filter = filter,
                .DefaultExt = ext,
                .InitDir = initDir,
                .MultiSelect = True
            }

            OpenFile(ofd, pb)
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

    End Sub

    Private Sub OpenFile(dlg As OpenFileDlg, pb As PictureBox)

        Try
            If Not dlg Is Nothing Then
                ' Die Statusleiste entleeren, der Text wird durch den Statustext ersetzt
                [UpdateStatusLabel]("", StatusFirst, False)

                ' The stored settings are copied into a standard Windows file dialog.
                Dim ofd As New OpenFileDialog With {
                    .Filter = dlg.Filter,
                    .DefaultExt = dlg.DefaultExt,
                    .Multiselect = dlg.MultiSelect,
                    .InitialDirectory = dlg.InitDir
                }

                If ofd.ShowDialog = DialogResult.OK Then 'Wartet, bis ok geklickt wird.'
                    ' Only after OK is the home screen cleared and the import list replaced.
                    ' Cancel leaves earlier data in place.
                    ClearHomeScreen()
                    ShowPage(SplitContHome)
                    ImportFiles = New List(Of String)
                    ' Gewählte Dateien in ImportFiles übertragen:
                    ImportFiles.AddRange(ofd.FileNames)

                    ' Trace-/Line-Liste initialisieren:
                    FileTraces = New List(Of List(Of ClsTrace))

                    ' The picture box that was clicked decides the importer. Any other picture box
                    ' clears the screen but imports nothing.
                    Select Case True
                        Case pb Is PbImportQuindos
                            ImportData("QUIN")
                            ' The folder of the first chosen file is remembered for the next
                            ' dialog.
                            My.Settings.LastPathQuindos = Path.GetDirectoryName(ofd.FileNames(0))
                        Case pb Is PbImportQdas
                            ImportData("STAT")
                            My.Settings.LastPathQdas = Path.GetDirectoryName(ofd.FileNames(0))
                    End Select
                Else
                    ' Daten zurücksetzen, falls bereits Daten geladen sind
                    If Not myDimensions Is Nothing Then
                        ' On cancel, the currently selected part is redrawn if data was already
                        ' loaded.
                        If myDimensions(ListIndex).ca.Count > 0 Then
                            FillData()
                        End If
                    End If
                    ' Die Statusleiste entleeren
                    [UpdateStatusLabel]("", StatusFirst, False)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

    End Sub

    Private Sub ImportData(importType As String)

        Try
            If Not ImportFiles Is Nothing Then
                Dim outputText As String
                Dim noError As Boolean

                ' ListIndex is reset and myDimensions replaced, so every import starts from an
                ' empty part list.
                ListIndex = -1

                myDimensions = New BindingList(Of Characteristics)

                ' Alle ausgewählten Dateien nacheinander auslesen:
                For index As Integer = 0 To ImportFiles.Count - 1

                    ' The progress bar is restarted and the status cleared for each file.
                    StartProgressBar(StStripFirst)
                    [UpdateStatusLabel]("", StatusFirst, False)

                    Select Case importType.ToUpper()
                        Case "QUIN"
                            ' The result of each import call decides whether an error status is
                            ' shown for that file.
                            noError = ImportQuindosFile(ImportFiles(index), StStripFirst)
                        Case "STAT"
                            noError = ImportQdasFile(ImportFiles(index), StStripFirst)
                    End Select

                    ' A failed file shows an error naming that file. A later failure overwrites
                    ' this status.
                    If Not noError Then
                        StopProgressBar(StStripFirst)
                        outputText = LangString("Status_FileImportError")
                        ' "Die Datei '{0}' konnte nicht richtig eingelesen werden."
                        [UpdateStatusLabel](outputText.Replace("{0}", ImportFiles(index)), StatusFirst, True)
                    End If

                Next

                ' Gefraggte Teile richtig durchnummerieren:
                For i = 0 To myDimensions.Count - 1 'durchlaufen der Arraygröße/Anzahl der importierten Teile
                    ' Only parts with characteristics go into the combo box. PartIndexOfComboItem
                    ' relies on this rule.
                    If myDimensions(i).ca.Count > 0 Then
                        Me.CbFileName.Items.Add(myDimensions(i).DFileName) 'Füllen der Combobox/Dropdown-Liste mit den Namen der Teile

                        ' Derived values are computed only for STAT imports.
                        Select Case importType.ToUpper()
                            Case "STAT"
                                With myDimensions(i).ca
                                    For index = 0 To .Count - 1
                                        Dim localC = .Item(index)
                                        ' With NOM 10.0, MEAS 10.3, LTOL -0.1 and UTOL 0.2, the
                                        ' results are DEV 0.3, MIN 9.9 and MAX 10.2. Since MEAS is
                                        ' above MAX, OOT is 0.1.
                                        localC.DEV = localC.MEAS - localC.NOM
                                        localC.MIN = localC.NOM + localC.LTOL
                                        localC.MAX = localC.NOM + localC.UTOL

                                        If localC.MEAS < localC.MIN Then
                                            localC.OOT = localC.MEAS - localC.MIN 'Wert ist übernötig, allerdings zur Veranschaulichung
                                        ElseIf localC.MEAS > localC.MAX Then
                                            localC.OOT = localC.MEAS - localC.MAX 'Wert ist übernötig, allerdings zur Veranschaulichung
                                        Else
                                            localC.OOT = 0
                                        End If

                                        ' Kreisnummern bzw. fortlaufende Dimensionsnummerierung:
                                        If index = 0 Then Dim_ItemCounter = 1
                                        If index > 0 Then
                                            Select Case localC.ID
                                                Case .Item(index - 1).ID
                                                    Dim_ItemCounter += 1
                                                Case Else
                                                    Dim_ItemCounter = 1
                                            End Select
                                        End If
                                        localC.DimItemCounter = Dim_ItemCounter
                                        ' DimNumber is the 1-based position of the characteristic
                                        ' within its part.
                                        localC.DimNumber = index + 1
                                    Next
                                End With
                        End Select
                    End If
                Next

                If myDimensions.Count > 0 Then
                    Select Case importType.ToUpper
                        Case "QUIN"
                            ImportFrom = "QUINDOS"
                        Case "STAT"
                            ImportFrom = "QDAS"
                    End Select

                    ' The first listed part is selected when the combo box has any entries.
                    If CbFileName.Items.Count > 0 Then CbFileName.SelectedIndex = 0

                    ShowConfigFile()
                    StopProgressBar(StStripFirst)

                    ' A single part without characteristics is reported as an import error. With
                    ' several parts, success is always reported, naming the first file.
                    Select Case myDimensions.Count
                        Case 1
                            If myDimensions(0).ca.Count > 0 Then
                                outputText = LangString("Status_FileImported")
                                ' Die Datei '{0}' wurde eingelesen.
                                [UpdateStatusLabel](outputText.Replace("{0}", ImportFiles(0)), StatusFirst, False)
                            Else
                                outputText = LangString("Status_FileImportError")
                                ' Die Datei '{0}' konnte nicht richtig eingelesen werden.
                                [UpdateStatusLabel](outputText.Replace("{0}", ImportFiles(0)), StatusFirst, True)
                            End If
                        Case Else
                            outputText = LangString("Status_FileImported")
                            ' Die Datei '{0}' wurde eingelesen.
                            [UpdateStatusLabel](outputText.Replace("{0}", ImportFiles(0)), StatusFirst, False)
                    End Select
                Else
                    ' When no part was read at all, the error status names the first selected
                    ' file.
                    outputText = LangString("Status_FileImportError")
                    ' Die Datei '{0}' konnte nicht richtig eingelesen werden.
                    [UpdateStatusLabel](outputText.Replace("{0}", ImportFiles(0)), StatusFirst, True)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try

    End Sub

    Private Sub ClearHomeScreen()
        Try
            With Me
                ' When called from another thread, ClearHome is marshalled onto the form's UI
                ' thread with Invoke.
                If .InvokeRequired Then
                    .Invoke(Sub() ClearHome())
                Else
                    ClearHome()
                End If
            End With
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub
#End Region
End Class
