' Keeps the UI language in the UICulture value and builds localized captions and combo lists from
' the application resources in that culture. ChangeLanguage sets the culture from a combo index.
' The list builders read keys made of a fixed prefix plus a running number, so their loop ranges
' must match the keys in the resources, and list positions equal key numbers. The Rewrite routines
' use that equality to turn what the user picked back into key numbers and resource texts, which
' they store in the ASCII report settings. The Excel design list is also filtered by the license's
' additional options.
Imports System.Globalization
Imports System.Threading

Module Mdl_Language

    'Languages
    ' EN      0
    ' DE      1
    ' FR      2
    ' IT      3
    ' NL      4
    ' DK      5
    ' BR      6  CZ
    ' ES      7
    ' CN      8 
    ' TW      9
    ' CS-CZ   10
    ' JA-JP   11
    ' PL      12
    ' TU      13
    ' HU      14
    ' RU      15 
    ' S1      16
    ' S2      17 

    Public Sub ChangeLanguage(ByVal CbIndex As Integer)


        ' Indices follow the table above: only 0 to 4 get a culture name, 5 to 17 get an empty
        ' name, and any index outside 0 to 17, such as -1, falls back to en-US.
        Select Case CbIndex
            Case 0
                UICulture = "en-US"
            Case 1
                UICulture = "de-DE"
            Case 2
                UICulture = "fr-FR"
            Case 3
                UICulture = "it-IT"
            Case 4
                UICulture = "nl-NL"
            Case 5
                UICulture = ""
            Case 6
                UICulture = ""
            Case 7
                UICulture = ""
            Case 8
                UICulture = ""
            Case 9
                UICulture = ""
            Case 10
                UICulture = ""
            Case 11
                UICulture = ""
            Case 12
                UICulture = ""
            Case 13
                UICulture = ""
            Case 14
                UICulture = ""
            Case 15
                UICulture = ""
            Case 16
                UICulture = ""
            Case 17
                UICulture = ""
            Case Else
                UICulture = "en-US"
        End Select

        ' Only the UI culture of the calling thread changes; CurrentCulture, which controls number
        ' and date formatting, stays as it was. Resource lookups in this module pass UICulture
        ' explicitly, so they follow the new language on any thread.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(UICulture)
    End Sub

    Public Function ChangeCulture(toCulture As String) As Boolean

        Try
            Dim fromCulture As String = CultureInfo.CurrentCulture.Name
            Dim objMessageConverter As New Engine.CultureInfo

            ' String.Equals compares by exact characters, so "de-de" against "de-DE" counts as
            ' different and still calls SetCulture. The function returns False on every path.
            If Not fromCulture.Equals(toCulture) Then
                Dim newCulture As CultureInfo = objMessageConverter.SetCulture(WorkingPath, toCulture)

            End If
        Catch ex As Exception
            Call WriteErrorMessage(ex, False, Nothing)
        End Try

        Return False
    End Function

    Public Function LangString(sString As String) As String

        Try
            ' Returns Nothing when the key is missing, or when UICulture is not a valid culture
            ' name; in the second case the exception is swallowed without going to
            ' WriteErrorMessage, unlike the other routines here.
            Return My.Resources.ResourceManager.GetString(sString, System.Globalization.CultureInfo.GetCultureInfo(UICulture))


        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>Get ascii output file name combobox method items from Resources</summary>
    Public Function SetAscOutputFileNameCb() As List(Of String)
        ' Reads CbAscOutputFileNameItem0 to 5 in order, so list position equals key number, which
        ' RewriteCbFileNameItems relies on. A missing key adds Nothing and keeps the positions
        ' aligned, and on an exception the entries read so far are returned.
        Dim rufCode As String = "CbAscOutputFileNameItem"
        Dim items As New List(Of String)
        Try
            Dim rec = My.Resources.ResourceManager
            For i = 0 To 5
                Dim itemTranslate As String = rec.GetString(rufCode & i, System.Globalization.CultureInfo.GetCultureInfo(UICulture))
                items.Add(itemTranslate)
            Next
            Return items
        Catch ex As Exception
            Call WriteErrorMessage(ex, True, Nothing)
            Return items
        End Try
    End Function

    Public Function SetFilterCb() As List(Of String)
        ' Same pattern with five keys, CbOutputFilter0 to 4, and a partial list on failure.
        Dim rufCode As String = "CbOutputFilter"
        Dim items As New List(Of String)
        Try
            Dim rec = My.Resources.ResourceManager
            For i = 0 To 4
                Dim itemTranslate As String = rec.GetString(rufCode & i, System.Globalization.CultureInfo.GetCultureInfo(UICulture))
                items.Add(itemTranslate)
            Next
            Return items
        Catch ex As Exception
            Call WriteErrorMessage(ex, True, Nothing)
            Return items
        End Try
    End Function

    ''' <summary>Get ascii output method items from Resources</summary>
    Public Sub SetAsciiCb(dgv As DataGridView)
        Try
            Dim rufCode As String = "DgvAsciiCb"
            Dim items As New List(Of String)
            ' Column 0 must be a combo box column; otherwise the conversion throws, the error is
            ' logged and the column keeps its old items. The 24 texts DgvAsciiCb0 to 23 become its
            ' DataSource, so a text's position equals its key number, which RewriteAsciiCbItems
            ' uses to turn a cell value back into a number.
            Dim cBox As DataGridViewComboBoxColumn = dgv.Columns(0)
            Dim rec = My.Resources.ResourceManager
            For i = 0 To 23
                Dim itemTranslate As String = rec.GetString(rufCode & i, System.Globalization.CultureInfo.GetCultureInfo(UICulture))
                items.Add(itemTranslate)
            Next
            cBox.DataSource = items
        Catch ex As Exception
            Call WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    'gets trace field items from resources
    Public Function SetTraceFieldsCb() As Dictionary(Of Integer, String)
        Dim rufCode As String = "DgvTracesCb"
        Dim items As New List(Of String)
        ' Key 0 holds an empty entry ahead of the translated labels under keys 1 to 3. XlTFSource
        ' uses the same DgvTracesCb keys, so its labels match these combo texts.
        Dim opts As New Dictionary(Of Integer, String) From {{0, String.Empty}}
        Try
            Dim rec = My.Resources.ResourceManager
            For i = 1 To 3
                Dim num = i
                Dim itemTranslate As String = rec.GetString(rufCode & i, System.Globalization.CultureInfo.GetCultureInfo(UICulture))
                opts.Add(num, itemTranslate)
            Next

            Return opts
        Catch ex As Exception
            Call WriteErrorMessage(ex, True, Nothing)
            Return opts
        End Try
    End Function

    ''' <summary>Get GenTraceField for DataGridview cb Table</summary>
    Public Function XlTFSource() As Dictionary(Of String, String)
        Try
            Dim kvCbFldByName As New Dictionary(Of String, String)
            Dim genFld As GenTraceFields = ExcelReport.TraceFields.GeneralTraceFields

            'trace field names for datagridview combo field; must be equal the name in i18n resource
            Dim rcCode = "DgvTracesCb"

            ' When GeneralTraceFields is Nothing, a single empty pair is returned; a Nothing
            ' ExcelReport or TraceFields throws instead and reaches the Catch, which returns the
            ' same pair.
            Dim gcRc As Boolean = IsNothing(genFld)
            If gcRc Then Return New Dictionary(Of String, String) From {{String.Empty, String.Empty}}

            ' Each field that is not Nothing is stored under its label in the current culture, for
            ' example the DgvTracesCb1 text mapped to BookName. If a label is missing (a Nothing
            ' key) or two labels translate the same, Add throws, and the whole result becomes the
            ' empty fallback pair.
            If Not IsNothing(genFld.BookName) Then
                kvCbFldByName.Add(LangString(rcCode & 1), genFld.BookName)
            End If
            If Not IsNothing(genFld.SheetName) Then
                kvCbFldByName.Add(LangString(rcCode & 2), genFld.SheetName)
            End If
            If Not IsNothing(genFld.MeasNumber) Then
                kvCbFldByName.Add(LangString(rcCode & 3), genFld.MeasNumber)
            End If

            Return kvCbFldByName
        Catch ex As Exception
            Call WriteErrorMessage(ex, True, Nothing)
            Return New Dictionary(Of String, String) From {{String.Empty, String.Empty}}
        End Try

    End Function

    Public Sub PrepareDgvChar(dgv As DataGridView)
        Try
            Dim iNum As Integer
            ' The row count is captured before the grid is cleared, so the height adjustment below
            ' runs only when the number of rows really changes.
            Dim dgvCnt = dgv.RowCount
            ' The import source sets the row count: 12, 16, or 24 for any other source. ToUpper
            ' makes the match ignore case, and a Nothing ImportFrom throws and is logged before
            ' the grid is cleared.
            Select Case ImportFrom.ToUpper
                Case "QUINDOS"
                    iNum = 12
                Case "QDAS"
                    iNum = 16
                Case Else
                    iNum = 24
            End Select

            dgv.Rows.Clear()
            Dim rcCode As String = "DgvCharLabel"
            For i = 1 To iNum
                Select Case ImportFrom.ToUpper
                    Case "QDAS"
                        With My.Resources.ResourceManager
                            ' For the 16-row source, rows 1 to 15 take DgvCharLabel1 to 15 and the
                            ' last row takes DgvCharLabel0, so label 16 is never read. Continue
                            ' For skips the normal add for that row.
                            If i = iNum Then
                                dgv.Rows.Add(
                                    .GetString _
                                    (rcCode & 0 _
                                    , System.Globalization.CultureInfo.GetCultureInfo(UICulture)
                                    ))
                                Continue For
                            End If

                            dgv.Rows.Add(
                                .GetString _
                                (rcCode & i _
                                , System.Globalization.CultureInfo.GetCultureInfo(UICulture)
                                ))
                        End With
                    Case Else
                        With My.Resources.ResourceManager
                            dgv.Rows.Add(
                                .GetString _
                                (rcCode & i _
                                , System.Globalization.CultureInfo.GetCultureInfo(UICulture)
                                ))
                        End With
                End Select
            Next

            ' For example, switching from 24 rows to 12 calls SetTlpCellHeight with 1.3, while
            ' preparing again with the same source leaves the layout alone.
            If Not dgv.RowCount.Equals(dgvCnt) Then
                Dim myHeight = 1.3
                Call SetTlpCellHeight(dgv, myHeight)
            End If

        Catch ex As Exception
            Call WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Public Function DescriptReportDesign() As List(Of String)
        Try
            With My.Resources.ResourceManager
                Dim rdp As New List(Of String)
                Dim rcCode = "DgvReportDataLabel"
                ' Reads 21 labels, DgvReportDataLabel0 to 20, in key order. On failure an empty
                ' list is returned, not the part already read.
                For i = 0 To 20
                    rdp.Add(
                        .GetString _
                    (rcCode & i _
                    , System.Globalization.CultureInfo.GetCultureInfo(UICulture)) _
                    )
                Next

                Return rdp
            End With
        Catch ex As Exception
            Call WriteErrorMessage(ex, True, Nothing)
        End Try

        Return New List(Of String)
    End Function

    Public Sub RewriteCbFileNameItems(pan As Panel, sep As String, useCounter As Boolean)
        Try
            Dim rufCode As String = "CbOutputFileName"
            ' Combos named CbOutputFileName1 up to MaxCbxOutputFileName are looked up by name in
            ' the panel. If one is missing, the lookup gives Nothing and the next access throws;
            ' the error is logged and AsciiReport.OutputFile is left untouched.
            Dim allCbFND = SetAscOutputFileNameCb()
            ' Name starts with five empty slots, and slot i-1 belongs to combo i, so a combo with
            ' no selection leaves its slot empty.
            Dim nOutFile As New OutFile With {.Separator = sep, .UseCounter = useCounter, .Name = New List(Of String) From {"", "", "", "", ""}}

            Dim cbFnD1 = DirectCast(pan.Controls(rufCode & 1), ComboBox)
            For i = 1 To MaxCbxOutputFileName
                Dim cb As ComboBox = DirectCast(pan.Controls(rufCode & i), ComboBox)

                ' Both index 0, the first item, and -1, no selection, leave the slot empty.
                If cb.SelectedIndex > 0 Then
                    Dim cbValIdx As Integer
                    ' The text is looked up among the items of combo 1, not the combo's own items,
                    ' and that position indexes the SetAscOutputFileNameCb list. For example,
                    ' combo 3 showing the text at position 2 of combo 1 puts allCbFND(2) into
                    ' Name(2). This only works if every combo lists the same texts in resource key
                    ' order.
                    For j = 0 To cbFnD1.Items.Count - 1
                        If cbFnD1.Items(j).ToString = cb.Text Then
                            cbValIdx = j
                            Exit For
                        End If
                    Next

                    nOutFile.Name((i - 1)) = allCbFND(cbValIdx)
                End If
            Next

            ' The whole OutFile is replaced, so names from the previous setting do not carry over.
            AsciiReport.OutputFile = nOutFile
        Catch ex As Exception
            Call WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    Public Sub RewriteAsciiCbItems(dgv As DataGridView)
        Try
            Dim rufCode As String = "DgvAsciiCb"

            For i = 0 To dgv.RowCount - 1
                If CStr(dgv.Item(0, i).Value) <> String.Empty Then
                    Dim cBox As DataGridViewComboBoxColumn = dgv.Columns(0)
                    ' Finds the cell value in the column's list (as set by SetAsciiCb) or in its
                    ' Items, and that position is the DgvAsciiCb key number. A value that is not
                    ' in the list gives -1, the key DgvAsciiCb-1, and a Nothing ID.
                    Dim valIdx As Integer = If(TypeOf cBox.DataSource Is List(Of String), DirectCast(cBox.DataSource, List(Of String)).IndexOf(CStr(dgv.Rows(i).Cells(0).Value)), cBox.Items.IndexOf(dgv.Rows(i).Cells(0).Value))
                    ' Entries are matched to grid rows by position. A row past the current count
                    ' appends a new entry with both Num and ID; an existing entry only gets its ID
                    ' rewritten and keeps its Num. Rows whose cell 0 is empty are skipped.
                    If AsciiReport.OutputValues.AscValue.Count <= i Then
                        Dim nAscItem As New Asc_Values With {
                            .Num = valIdx,
                            .ID = My.Resources.ResourceManager.GetString _
                                 (rufCode & valIdx _
                                , System.Globalization.CultureInfo.GetCultureInfo(UICulture))
                        }
                        AsciiReport.OutputValues.AscValue.Add(nAscItem)
                    Else
                        AsciiReport.OutputValues.AscValue(i).ID = My.Resources.ResourceManager.GetString _
                                (rufCode & valIdx _
                                , System.Globalization.CultureInfo.GetCultureInfo(UICulture))
                    End If
                End If
            Next
        Catch ex As Exception
            Call WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>(Language Strings FormFirst.text) replace {0} with application version and attach  BETA if option is true</summary>
    ''' <param name="IsBeta">use this or GetBuild</param>
    Public Function FormTitle(Optional IsBeta As Boolean = False, Optional GetBuild As Boolean = False) As String
        Const c As Boolean = True
        ' The caption comes from FormFirst's own "$this.Text" resource in UICulture, not from the
        ' form's current Text.
        Dim rcManager As New Resources.ResourceManager(GetType(FormFirst))
        Dim versionInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
        Dim title As String = rcManager.GetString("$this.Text", System.Globalization.CultureInfo.GetCultureInfo(UICulture))
        Dim ver As Integer = versionInfo.FilePrivatePart
        Dim suffix As String = String.Empty
        If IsAdmin() Then
            suffix = " (Administrator)"
        End If
        If IsBeta Then
            If GetBuild Then
                title = title.Replace("{0}", versionInfo.FileMinorPart & "." & versionInfo.FileBuildPart) & " #" & ver & " BETA" & suffix
            Else
                title = title.Replace("{0}", versionInfo.FileMinorPart & "." & versionInfo.FileBuildPart) & " BETA" & suffix
            End If
        Else
            If GetBuild Then
                title = title.Replace("{0}", versionInfo.FileMinorPart & "." & versionInfo.FileBuildPart) & " #" & ver & suffix
            Else
                title = title.Replace("{0}", versionInfo.FileMinorPart & "." & versionInfo.FileBuildPart) & suffix
            End If
        End If
        Return title
    End Function

    ''' <summary>Gets excel reportDesignTypes from resources</summary>
    ''' <returns>translated design type names with their design keys, limited to the designs the license allows</returns>
    Public Function XlsDesignTypeList() As Dictionary(Of String, String)
        Dim rufCode As String = "CbExcelDesignType"
        ' The "Default" entry maps to the culture-independent CbExcelDesignType0 and is present
        ' even when the license has no options.
        Dim dsgnTyp = My.Resources.ResourceManager.GetString _
                                      (rufCode & 0 _
                                      , System.Globalization.CultureInfo.InvariantCulture)
        Dim kvDsgnTyp As New Dictionary(Of String, String) From {{"Default", dsgnTyp}}

        'Collect license matching report designs
        Dim liReports = New List(Of String)

        If IsNothing(LicenseInfo.AdditionalOptions) Then Return kvDsgnTyp

        Dim genRdsgn As String
        For Each rd In LicenseInfo.AdditionalOptions
            ' Each license option is a number used as an index into
            ' LanguageStrings.AdditionalOptions, filled by AllLicenseInformations, and the braces
            ' are stripped, so index 2 gives XlDesign1. An option that is not a number, or is out
            ' of range, throws, and with no Try here the exception reaches the caller.
            genRdsgn = AppInformations.LanguageStrings.AdditionalOptions(Convert.ToInt32(rd))
            genRdsgn = System.Text.RegularExpressions.Regex.Replace(genRdsgn, "[{}]", String.Empty)
            liReports.Add(genRdsgn)
        Next

        ' XlDesign1 is always allowed, whatever the license lists.
        If Not liReports.Contains("XlDesign1") Then liReports.Add("XlDesign1")

        ' The culture-independent text is the design key checked against the license list, and the
        ' translated text becomes the dictionary key shown to the user. Two designs that translate
        ' the same, or one that translates to "Default", make Add throw.
        For i As Integer = 1 To 5
            Dim dsgn = My.Resources.ResourceManager.GetString _
                                      (rufCode & i _
                                      , System.Globalization.CultureInfo.InvariantCulture)

            Dim res = My.Resources.ResourceManager.GetString _
                                          (rufCode & i _
                                          , System.Globalization.CultureInfo.GetCultureInfo(UICulture))



            If liReports.Contains(dsgn) = False Then Continue For

            kvDsgnTyp.Add(res, dsgn)
        Next

        Return kvDsgnTyp
    End Function
End Module
