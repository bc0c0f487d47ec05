Imports System.Globalization
Imports System.Reflection
Imports System.Resources
Imports System.Threading

''' <summary>
''' Reads localized strings from the application's resource manager, mostly as a key prefix plus a
''' numeric suffix, and turns them into dictionaries and lists that feed combo boxes, grids and the
''' window title. The shared UICultureName, set by ChangeLanguage, picks the culture for most
''' lookups, so ChangeLanguage has to run before the other methods return labels in the chosen
''' language. Four builders share one pattern: take the resource set for the culture, keep keys that
''' start with the prefix and have more after it, order them by the numeric suffix, and project the
''' result into a dictionary. Nearly every method catches its own exceptions, passes them to
''' WriteErrorMessage and returns an empty or default value instead of throwing.
''' </summary>
Module Mdl_Language
    ''' <summary>
    ''' If index is outside Cultures, the catch falls back to the first culture. Finally then sets
    ''' the thread UI culture in every case, so it ends up matching UICultureName.
    ''' </summary>
    Public Sub ChangeLanguage(index As Integer)
        Try
            UICultureName = Cultures(index)
        Catch ex As Exception
            UICultureName = Cultures(0)
        Finally
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(UICultureName)
        End Try
    End Sub

    Public Sub ChangeCulture(toCultureName As String)
        Try
            Dim fromCulture As String = CultureInfo.CurrentCulture.Name
            Dim cNames As New Engine.CultureInfo()

            ' String.Equals is ordinal and case-sensitive, so a name that differs from
            ' CultureInfo.Name only in casing still triggers SetCulture.
            If Not fromCulture.Equals(toCultureName) Then
                cNames.SetCulture(WorkingPath, toCultureName)
            End If
        Catch exc As Exception
            exc.WriteErrorMessage(False, "ChangeCulture", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' With neutral = True the invariant (default) resources are read, otherwise the UICultureName
    ''' culture with normal parent fallback. A missing key gives Nothing, and so does an exception.
    ''' XlDesignTypeValue relies on that Nothing for its fallback.
    ''' </summary>
    Public Function LangString(sString As String, Optional ByVal neutral As Boolean = False) As String
        Try
            With My.Resources.ResourceManager
                If neutral = True Then
                    Return .GetString(sString, CultureInfo.InvariantCulture)
                Else
                    Return .GetString(sString, CultureInfo.GetCultureInfo(UICultureName))
                End If
            End With
        Catch exc As Exception
            exc.WriteErrorMessage(False, "LangString", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

    Public Function OutputFileNameDataSource(cbs As ComboBox(), ResStr As String) As Dictionary(Of String, String)
        ' The entry seeded with an empty key gives the bound list a blank first choice. Every
        ' other key is the invariant text and every value is the localized text.
        Dim toDs As New Dictionary(Of String, String) From {{String.Empty, String.Empty}}

        Try
            With My.Resources.ResourceManager
                For Each CB As ComboBox In cbs
                    ' Only a combo box's position in the array matters, and the box itself is
                    ' never read. For ResStr "X" and three boxes the keys read are X0, X1 and X2.
                    ' The same box listed twice, two equal invariant texts or a missing key makes
                    ' Add throw, and the catch then returns the entries added so far.
                    Dim i As Integer = cbs.ToList.IndexOf(CB)

                    Dim neutralVal As String = .GetString(ResStr & i, CultureInfo.InvariantCulture)
                    Dim locVal As String = .GetString(ResStr & i, CultureInfo.GetCultureInfo(UICultureName))

                    toDs.Add(neutralVal, locVal)
                Next
                Return toDs
            End With
        Catch exc As Exception
            ' Beim Initialisieren nur als Trace ausgeben, kein Nachrichtenfenster
            exc.WriteErrorMessage(True, "OutputFileNameDataSource", MessageBoxIcon.Hand)
        End Try

        Return toDs
    End Function

    ''' <summary>
    ''' Builds one dictionary per entry of Cultures, in the same order, each mapping invariant text
    ''' to that culture's text for suffixes 0 to count - 1. A count of 0 gives empty dictionaries,
    ''' while any exception discards everything built so far and returns an empty list.
    ''' </summary>
    Public Function AllCultureStrings(resStr As String, count As Integer) As List(Of Dictionary(Of String, String))
        Dim allCulturesDs As New List(Of Dictionary(Of String, String))

        Try
            With My.Resources.ResourceManager
                For Each cultName As String In Cultures
                    allCulturesDs.Add(New Dictionary(Of String, String))

                    For i As Integer = 0 To count - 1
                        Dim neutralVal As String = .GetString(resStr & i, CultureInfo.InvariantCulture)
                        Dim locVal As String = .GetString(resStr & i, CultureInfo.GetCultureInfo(cultName))

                        allCulturesDs.Last.Add(neutralVal, locVal)
                    Next
                Next
                Return allCulturesDs
            End With
        Catch exc As Exception
            exc.WriteErrorMessage(True, "AllCultureStrings", MessageBoxIcon.Hand)
        End Try

        Return New List(Of Dictionary(Of String, String))
    End Function

    Public Function FeatureFilterDataSource() As Dictionary(Of String, String)
        Try
            ' Keys are full resource names such as "CbOutputFilter0", with their localized texts,
            ' ordered by numeric suffix.
            Dim lvs As Dictionary(Of String, String) = GetResourceStrings("CbOutputFilter")

            Return lvs
        Catch exc As Exception
            exc.WriteErrorMessage(True, "FeatureFilterDataSource", MessageBoxIcon.Hand)
        End Try

        Return New Dictionary(Of String, String)
    End Function

    Public Sub SetAsciiCb(dgv As DataGridView)
        Try
            ' Column 0 must be a DataGridViewComboBoxColumn, otherwise the cast throws and the
            ' error is only reported.
            Dim cb As DataGridViewComboBoxColumn = CType(dgv.Columns(0), DataGridViewComboBoxColumn)
            Dim lvs As Dictionary(Of String, String) = DescriptAscReportDesign()

            cb.DataSource = Nothing
            ' Only the localized texts become items. RewriteAsciiCbItems later turns a chosen text
            ' back into a number through its position in this list.
            cb.DataSource = lvs.Values.ToList
        Catch exc As Exception
            exc.WriteErrorMessage(True, "SetAsciiCb", MessageBoxIcon.Hand)
        End Try
    End Sub

    Public Function DescriptAscReportDesign() As Dictionary(Of String, String)
        Try
            With My.Resources.ResourceManager
                Dim keyPrefix As String = "DgvAsciiCb"
                Dim culture As CultureInfo = CultureInfo.CreateSpecificCulture(UICultureName)
                ' GetResourceSet with tryParents returns the first resource set found along the
                ' fallback chain, without merging it with the neutral one. The numeric OrderBy
                ' puts suffix 10 after 9 rather than after 1. Any key whose remainder after the
                ' prefix is not an integer makes CInt throw, and the whole method returns an empty
                ' dictionary.
                Dim cultureValues = .GetResourceSet(culture, True, True).
                                    OfType(Of DictionaryEntry).
                                    Where(Function(x) x.Key.ToString().StartsWith(keyPrefix) AndAlso
                                                      x.Key.ToString().Length > keyPrefix.Length).
                                    OrderBy(Function(x) CInt(x.Key.ToString.Substring(keyPrefix.Length)))

                ' For "DgvAsciiCb3" the suffix 3 is cast to AscPropName, and the enum's ToString
                ' yields the member name, or "3" if no member has that value.
                Return cultureValues.
                        ToDictionary(Function(k) CType(CInt(k.Key.ToString.Substring(keyPrefix.Length)), AscPropName).ToString,
                                     Function(v) v.Value.ToString)
            End With
        Catch exc As Exception
            exc.WriteErrorMessage(True, "DescriptAscReportDesign", MessageBoxIcon.Hand)
        End Try

        Return New Dictionary(Of String, String)
    End Function

    Public Function SetTraceFieldsCb() As Dictionary(Of Integer, String)
        ' Key 0 is reserved for the blank entry.
        Dim lvs As New Dictionary(Of Integer, String) From {{0, String.Empty}}

        Try
            Dim traceFieldsDs As Dictionary(Of String, String) = GetResourceStrings("DgvTracesCb")

            For Each kvp As KeyValuePair(Of String, String) In traceFieldsDs
                ' Keys come from an entry's position in the ordered resource list, not from its
                ' suffix. If DgvTracesCb1 and DgvTracesCb2 exist, they get keys 1 and 2, and a
                ' DgvTracesCb0 would shift them all by one.
                Dim key As Integer = traceFieldsDs.Keys.ToList.IndexOf(kvp.Key)
                lvs.Add(key + 1, kvp.Value)
            Next
            Return lvs
        Catch exc As Exception
            exc.WriteErrorMessage(True, "SetTraceFieldsCb", MessageBoxIcon.Hand)
        End Try

        Return lvs
    End Function

    Public Function XlTFSource() As Dictionary(Of String, String)
        Try
            Dim toDs As New Dictionary(Of String, String)

            With ExcelReport.TraceFields.GeneralTraceFields
                ' When GeneralTraceFields is Nothing, or on any error, the fallback at the end
                ' returns one empty-key entry.
                If Not IsNothing(ExcelReport.TraceFields.GeneralTraceFields) Then
                    Dim resStr As String = "DgvTracesCb"

                    ' Each public property of GeneralTraceFields is read through reflection, and
                    ' its value becomes a string or Nothing.
                    Dim ds As Dictionary(Of String, String) = ExcelReport.TraceFields.GeneralTraceFields.GetType.GetProperties.
                                                              ToDictionary(Function(x) x.Name, Function(x) x.GetValue(ExcelReport.TraceFields.GeneralTraceFields)?.ToString)

                    For Each de As KeyValuePair(Of String, String) In ds
                        ' The label number is the property's 1-based position in reflection order.
                        ' Properties with a Nothing value are skipped but still use up a number,
                        ' so the remaining labels stay aligned with DgvTracesCb1, DgvTracesCb2 and
                        ' so on.
                        Dim toCnt As Integer = ds.Keys.ToList.IndexOf(de.Key) + 1

                        If Not IsNothing(de.Value) Then
                            ' A missing label (Nothing) or two equal labels make Add throw, and
                            ' the default result is returned instead.
                            toDs.Add(LangString(String.Format("{0}{1}", resStr, toCnt)), de.Value)
                        End If
                    Next
                    Return toDs
                End If
            End With
        Catch exc As Exception
            exc.WriteErrorMessage(True, "XlTFSource", MessageBoxIcon.Hand)
        End Try

        Return New Dictionary(Of String, String) From {{String.Empty, String.Empty}}
    End Function

    Public Function GetResourceStrings(resStr As String, Optional ByVal neutral As Boolean = False) As Dictionary(Of String, String)
        Try
            With My.Resources.ResourceManager
                ' neutral = True reads the invariant resources, otherwise a specific culture is
                ' created from UICultureName.
                Dim culture As CultureInfo = If(neutral = True, CultureInfo.InvariantCulture, CultureInfo.CreateSpecificCulture(UICultureName))

                Dim cultureValues = .GetResourceSet(culture, True, True).
                                    OfType(Of DictionaryEntry).
                                    Where(Function(x) x.Key.ToString().StartsWith(resStr) AndAlso
                                                      x.Key.ToString().Length > resStr.Length).
                                    OrderBy(Function(x) CInt(x.Key.ToString.Substring(resStr.Length)))

                ' Unlike the other builders, this keeps the full resource key, for example
                ' "DgvTracesCb1", as the dictionary key.
                Return cultureValues.
                        ToDictionary(Function(k) k.Key.ToString,
                                     Function(v) v.Value.ToString)
            End With
        Catch exc As Exception
            exc.WriteErrorMessage(True, "GetResourceStrings", MessageBoxIcon.Hand)
        End Try

        Return New Dictionary(Of String, String)
    End Function

    Public Sub PrepareDgvCharProperties(dgv As DataGridView)
        Try
            Dim rowCount As Integer = dgv.RowCount
            ' Labels are keyed by their DgvCharProp suffix, which is what lets the filters below
            ' drop entries by number.
            Dim dlgLangDs As Dictionary(Of Integer, String) = DescriptCharProperties()
            Dim dgvDs As New Dictionary(Of Integer, String)

            ' Each import type drops a fixed set of keys. If the resources hold keys 0 to 24,
            ' QUINDOS keeps 12 rows, QDAS keeps 16 and PCD keeps 24. Any other import type leaves
            ' dgvDs empty, so the grid is cleared and stays empty.
            Select Case AppSettings.Import
                Case ImportType.QUINDOS
                    dgvDs = dlgLangDs.Where(Function(x) x.Key <> 10 AndAlso
                                                         x.Key <> 11 AndAlso
                                                         x.Key <> 14 AndAlso
                                                         x.Key <> 15 AndAlso
                                                         x.Key <> 16 AndAlso
                                                         x.Key <> 17 AndAlso
                                                         x.Key <> 18 AndAlso
                                                         x.Key <> 19 AndAlso
                                                         x.Key <> 20 AndAlso
                                                         x.Key <> 21 AndAlso
                                                         x.Key <> 22 AndAlso
                                                         x.Key <> 23 AndAlso
                                                         x.Key <> 24).
                               ToDictionary(Function(k) k.Key, Function(v) v.Value.ToString)
                Case ImportType.QDAS
                    dgvDs = dlgLangDs.Where(Function(x) x.Key <> 10 AndAlso
                                                         x.Key <> 11 AndAlso
                                                         x.Key <> 17 AndAlso
                                                         x.Key <> 18 AndAlso
                                                         x.Key <> 19 AndAlso
                                                         x.Key <> 20 AndAlso
                                                         x.Key <> 21 AndAlso
                                                         x.Key <> 22 AndAlso
                                                         x.Key <> 23).
                               ToDictionary(Function(k) k.Key, Function(v) v.Value.ToString)
                Case ImportType.PCD
                    dgvDs = dlgLangDs.Where(Function(x) x.Key <> 24).
                                      ToDictionary(Function(k) k.Key, Function(v) v.Value.ToString)
            End Select

            ' Clearing first keeps rows from piling up when the grid is refilled, for example
            ' after a language switch.
            dgv.Rows.Clear()

            For Each kvp As KeyValuePair(Of Integer, String) In dgvDs
                dgv.Rows.Add(kvp.Value)
            Next

            ' SetTlpCellHeight runs only when the number of rows changed compared with before the
            ' refill.
            If dgv.RowCount <> rowCount Then
                SetTlpCellHeight(dgv, 1.3)
            End If
        Catch exc As Exception
            exc.WriteErrorMessage(True, "PrepareDgvCharProperties", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Same prefix pattern as DescriptAscReportDesign, but the key stays the numeric suffix, so
    ''' callers can filter by number.
    ''' </summary>
    Private Function DescriptCharProperties() As Dictionary(Of Integer, String)
        Try
            With My.Resources.ResourceManager
                Dim keyPrefix As String = "DgvCharProp"
                Dim culture As CultureInfo = CultureInfo.CreateSpecificCulture(UICultureName)
                Dim cultureValues = .GetResourceSet(culture, True, True).
                                    OfType(Of DictionaryEntry).
                                    Where(Function(x) x.Key.ToString().StartsWith(keyPrefix) AndAlso
                                                      x.Key.ToString().Length > keyPrefix.Length).
                                    OrderBy(Function(x) CInt(x.Key.ToString.Substring(keyPrefix.Length)))

                Return cultureValues.
                        ToDictionary(Function(k) CInt(k.Key.ToString.Substring(keyPrefix.Length)),
                                     Function(v) v.Value.ToString)
            End With
        Catch exc As Exception
            exc.WriteErrorMessage(True, "DescriptCharProperties", MessageBoxIcon.Hand)
        End Try

        Return New Dictionary(Of Integer, String)
    End Function

    ''' <summary>
    ''' Same as DescriptAscReportDesign, except the prefix is DgvReportDataLabel and suffixes are
    ''' cast to XlPropName.
    ''' </summary>
    Public Function DescriptXlReportDesign() As Dictionary(Of String, String)
        Try
            With My.Resources.ResourceManager
                Dim keyPrefix As String = "DgvReportDataLabel"
                Dim culture As CultureInfo = CultureInfo.CreateSpecificCulture(UICultureName)

                Dim cultureValues = .GetResourceSet(culture, True, True).
                                    OfType(Of DictionaryEntry).
                                    Where(Function(x) x.Key.ToString().StartsWith(keyPrefix) AndAlso
                                                      x.Key.ToString().Length > keyPrefix.Length).
                                    OrderBy(Function(x) CInt(x.Key.ToString.Substring(keyPrefix.Length)))

                Return cultureValues.
                        ToDictionary(Function(k) CType(CInt(k.Key.ToString.Substring(keyPrefix.Length)), XlPropName).ToString,
                                     Function(v) v.Value.ToString)
            End With
        Catch exc As Exception
            exc.WriteErrorMessage(True, "DescriptXlReportDesign", MessageBoxIcon.Hand)
        End Try

        Return New Dictionary(Of String, String)
    End Function

    ''' <summary>
    ''' Rows whose first cell is empty are skipped.
    ''' </summary>
    Public Sub RewriteAsciiCbItems(dgv As DataGridView)
        Try
            Dim resourceString As String = "DgvAsciiCb"

            For i As Integer = 0 To dgv.RowCount - 1
                If CStr(dgv(0, i).Value) <> String.Empty Then
                    ' The index of the chosen text in the column's list equals the DgvAsciiCb
                    ' suffix only while the suffixes run 0, 1, 2 without gaps. A text not found
                    ' gives -1. SetAsciiCb fills the column through DataSource, which leaves Items
                    ' empty, so the text is looked up in the DataSource list.
                    Dim cb As DataGridViewComboBoxColumn = CType(dgv.Columns(0), DataGridViewComboBoxColumn)
                    Dim ID As Integer = If(TypeOf cb.DataSource Is List(Of String), CType(cb.DataSource, List(Of String)).IndexOf(CStr(dgv.Rows(i).Cells(0).Value)), cb.Items.IndexOf(dgv.Rows(i).Cells(0).Value))

                    ' Rows beyond the current AscValue count append a new entry that carries both
                    ' Num and ID. Existing entries get only their ID replaced with the
                    ' current-language text, and Num is kept.
                    If AsciiReport.OutputValues.AscValue.Count <= i Then
                        Dim asc As New Asc_Values With {.Num = ID, .ID = LangString(String.Format("{0}{1}", resourceString, ID))}

                        AsciiReport.OutputValues.AscValue.Add(asc)
                    Else
                        AsciiReport.OutputValues.AscValue(i).ID = LangString(String.Format("{0}{1}", resourceString, ID))
                    End If
                End If
            Next
        Catch exc As Exception
            exc.WriteErrorMessage(True, "RewriteAsciiCbItems", MessageBoxIcon.Hand)
        End Try
    End Sub

    Public Function FormTitle(Optional ByVal showPrivatePart As Boolean = True) As String
        Try
            ' The base title comes from FormFirst's localized "$this.Text" resource, and a "{0}"
            ' in it marks where the version goes.
            Dim title As String = CType((New ResourceManager(GetType(FormFirst))).
                                  GetObject("$this.Text", CultureInfo.GetCultureInfo(UICultureName)), String)
            Dim formVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
            Dim version As String = String.Format("{0}.{1}.{2}", formVersion.FileMinorPart, formVersion.FileBuildPart, formVersion.FilePrivatePart)
            Dim admin As String = String.Empty

            If showPrivatePart = False Then
                version = String.Format("{0}.{1}", formVersion.FileMinorPart, formVersion.FileBuildPart)
            End If

            If IsAdmin() Then admin = " (Administrator)"

            Select Case IsBeta
                Case True
                    ' Replace is used instead of String.Format, so other braces in the title
                    ' cannot throw. A missing title resource is Nothing, so Replace throws and the
                    ' method returns Nothing.
                    title = title.Replace("{0}", version)
                    ' Gives, for example, "Title 4.12.3 BETA (Administrator)" for a beta run with
                    ' administrator rights.
                    title = String.Format("{0} BETA{1}", title, admin)
                Case False
                    title = title.Replace("{0}", version)
                    title = String.Format("{0}{1}", title, admin)
            End Select

            Return title
        Catch exc As Exception
            exc.WriteErrorMessage(False, "FormTitle", MessageBoxIcon.Hand)
        End Try

        Return Nothing
    End Function

    Public Function XlDesignTypeList() As Dictionary(Of String, String)
        Try
            Dim lvs As New Dictionary(Of String, String)

            ' Because xdt is an Integer, its key is the numeric value as text ("0", "1"), not the
            ' member name.
            For Each xdt As Integer In System.Enum.GetValues(GetType(XlDesignType))
                lvs.Add(xdt.ToString, XlDesignTypeValue(CType(xdt, XlDesignType)))
            Next
            Return lvs
        Catch exc As Exception
            exc.WriteErrorMessage(False, "XlDesignTypeList", MessageBoxIcon.Hand)
        End Try

        Return New Dictionary(Of String, String)
    End Function

    Public Function XlDesignTypeValue(xdt As XlDesignType) As String
        Try
            ' LangString returns Nothing for a missing key, so If() falls back to the enum member
            ' name. For value 2 with no CbExcelDesignType2 resource, the member name is returned.
            Return If(LangString(String.Format("CbExcelDesignType{0}", CInt(xdt))), xdt.ToString)
        Catch exc As Exception
            exc.WriteErrorMessage(False, "XlDesignTypeValue", MessageBoxIcon.Hand)
        End Try

        Return xdt.ToString
    End Function

    Public Function OutputFileNameSeparatorSource() As Dictionary(Of Integer, String)
        ' These separators are fixed and not localized, and each key is the separator's position
        ' in the list.
        Return New Dictionary(Of Integer, String) From {{0, "_"},
                                                        {1, "__"},
                                                        {2, "___"},
                                                        {3, "-"},
                                                        {4, "--"},
                                                        {5, "---"}}
    End Function
End Module
