Imports System.ComponentModel
Imports System.IO
Imports System.Linq.Enumerable
Imports System.Threading
Imports VelviLin.XlGlobal
Imports MSExcel = Microsoft.Office.Interop.Excel

Namespace Interop
''' <summary>
''' Holds the shared Excel interop objects and the helpers that act on them. Most helpers read or
''' replace these module fields rather than take objects as parameters, so callers must set XlApp,
''' and XlSheet for range and column work, before calling them.
''' </summary>
Module Mdl_XlGeneral

#Region "Declarations"

#Region "Objects"
    ''' <summary>
    ''' Single Excel instance shared by all helpers. GetExcelObject replaces it and ReleaseExcel
    ''' quits it. Helpers that need it either check it for Nothing or fail inside their Try block.
    ''' </summary>
    Public XlApp As MSExcel.Application
    Public XlBooks As MSExcel.Workbooks
    Public XlBook As MSExcel.Workbook
    Public XlSheets As MSExcel.Worksheets
    ''' <summary>
    ''' Current target sheet. ColumnIndex, GetColumnListDictionary, HeaderReport and RecolorRange
    ''' resolve column letters and write cells through it, so it must point at the report sheet
    ''' before they run. SaveSecondXlFile and MasterSheetExists reassign it.
    ''' </summary>
    Public XlSheet As MSExcel.Worksheet
    Public XlRng As MSExcel.Range
#End Region

#Region "Global Variables"
    ''' <summary>
    ''' Set to True only by IsBookOpenEx, when another Excel process shows the file; nothing in this
    ''' module resets it.
    ''' </summary>
    Public FileWasOpen As Boolean
#End Region

#End Region

#Region "Functions / Subs"

#Region "General"

    ''' <summary>
    ''' Creates the Excel application and returns it.
    ''' </summary>
    Public Function GetExcelObject() As Object
        ' Name of this method, used only as the prefix of the debug error message.
        Dim ProcName As String = New StackTrace().GetFrame(0).GetMethod().Name

        Try

            ' Every call starts a new Excel instance and overwrites XlApp; an instance held there
            ' before is not quit here. On failure the error is shown only in DebugMode and Nothing
            ' is returned.
            XlApp = New MSExcel.Application()
            Return XlApp

        Catch ex As Exception
            If DebugMode Then WriteErrorMessage(ex, False, $"{ProcName}: Excel application = {XlApp}", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Switches Excel events on or off
    ''' </summary>
    ''' <param name="enable">True = enables the events, False = disables the events</param>
    Public Sub XlsEvents(ByVal enable As Boolean)

        Try
            ' Does nothing when Excel has not been started.
            If Not XlApp Is Nothing Then

                With XlApp
                    ' Events, alerts and screen redraw are switched together. Passing False before
                    ' bulk writes suppresses prompts, such as those from Close or SaveAs, and
                    ' repainting until this is called again with True.
                    .EnableEvents = enable
                    .DisplayAlerts = enable
                    .ScreenUpdating = enable
                End With

                ' On enabling, the window is shown only when at least one workbook is open, so an
                ' empty Excel instance stays hidden; disabling always hides it.
                Select Case enable
                    Case True
                        XlApp.Visible = (XlApp.Workbooks.Count > 0)
                    Case Else
                        XlApp.Visible = enable
                End Select

            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "XlsEvents", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Releases the Excel objects
    ''' </summary>
    Public Sub ReleaseExcel(Optional XlAppAlso As Boolean = True)

        Try

            ' True drops all module references and quits Excel, leaving the fields as Nothing so
            ' later helpers see no instance.
            Select Case XlAppAlso

                Case True
                    XlRng = Nothing
                    XlSheet = Nothing
                    XlSheets = Nothing
                    XlBook = Nothing
                    XlBooks = Nothing

                    If Not XlApp Is Nothing Then
                        ' Quit runs before the reference is cleared, because afterwards there
                        ' would be nothing left to call it on.
                        XlApp.Quit()
                        XlApp = Nothing
                    End If

                Case Else
                    For Each ap As Object In {XlRng, XlSheet, XlSheets, XlBook, XlBooks}
                        ReleaseObject(ap)
                    Next
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ReleaseExcel", MessageBoxIcon.Hand)
        End Try

    End Sub

    ''' <summary>
    ''' Releases a COM wrapper fully: ReleaseComObject returns the remaining reference count, and
    ''' the loop repeats until it reaches zero. A Nothing argument is ignored and any exception is
    ''' swallowed.
    ''' </summary>
    Public Sub ReleaseObject(ByVal o As Object)

        Try
            If Not o Is Nothing Then
                While (System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0)
                    'Keep forcing until it goes to zero.
                End While
                o = Nothing
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Ensures that a workbook file exists. If the file is missing and Excel is running, a new
    ''' workbook is created, its first sheet renamed, saved in the format matching the extension,
    ''' and closed. The result re-checks the disk, so an existing file gives True without touching
    ''' Excel, while an unsupported extension or a missing Excel instance gives False.
    ''' </summary>
    Public Function XlFileExists(ByVal xFile As String,
                                 ByVal sheet As String) As Boolean

        Try

            If Not File.Exists(xFile) AndAlso Not XlApp Is Nothing Then

                XlBooks = XlApp.Workbooks

                XlBook = XlBooks.Add
                XlSheet = XlBook.Worksheets(1)

                ' An empty sheet name falls back to a fixed default.
                If String.IsNullOrEmpty(sheet) Then sheet = "UC-Sheet1"
                XlSheet.Name = sheet

                ' Only .xls, .xlsx and .xlsm are written; ToUpper makes the match ignore case.
                Select Case Path.GetExtension(xFile).ToUpper
                    Case ".XLS"
                        XlBook.SaveAs(xFile, MSExcel.XlFileFormat.xlExcel8)
                    Case ".XLSX"
                        XlBook.SaveAs(xFile, MSExcel.XlFileFormat.xlOpenXMLWorkbook)
                    Case ".XLSM"
                        XlBook.SaveAs(xFile, MSExcel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled)
                End Select

                ' Closing releases the new file; the return value is then taken from the disk.
                XlBook.Close()

            End If

            Return File.Exists(xFile)

        Catch ex As Exception
            WriteErrorMessage(ex, True, "XlFileExists", MessageBoxIcon.Hand)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns True only when the workbook is already open in this module's Excel instance. The
    ''' match is on the full path, ignoring case, and a hit becomes XlBook and the active workbook.
    ''' </summary>
    Public Function IsBookOpen(ByVal xlsBook As String) As Boolean

        Try

            If Not XlApp Is Nothing Then

                XlBooks = XlApp.Workbooks
                ' Cleared so the check after the loop can tell whether a match was found.
                XlBook = Nothing

                For Each wb As MSExcel.Workbook In XlBooks

                    If wb.FullName.ToUpper = xlsBook.ToUpper Then
                        XlBook = wb
                        wb.Activate()
                        Return True
                    End If

                Next

                ' When the book is not open here but the file is locked and another Excel process
                ' shows it, the user is warned. The result is still False in that case; the
                ' warning and FileWasOpen are the only signs of it.
                If XlBook Is Nothing Then
                    If FileInUse(xlsBook, False) Then
                        If IsBookOpenEx(xlsBook) Then
                            Dim msgTxt As String = LangString("Msg_FileInUse", False)
                            ' A TopMost form is created as the owner, so the warning appears above
                            ' the Excel window.
                            ShowOnTop(msgTxt.Replace("{0}", xlsBook),
                                    FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "IsBookOpen", MessageBoxIcon.Hand)
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Scans processes named EXCEL by their main window title, so it can find workbooks held by
    ''' other Excel instances that XlApp.Workbooks does not list. Only the file name is compared,
    ''' not the directory.
    ''' </summary>
    Public Function IsBookOpenEx(ByVal xlFile As String) As Boolean

        Try

            For Each p As Process In Process.GetProcessesByName("EXCEL")
                Dim winTitle As String = p.MainWindowTitle
                ' Processes without a main window have an empty title and are skipped.
                If winTitle IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(winTitle) Then
                    ' The text from the last hyphen onward is treated as the suffix of the title
                    ' and cut off; the trimmed remainder is taken as the document name.
                    Dim docName As String = winTitle.Substring(winTitle.LastIndexOf("-"))
                    docName = p.MainWindowTitle.Split(docName)(0).Trim
                    If docName = Path.GetFileName(xlFile) Then
                        Thread.Sleep(100)
                        FileWasOpen = True
                        Return True
                    End If
                End If
            Next

            Return False

        Catch ex As Exception
            WriteErrorMessage(ex, True, "IsBookOpenEx", MessageBoxIcon.Hand)
        End Try

        ' Reached only from the catch block, so a failure during the scan is reported as open.
        Return True

    End Function

    ''' <summary>
    ''' Column limits per file format: 256 for .xls and 16384 for .xlsx and .xlsm, matching the
    ''' letter limits in GetXlMaxColumnName. Any other extension yields 0.
    ''' </summary>
    Public Function GetXlMaxColumnIndex(sFile As String) As Integer

        Select Case Path.GetExtension(sFile).ToUpper
            Case ".XLS"
                Return 256
            Case ".XLSX", ".XLSM"
                Return 16384
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' IV and XFD are the last column letters of those formats; other extensions yield Nothing.
    ''' </summary>
    Public Function GetXlMaxColumnName(sFile As String) As String

        Select Case Path.GetExtension(sFile).ToUpper
            Case ".XLS"
                Return "IV"
            Case ".XLSX", ".XLSM"
                Return "XFD"
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Returns 20000 for all three workbook formats, the same value GetExcelRowList substitutes for
    ''' an open row end "*". Other extensions return Nothing, which becomes 0 as an Integer.
    ''' </summary>
    Public Function GetXlMaxRowIndex(sFile As String) As Integer

        Select Case Path.GetExtension(sFile).ToUpper
            Case ".XLS", ".XLSX", ".XLSM"
                Return 20000
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Tries to open the file in XlApp. Any error from Open is swallowed by the inner block,
    ''' including the one raised when XlApp is Nothing, so the result depends only on XlBook being
    ''' non-null afterwards.
    ''' </summary>
    Public Function CanOpenWb(sFile As String) As Boolean

        Try
            XlBook = Nothing
            Try
                XlBook = XlApp.Workbooks.Open(sFile)
            Catch ex As Exception
                ' Fehler werden ignoriert
            End Try

            Return (XlBook IsNot Nothing)

        Catch ex As Exception
            WriteErrorMessage(ex, True, "CanOpenWb", MessageBoxIcon.Hand)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Vorhandenes spezifiertes Zweitdokument kopieren oder anlegen und zum Zweitdokument machen
    ''' </summary>
    Public Function SaveSecondXlFile(ByRef export As XlGlobal.XlExport, ByVal sheet As String, ByVal Optional clearContent As Boolean = False) As Boolean

        Try
            ' If no second file is configured, nothing happens and False is returned.
            If Not String.IsNullOrEmpty(export.SecondFile) Then

                ' The default target directory is that of the configured second file. The start
                ' parameter's output path overrides it first, then the report's output file path.
                Dim fPath As String = System.IO.Path.GetDirectoryName(export.SecondFile)

                Dim appStartUpGlobal As ClsStartParameter = AppStartParameter

                ' Only the file name part of NewExcelBookName's result is kept; its directory is
                ' replaced below.
                Dim secFile As String = NewExcelBookName(export.SecondFile, True)

                ' Falls ein Ausgabepfad definiert ist, diesen als Ausgabepfad verwenden
                If Not String.IsNullOrWhiteSpace(appStartUpGlobal.OutputPath) Then
                    fPath = appStartUpGlobal.OutputPath
                ElseIf ExcelReport.OutputFile IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ExcelReport.OutputFile.Path) Then
                    fPath = ExcelReport.OutputFile.Path
                End If

                secFile = Path.Combine(fPath, Path.GetFileName(secFile))

                ' Wenn Zweitdokument existiert, kopieren
                If System.IO.File.Exists(export.SecondFile) Then
                    ' The copy source is, in order, the configured second file, then the current
                    ' export file; if neither exists, a new workbook with the sheet is created at
                    ' the target. File.Copy runs without overwrite, so an existing target throws,
                    ' and the function returns False through the catch block.
                    System.IO.File.Copy(export.SecondFile, secFile)
                ElseIf File.Exists(export.File) Then
                    System.IO.File.Copy(export.File, secFile)
                ElseIf Not XlFileExists(secFile, sheet) Then
                    Return False
                End If

                ' Requires XlApp; the opened copy becomes XlBook.
                XlBook = XlApp.Workbooks.Open(secFile)

                ' Wenn das Blatt "sheet" existiert: Inhalt ggf. löschen, sonst Blatt anlegen
                If SheetExists(XlBook, sheet) Then

                    XlSheet = CType(XlBook.Worksheets(sheet), MSExcel.Worksheet)

                    ' Inhalt löschen
                    If clearContent OrElse Path.GetFileName(secFile).StartsWith("Second_NameLess") Then
                        ' Contents are cleared on request or when the target name starts with
                        ' "Second_NameLess". Cell formats remain because only ClearContents is
                        ' used.
                        XlSheet.UsedRange.ClearContents()
                    End If

                Else

                    ' Worksheets.Add inserts the new sheet before the active sheet; it is then
                    ' given the requested name.
                    XlSheet = CType(XlBook.Worksheets.Add, MSExcel.Worksheet)
                    XlSheet.Name = sheet

                End If

                ' export is ByRef, so the caller's export now points at the copy, and later writes
                ' go there instead of the original file.
                export.File = secFile

                Return True

            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, "SaveSecondXlFile", MessageBoxIcon.Hand)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Prüfung auf Existenz des Sheets "wsName"
    ''' </summary>
    ''' <param name="wb">Datei</param>
    ''' <param name="wsName">Sheet</param>
    Public Function SheetExists(ByVal wb As MSExcel.Workbook, ByVal wsName As String) As Boolean

        Try
            ' An empty name always gives False. Otherwise names are compared ignoring case, the
            ' same way Excel treats sheet names.
            If Not String.IsNullOrEmpty(wsName) Then
                For Each ws As MSExcel.Worksheet In wb.Sheets
                    If ws.Name.ToUpper = wsName.ToUpper Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "SheetExists", MessageBoxIcon.Hand)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Blatt "sheetName" für Masterdaten existiert in Datei "wb",
    ''' sonst Anlegen des Sheets
    ''' </summary>
    ''' <param name="wb">Datei</param>
    ''' <param name="sheetName">Sheetname für Masterdaten</param>
    Public Function MasterSheetExists(ByVal wb As MSExcel.Workbook, ByVal sheetName As String) As Boolean

        Try

            ' Returns True both when the sheet existed and when it was created; only an exception
            ' gives False. XlSheet changes only when the sheet is created.
            If SheetExists(wb, sheetName) = False Then

                XlSheet = CType(wb.Worksheets.Add, MSExcel.Worksheet)
                XlSheet.Name = sheetName

            End If

            Return True

        Catch ex As Exception
            WriteErrorMessage(ex, True, "MasterSheetExists", MessageBoxIcon.Hand)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Write-only indexed property: assigning sets bold on the given address of ws, e.g.
    ''' RangeFontBold(ws, "A1:C1") = True.
    ''' </summary>
    Public WriteOnly Property RangeFontBold(ByVal ws As MSExcel.Worksheet, mRange As String) As Boolean
        Set(value As Boolean)
            ws.Range(mRange).Font.Bold = value
        End Set
    End Property

    ''' <summary>
    ''' Converts a 1-based column number given as text into its letter name by repeated division by
    ''' 26, with Chr(65) = "A" as the base letter. Non-numeric input is returned unchanged, and
    ''' numbers below 1 give an empty string, which ends the recursion. Example: "28" gives
    ''' Int(27/26) = 1 → ColumnName("1") = "" &amp; "A", then Chr(27 Mod 26 + 65) = "B", so "AB";
    ''' "26" gives "Z".
    ''' </summary>
    Public Function ColumnName(ByVal column As String) As String

        Try
            If Not String.IsNullOrEmpty(column) Then
                If IsNumeric(column) Then
                    ' IsNumeric also accepts decimals such as "2.5"; these fail Integer.TryParse
                    ' and give Nothing.
                    If Integer.TryParse(column, False) Then
                        Dim colIdx As Integer = Integer.Parse(column)
                        If colIdx < 1 Then
                            Return String.Empty
                        Else
                            Return ColumnName(Int((colIdx - 1) / 26)) &
                                    Chr(((colIdx - 1) Mod 26) + 65)
                        End If
                    Else
                        Return Nothing
                    End If
                Else
                    Return column
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ColumnName", MessageBoxIcon.Hand)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Number text is used as it is. Other text is treated as a column letter and resolved through
    ''' cell &lt;letter&gt;1 of XlSheet, so "C" becomes 3. Empty input or a failed lookup yields 0.
    ''' </summary>
    Private Function ColumnIndex(ByVal column As String) As Integer

        Try
            If Not String.IsNullOrEmpty(column) Then
                Dim nIdx As Integer

                If Integer.TryParse(column, False) Then
                    nIdx = Integer.Parse(column)
                Else
                    nIdx = CInt(XlSheet.Range(column & "1").Column)
                End If

                Return nIdx

            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ColumnIndex", MessageBoxIcon.Hand)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Set the header information for all the characteristics
    ''' </summary>
    ''' <returns>True on success, otherwise false.</returns>
    Public Function HeaderReport(isColumn As Boolean, index As Integer) As Boolean

        Try

            Dim row As Integer
            Dim col As String = Nothing

            ' Writes the value of every trace of the current dimension whose name matches an
            ' enabled header trace field. For QUINDOS imports the names must match exactly; for
            ' other imports case is ignored.
            If AllDimensions(ListIndex).ExcelTraces?.Count > 0 Then
                For Each trc As ClsTrace In AllDimensions(ListIndex).ExcelTraces
                    For Each xT As XlHeaderTraceField In ExcelReport.TraceFields.HeaderTraceFields
                        If xT.Use Then
                            Dim fldTraceName, fldTracePathName As String
                            Select Case AppSettings.Import
                                Case ImportType.QUINDOS
                                    fldTraceName = trc.Name
                                    fldTracePathName = xT.Name
                                Case Else
                                    fldTraceName = trc.Name.ToUpper
                                    fldTracePathName = xT.Name.ToUpper
                            End Select
                            If fldTraceName = fldTracePathName Then

                                ' When isColumn is True, the row comes from the field, with "*"
                                ' meaning the passed index, and the column is fixed. When it is
                                ' False, the row is fixed and "*" in the column means the index
                                ' converted to letters, e.g. index 5 gives "E".
                                Select Case isColumn
                                    Case True
                                        If xT.XlRow.Equals("*") Then
                                            row = index
                                        ElseIf Integer.TryParse(xT.XlRow, row) = True Then
                                            row = Integer.Parse(xT.XlRow)
                                        End If
                                        col = xT.XlColumn
                                    Case Else
                                        If Integer.TryParse(xT.XlRow, row) = True Then
                                            row = Integer.Parse(xT.XlRow)
                                        End If
                                        If xT.XlColumn.Equals("*") Then
                                            col = ColumnName(index.ToString)
                                        Else
                                            col = xT.XlColumn
                                        End If
                                End Select

                                ' Fields whose row is not positive or whose column is missing are
                                ' not written.
                                If row > 0 AndAlso col IsNot Nothing Then

                                    Dim xltCol As MSExcel.Range = XlSheet.Range($"{col}{row}")
                                    ' Only empty cells are filled, so values already in the sheet
                                    ' are kept. Text that parses as a date or time goes through
                                    ' WriteDateTime so that Excel stores a date instead of text.
                                    If xltCol?.Value() Is Nothing Then
                                        Dim validDT As New ValidDateTime(trc.Value, Nothing)
                                        If validDT.Valid Then
                                            WriteDateTime(xltCol, trc.Value, validDT)
                                        Else
                                            xltCol.Value = trc.Value
                                        End If
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            End If

            Return True

        Catch ex As Exception
            WriteErrorMessage(ex, False, "HeaderReport", MessageBoxIcon.Hand)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' ExportRows enthält aufsteigend sortiert die Excel-Anzeigezeilen, die vom Export
    ''' betroffen sind. Hier wird aus einer Zeilenermittlung berechnet, welche Zeile bzw.
    ''' welcher Zeilenbereich für das Ausgabeziel bestimmt ist bzw. sind.
    ''' </summary>
    Private Function GetExcelRowList(searchStr As String) As List(Of String)

        Try
            ' Parses a comma list of row numbers and ranges into single row numbers as strings, in
            ' the order given. Example: "3,5-7" gives {"3","5","6","7"}, and "2-*" runs from 2 to
            ' 20000. A range with a non-numeric end is dropped entirely.
            If Not String.IsNullOrEmpty(searchStr) Then

                Dim searchStrings As New List(Of String)
                Dim excelRows As New List(Of String)

                If String.IsNullOrEmpty(searchStr) Then
                    Return excelRows
                End If

                ' Einträge sind Excel-Zeilennummern
                searchStrings = searchStr.Split(",").ToList

                ' Bindestrich trennt Zeilenbereiche (Zeile1-Zeile2)
                For Each searchString As String In searchStrings
                    If searchString.Contains("-"c) Then
                        Dim rowStartStr As String = searchString.Substring(0,
                                    searchString.IndexOf("-"c))
                        Dim rowEndStr As String = searchString.Substring(searchString.IndexOf("-"c) + 1)

                        If rowEndStr.Equals("*") Then
                            rowEndStr = CStr(20000)
                        End If

                        ' Nur Zeilennummern, keine Namen sind erlaubt (Bereich)
                        If Integer.TryParse(rowStartStr, 0) AndAlso
                            Integer.TryParse(rowEndStr, 0) Then
                            ' A range whose start is greater than its end, such as "7-5", adds no
                            ' rows.
                            For rowIndex As Integer = CInt(rowStartStr) To CInt(rowEndStr)
                                excelRows.Add(CStr(rowIndex))
                            Next
                        End If
                    Else                            ' nur Zeilennummern, keine Namen sind erlaubt (Einzel)
                        ' Val reads leading digits, so "12a" gives 12 and a name gives 0. Only
                        ' values above 0 are kept, because Nothing compares as 0.
                        Dim nRow As Integer = CInt(Val(searchString))
                        If nRow > Nothing Then
                            excelRows.Add(CStr(nRow))
                        End If
                    End If

                Next

                Return excelRows
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, "GetExcelRowList", MessageBoxIcon.Hand)
        End Try

        Return New List(Of String)

    End Function

    ''' <summary>
    ''' ColList enthält aufsteigend sortiert die Excel-Anzeigespalten, die vom Export
    ''' betroffen sind. Hier wird aus einer Spaltenermittlung berechnet, welche Spalte
    ''' bzw. welcher Spaltenbereich für das Ausgabeziel bestimmt ist bzw. sind.
    ''' </summary>
    Private Function GetColumnListDictionary(search As String) As List(Of Dictionary(Of String, Integer))

        Try
            ' Turns a comma list of column numbers, letters and ranges into one single-entry
            ' dictionary per column, mapping letter to 1-based index. Example: "B-D,7" gives
            ' {B:2}, {C:3}, {D:4}, {G:7}. Letters are resolved through XlSheet, so it must be set.
            If Not String.IsNullOrEmpty(search) Then

                Dim searchStrings As New List(Of String)
                Dim columnList As New List(Of Dictionary(Of String, Integer))

                searchStrings = search.Split(",").ToList

                For Each searchString As String In searchStrings
                    ' Bindestrich trennt Spaltenbereiche (Spalte1-Spalte2)
                    If searchString.Contains("-"c) Then
                        Dim colStartStr As String = searchString.Substring(0,
                                    searchString.IndexOf("-"c))
                        Dim colEndStr As String = searchString.Substring(searchString.IndexOf("-"c) + 1)

                        If colEndStr.Equals("*") Then
                            ' An open end "*" runs to the last column of XlSheet.
                            colEndStr = XlSheet?.Columns?.Count.ToString
                        End If

                        Dim colStart As Integer
                        If IsNumeric(colStartStr) Then
                            colStart = CInt(colStartStr)
                        Else
                            colStart = XlSheet.Range(colStartStr & "1").Column
                        End If

                        Dim colEnd As Integer
                        If IsNumeric(colEndStr) Then
                            colEnd = CInt(colEndStr)
                        Else
                            colEnd = XlSheet.Range(colEndStr & "1").Column
                        End If

                        For nColumn As Integer = colStart To colEnd
                            columnList.Add(New Dictionary(Of String, Integer) From {
                                                {ColumnName(nColumn.ToString), nColumn}
                                          })
                        Next

                    Else
                        ' Spaltenname oder Spaltennummer (Einzel!)
                        If Not String.IsNullOrEmpty(searchString) Then

                            ' Wert ist eine Excel-Spaltennummer
                            If IsNumeric(searchString) Then
                                ' For a numeric entry the letter is derived from the number, so
                                ' "7" gives "G".
                                columnList.Add(New Dictionary(Of String, Integer) From {
                                                    {ColumnName(searchString), CInt(searchString)}
                                              })
                            Else
                                ' Excel-Spaltenname
                                columnList.Add(New Dictionary(Of String, Integer) From {
                                    {searchString, XlSheet.Range(searchString & "1").Column}
                                  })
                            End If
                        End If
                    End If
                Next

                Return columnList
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, "GetColumnListDictionary", MessageBoxIcon.Hand)
        End Try

        Return New List(Of Dictionary(Of String, Integer))

    End Function

    ''' <summary>
    ''' Setzt die Report-Range anhand der Excel-Export-Einstellungen
    ''' </summary>
    ''' <param name="xlDesign">Daten-Klasse Excel-Einstellungen</param>
    ''' <remarks>Jeder Export wird in eine eigene Liste eingetragen</remarks>
    Public Function GetReportRange(ByVal xlDesign As ExcelDesign) As BindingList(Of ReportRange)

        Try
            Dim boundList As New BindingList(Of ReportRange)

            ' Builds one ReportRange per report setting, in list order, named by the setting's
            ' position cast to XlPropName. Settings not in use are still added, but without cells.
            For Each rpt In xlDesign?.Report
                Dim propIndex As Integer = xlDesign.Report.IndexOf(rpt)
                Dim xR As New ReportRange With {
                    .Name = CType(propIndex, XlPropName),
                    .Description = rpt.Description
                }
                Dim rowList As List(Of String) = GetExcelRowList(rpt.Row)
                Dim colList As List(Of Dictionary(Of String, Integer)) = GetColumnListDictionary(rpt.Column)
                If rpt.Use Then
                    Dim isRowList As Boolean? = rowList?.Count > 0
                    Dim isColList As Boolean? = colList?.Count > 0
                    If isRowList OrElse isColList Then
                        If rowList IsNot Nothing AndAlso colList IsNot Nothing Then
                            ' More rows than columns gives one cell per row, all in the column
                            ' given by the whole Column text. Example: Row "5-7" with Column "C"
                            ' gives (5,3), (6,3), (7,3); with an empty Column the column is 0.
                            If rowList.Count > colList.Count Then
                                xR.Cells = New BindingList(Of ReportCell)
                                For i As Integer = 0 To rowList.Count - 1
                                    xR.Cells.Add(New ReportCell With {
                                                     .Row = CInt(rowList(i)),
                                                     .Column = ColumnIndex(rpt.Column)})
                                Next
                            ElseIf colList.Count > rowList.Count Then
                                ' More columns than rows gives one cell per column, all in the first
                                ' row of the row list, or 0 when that list is empty. Example:
                                ' Row "4" with Column "B-D" gives (4,B), (4,C), (4,D).
                                xR.Cells = New BindingList(Of ReportCell)
                                For i As Integer = 0 To colList.Count - 1
                                    xR.Cells.Add(New ReportCell With {
                                                     .Row = If(rowList.Count > 0, CInt(rowList(0)), Nothing),
                                                     .Column = colList(i).Values(0),
                                                     .ColLetter = colList(i).Keys(0)})
                                Next
                            ElseIf colList.Count = rowList.Count Then
                                ' Equal counts use only the first row and the first column, so Row
                                ' "5" with Column "C" gives the single cell (5,C).
                                xR.Cells = New BindingList(Of ReportCell) From {
                                    New ReportCell With {
                                        .Row = CInt(rowList(0)),
                                        .Column = colList(0).Values(0),
                                        .ColLetter = colList(0).Keys(0)}
                                    }
                            End If
                        Else
                            If rowList IsNot Nothing Then
                                xR.Cells = New BindingList(Of ReportCell)
                                For Each s As String In rowList
                                    xR.Cells.Add(New ReportCell With {.Row = CInt(s)})
                                Next
                            ElseIf colList IsNot Nothing Then
                                xR.Cells = New BindingList(Of ReportCell)
                                For i As Integer = 0 To colList.Count - 1
                                    xR.Cells.Add(New ReportCell With {
                                                     .Column = colList(i).Values(0),
                                                     .ColLetter = colList(i).Keys(0)})
                                Next
                            End If
                        End If
                    End If
                End If

                boundList.Add(xR)

            Next

            Return boundList

        Catch ex As Exception
            WriteErrorMessage(ex, True, "GetReportRange", MessageBoxIcon.Hand)
        End Try

        Return New BindingList(Of ReportRange)
    End Function

    ''' <summary>
    ''' Hervorhebung fehlerhafter Reportwerte. Ob übergebene Zelle eingefärbt
    ''' werden soll oder nicht, wird hier noch geprüft. Parameter sind Zelle
    ''' und aktuelle Charackteristik.
    ''' </summary>
    ''' <param name="start">Start für Spalten oder Zeilenzählung einzelner Chars</param>
    ''' <param name="chars">Liste Char's</param>
    ''' <param name="isColumn">Vertikaler Reportexport = True, horizontaler = False</param>
    Public Sub RecolorRange(start As Dictionary(Of Integer, Integer), chars As List(Of Characteristic), isColumn As Boolean)

        Try
            ' Nothing is computed unless at least one highlighting option is on.
            If ExcelReport.RecolorOOTValues OrElse ExcelReport.UnderlineOOTValues Then
                ' start holds a single entry, whose key is the row and whose value is the column
                ' of the first characteristic. For a vertical report (isColumn True) the row stays
                ' fixed and each characteristic moves one column right; otherwise the column stays
                ' fixed and the rows advance.
                Dim nextIdx As Integer = If(isColumn, start.Values(0), start.Keys(0))
                Dim cellAdresses As New List(Of XlCellAddress)
                For i As Integer = 0 To chars.Count - 1
                    Dim curChar As Characteristic = chars(i)
                    ' The index i also counts skipped and unmarked characteristics, so each one
                    ' keeps its own position.
                    Dim curCharIdx As Integer = nextIdx + i
                    ' Only marked characteristics that are not skipped and have a non-zero
                    ' tolerance band are checked.
                    If Not curChar.Skipped AndAlso curChar.Marked AndAlso
                        Math.Abs(curChar.UTOL) + Math.Abs(curChar.LTOL) > 0 Then
                        Dim dif As Double = curChar.MEAS - curChar.NOM
                        ' A value is out of tolerance when the deviation exceeds the upper
                        ' tolerance plus bonus, or falls below the lower tolerance, which is
                        ' compared signed. Example: NOM 10, MEAS 10.3, UTOL 0.2, BONUS 0.05 gives
                        ' 0.3 > 0.25, so it is marked; LTOL -0.2 with MEAS 9.7 gives -0.3 < -0.2,
                        ' also marked.
                        If dif > curChar.UTOL + curChar.BONUS Or
                            dif < curChar.LTOL Then
                            ' Example: start {10:3}, isColumn True, with the second characteristic
                            ' (i = 1) out of tolerance, gives row 10, column 4.
                            Dim rowIndex As Integer = If(isColumn, start.Keys(0), curCharIdx)
                            Dim colIndex As Integer = If(isColumn, curCharIdx, start.Values(0))
                            cellAdresses.Add(New XlCellAddress With {.Row = rowIndex, .Col = colIndex})
                        End If
                    End If
                Next

                ' Addresses are gathered first and formatted in a second pass through XlRng, which
                ' still holds the last cell afterwards.
                For Each adr As XlCellAddress In cellAdresses
                    XlRng = XlSheet.Cells(adr.Row, adr.Col)
                    If ExcelReport.RecolorOOTValues Then
                        XlRng.Font.Color = ColorTranslator.ToOle(Color.Red)
                    End If
                    If ExcelReport.UnderlineOOTValues Then
                        XlRng.Font.Underline = True
                    End If
                Next

            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, "RecolorRange", MessageBoxIcon.Hand)
        End Try

    End Sub

    ''' <summary>
    ''' Schreibt einen von Satzzeichen bereinigten Datums-Zeitstring
    ''' als Datums-Zeitstring in das Excel-Dokument
    ''' </summary>
    ''' <param name="rng">Excel-Dokument-Zelle</param>
    ''' <param name="s">Fehlerhaft an Excel übergebener Datums-Zeitstring</param>
    ''' <param name="validDT">Bereits geparster DateTime/Zeit-only System.DateTime-Wert</param>
    Public Sub WriteDateTime(rng As MSExcel.Range, s As String, Optional validDT As ValidDateTime = Nothing)

        Try
            If rng IsNot Nothing Then

                ' A missing parse result is computed from s, so callers that have already parsed s
                ' can pass their result and avoid parsing twice.
                If validDT Is Nothing Then validDT = New ValidDateTime(s, Nothing)

                If validDT.Valid Then
                    ' A text-formatted cell would keep the value as text, so its format is first
                    ' replaced by the parsed format; other number formats are kept.
                    If rng.NumberFormat.ToString = "@" Then rng.NumberFormat = validDT.Format
                    ' Time-only values are written as the original string and full dates as a
                    ' DateTime value; unparseable text is written as it is.
                    Select Case validDT.TimeOnly
                        Case True
                            rng.Value = s
                        Case Else
                            rng.Value = validDT.DateTime
                    End Select
                Else
                    rng.Value = s
                End If

            End If
        Catch ex As Exception
            WriteErrorMessage(ex, False, "WriteDateTime", MessageBoxIcon.Hand)
        End Try

    End Sub

    ''' <summary>
    ''' Charackteristikenwerte werden im Report durch farbliche Markierung
    ''' bzw. Unterstreichung gekennzeichnet
    ''' </summary>
    ''' <param name="cell">Excel-Reportzelle</param>
    ''' <param name="curChar">Ermittlungsdaten des Charackteristikenwerts</param>
    Public Sub CellFont(ByRef cell As MSExcel.Range, curChar As Characteristic)

        ' Same out-of-tolerance test as RecolorRange, but for one given cell, without the Skipped
        ' and Marked checks and without error handling of its own, so exceptions reach the caller.
        If ExcelReport.RecolorOOTValues OrElse ExcelReport.UnderlineOOTValues Then
            If Math.Abs(curChar.UTOL) + Math.Abs(curChar.LTOL) > 0 Then
                Dim dif As Double = curChar.MEAS - curChar.NOM
                If dif > curChar.UTOL + curChar.BONUS Or dif < curChar.LTOL Then
                    If ExcelReport.RecolorOOTValues Then cell.Font.Color = ColorTranslator.ToOle(Color.Red)
                    If ExcelReport.UnderlineOOTValues Then cell.Font.Underline = True
                End If
            End If
        End If

    End Sub

#End Region
#End Region

End Module
End Namespace
