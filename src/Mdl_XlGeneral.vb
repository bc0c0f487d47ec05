' Automates Excel over COM: it finds or starts an Excel instance, opens or creates workbooks,
' locates free cells and writes trace values into report cells. The module fields hold the current
' application, workbook collection, workbook, sheet and range, and nearly every routine reads or
' overwrites them. So GetExcelObject must run before anything that uses XlApp, and a sheet must be
' assigned to XlSheet before the column, row and header helpers are called. ReleaseExcel walks the
' same fields to free the COM references when the work is done, and KillXlClass ends the Excel
' process outright.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Win32

Module Mdl_XlGeneral

#Region "Variables"

    ''' <summary>
    ''' Shared by every routine below; GetExcelObject assigns it, and ReleaseExcel(True) quits Excel
    ''' and sets it to Nothing.
    ''' </summary>
    Public XlApp As Application
    Public XlBooks As Workbooks
    Public XlBook As Workbook
    Public XlSheets As Worksheets
    Public XlSheet As Worksheet
    ''' <summary>
    ''' Holds the cell last touched by NextFreeColumn or the header report routines, so it is
    ''' overwritten on every call.
    ''' </summary>
    Public XlRng As Range

    ''' <summary>
    ''' Set to True only by IsBookOpenEx in this module, when another Excel window's title shows the
    ''' file name; nothing here resets it.
    ''' </summary>
    Public FileWasOpen As Boolean

#End Region

    ''' <summary>
    ''' Reads the default value of HKCR\Excel.Application\CurVer. A missing key or value raises an
    ''' exception, which is logged and gives False, so True means a current version entry was
    ''' actually read.
    ''' </summary>
    Public Function ExcelInstalled() As Boolean
        Try
            Using regKeyApp As RegistryKey = My.Computer.Registry.ClassesRoot.OpenSubKey("Excel.Application", False)
                Using regKeyAppVer As RegistryKey = regKeyApp.OpenSubKey("CurVer", False)
                    Dim curVer = regKeyAppVer.GetValue("").ToString
                    Return curVer IsNot Nothing
                End Using
            End Using
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Attaches to a running Excel through the running object table; when none is registered,
    ''' GetActiveObject throws and a new instance is started instead, so XlApp is always set on
    ''' return.
    ''' </summary>
    Public Function GetExcelObject() As Object
        Try
            XlApp = TryCast(Marshal.GetActiveObject("Excel.Application"), Application)
            If XlApp Is Nothing Then XlApp = New Application
            Return XlApp
        Catch ex As Exception
            XlApp = New Application
            Return XlApp
        End Try
    End Function

    ''' <summary>
    ''' Only an empty xFile is replaced. The directory and base name then come from the current
    ''' dimension's DFileName, falling back to WorkingPath and Nameless.
    ''' </summary>
    Public Function XlFile(xFile As String, Optional secondXl As Boolean = False) As String
        Dim doSec As Boolean = True
        Dim mName As String = New Diagnostics.StackTrace().GetFrame(0).GetMethod().Name
        Try
            If String.IsNullOrEmpty(xFile) Then
                ' The extension of an empty string is empty, so this path always produces ".xlsx".
                Dim xExt As String = IO.Path.GetExtension(xFile)
                If String.IsNullOrEmpty(xExt) Then xExt = ".xlsx"
                Dim xDir As String = IO.Path.GetDirectoryName(myDimensions(ListIndex)?.DFileName)
                Dim fName As String = IO.Path.GetFileNameWithoutExtension(myDimensions(ListIndex)?.DFileName)
                If String.IsNullOrEmpty(xDir) Then xDir = WorkingPath
                If String.IsNullOrEmpty(fName) Then
                    ' doSec is True, so "_Second" is appended exactly when the caller passes
                    ' secondXl = True.
                    fName = If(secondXl = doSec, $"{Nameless}_Second", Nameless)
                End If
                Return IO.Path.Combine(xDir, $"{fName}{xExt}")
            Else
                Return xFile
            End If
        Catch nullEx As UnauthorizedAccessException
            ShowOnTop(nullEx.Message, mName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates the file when it is missing and an Excel instance exists; the return value reflects
    ''' the disk afterwards, so an unknown extension that skips SaveAs gives False.
    ''' </summary>
    Public Function XlFileExists(xFile As String) As Boolean
        Try
            If Not IO.File.Exists(xFile) AndAlso XlApp IsNot Nothing Then
                XlBooks = XlApp.Workbooks
                ' Replaces the module's XlBook and XlSheet, so any workbook previously held there
                ' is no longer referenced by these fields.
                XlBook = XlBooks.Add
                XlSheet = XlBook.Worksheets(1)
                XlSheet.Name = MasterSheet
                Dim xExt As String = IO.Path.GetExtension(xFile)
                Select Case xExt.ToLower
                    Case ".xls"
                        XlBook.SaveAs(xFile, XlFileFormat.xlExcel8)
                    Case ".xlsx"
                        XlBook.SaveAs(xFile, XlFileFormat.xlOpenXMLWorkbook)
                    Case ".xlsm"
                        XlBook.SaveAs(xFile, XlFileFormat.xlOpenXMLWorkbookMacroEnabled)
                End Select
                XlBook.Close()
            End If
            Return IO.File.Exists(xFile)
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Searches only the workbooks of the attached instance, comparing full paths
    ''' case-insensitively, and on a match leaves the workbook in XlBook and activates it.
    ''' </summary>
    Public Function IsBookOpen(xlsBook As String) As Boolean
        Try
            If XlApp IsNot Nothing Then
                XlBooks = XlApp.Workbooks
                XlBook = Nothing
                For Each bk As Workbook In XlBooks
                    If bk.FullName.ToUpper = xlsBook.ToUpper Then
                        XlBook = bk
                        bk.Activate()
                        Return True
                    End If
                Next
                'Microsoft Excel anvands av en annan person. (Sverige)
                'Microsoft Excel is being used by someone else. (Uk)
                'Le fichier
                'wird von jemand anderem benutzt. ("Msg_FileInUse")
                If XlBook Is Nothing AndAlso FileInUse(xlsBook, False) Then
                    If IsBookOpenEx(xlsBook) Then
                        Dim msg As String = LangString("Msg_FileInUse")
                        ShowOnTop(msg.Replace("{0}", xlsBook), FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Matches by window title rather than by path. For the title "Book1.xlsx - Excel", the text
    ''' from the last dash is "- Excel", and splitting on it leaves "Book1.xlsx", which is compared
    ''' with the file name.
    ''' </summary>
    Public Function IsBookOpenEx(xlFile As String) As Boolean
        Try
            Dim ExcelProcesses() As Process = Process.GetProcessesByName("EXCEL")
            Dim cCap As String
            For Each Prss As Process In ExcelProcesses
                cCap = Prss.MainWindowTitle
                If cCap IsNot Nothing Then
                    If Not String.IsNullOrWhiteSpace(cCap) Then
                        ' A title without a dash makes LastIndexOf return -1 and Substring throw,
                        ' so that case reaches the catch, and the function returns True.
                        Dim Rev As String = cCap.Substring(cCap.LastIndexOf("-"))
                        Rev = Prss.MainWindowTitle.Split({Rev}, StringSplitOptions.None)(0).Trim
                        If Rev = IO.Path.GetFileName(xlFile) Then
                            Thread.Sleep(100)
                            FileWasOpen = True
                            Return True
                        End If
                    End If
                End If
            Next
            Return False
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Compares sheet names case-insensitively; an error while enumerating is logged and reported
    ''' as False.
    ''' </summary>
    Public Function SheetExists(wb As Workbook, wsName As String) As Boolean
        Try
            For Each sht As Worksheet In wb.Sheets
                If sht.Name.ToUpper = wsName.ToUpper Then Return True
            Next
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Call with False before bulk writes to suppress events, alerts and redraw while hiding Excel,
    ''' and with True afterwards to restore them.
    ''' </summary>
    Public Sub XlsEvents(enable As Boolean)
        Try
            With XlApp
                .EnableEvents = enable
                .DisplayAlerts = enable
                .ScreenUpdating = enable
                Select Case enable
                    Case True
                        ' Excel is shown again only if it holds a workbook, so an empty instance
                        ' stays hidden.
                        XlApp.Visible = XlApp.Workbooks.Count > 0
                    Case Else
                        XlApp.Visible = enable
                End Select
            End With
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' These limits follow the file format: 256 columns and 65,536 rows for .xls, 16,384 columns
    ''' and 1,048,576 rows for .xlsx and .xlsm. Any other extension gives 0 or Nothing.
    ''' </summary>
    Public Function GetXlMaxColumnIndex(sFile As String) As Integer
        Select Case IO.Path.GetExtension(sFile).ToUpper
            Case ".XLS" : Return 256
            Case ".XLSX", ".XLSM" : Return 16384
            Case Else : Return 0
        End Select
    End Function

    Public Function GetXlMaxColumnName(sFile As String) As String
        Select Case IO.Path.GetExtension(sFile).ToUpper
            Case ".XLS" : Return "IV"
            Case ".XLSX", ".XLSM" : Return "XFD"
            Case Else : Return Nothing
        End Select
    End Function

    Public Function GetXlMaxRowIndex(sFile As String) As Integer
        Select Case IO.Path.GetExtension(sFile).ToUpper
            Case ".XLS" : Return 65536
            Case ".XLSX", ".XLSM" : Return 1048576
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' A write-only indexed property, so callers assign to RangeFontBold(sheet, "A1:C1") to set
    ''' bold on that address.
    ''' </summary>
    Public WriteOnly Property RangeFontBold(ws As Worksheet, mRange As String) As Boolean
        Set(value As Boolean)
            ws.Range(mRange).Font.Bold = value
        End Set
    End Property

    ''' <summary>
    ''' Converts a 1-based index to letters recursively. For 28, Int(27/26) = 1 becomes "A" and
    ''' Chr(27 Mod 26 + 65) is "B", giving "AB". For 26, the prefix index is 0, which gives "" and
    ''' then "Z".
    ''' </summary>
    Public Function ColumnName(column As String) As String
        Try
            If IsNumeric(column) Then
                Dim cIndex As Integer = column
                If cIndex < 1 Then Return String.Empty
                Return ColumnName(Int((cIndex - 1) / 26)) & Chr(((cIndex - 1) Mod 26) + 65)
            Else
                ' Non-numeric input is taken as a column name already and returned unchanged.
                Return column
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns one entry pairing the column letters with the column number. Letters are resolved
    ''' through XlSheet, so a sheet must be assigned first, and an empty name yields the pair ("",
    ''' 0).
    ''' </summary>
    Public Function ColumnDictionary(column As String) As Dictionary(Of String, Integer)
        Dim cIndex As Integer
        Dim cName As String = String.Empty
        Try
            If IsNumeric(column) Then
                cIndex = column
                If cIndex > 0 Then
                    cName = ColumnName(Int((cIndex - 1) / 26)) & Chr(((cIndex - 1) Mod 26) + 65)
                End If
            Else
                cName = column
                If Not String.IsNullOrEmpty(cName) Then
                    cIndex = XlSheet.Range($"{cName}1").Column
                End If
            End If
            Dim obj As New Dictionary(Of String, Integer) From {{cName, cIndex}}
            Return obj
        Catch ex As Exception
            WriteErrorMessage(ex, False, Nothing)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the first and last entries of columnList bound the scan along curRow. It stops at the
    ''' first empty cell or formula cell and returns that column number.
    ''' </summary>
    Public Function NextFreeColumn(curRow As Integer, columnList As List(Of String)) As Integer
        Try
            If columnList.Count > 0 Then
                Dim j As Integer = XlSheet.Range($"{columnList(0)}{curRow}").Column
                Dim i As Integer = XlSheet.Range($"{columnList(columnList.Count - 1)}{curRow}").Column
                Dim col As Integer = XlSheet.Range($"{columnList(0)}{curRow}").Column
                ' If every cell is filled, the loop variable ends one past the last column. For
                ' columns B to D all filled, the result is 5. An empty list returns 0.
                For j = col To i
                    XlRng = XlSheet.Cells(curRow, j)
                    If XlRng.Value2 Is Nothing OrElse XlRng.HasFormula Then Exit For
                Next
                Return j
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' rowList holds row numbers as strings, and only its first and last entries are used. Returns
    ''' the first row whose cell in firstColumn is empty.
    ''' </summary>
    Public Function NextFreeRow(firstColumn As String, rowList As List(Of String)) As Integer
        Try
            Dim i As Integer = rowList(0)
            ' With rows 2 to 4 all filled, the loop exits with i = 5, which is returned. An empty
            ' list throws on rowList(0) and yields 0.
            For i = rowList(0) To rowList(rowList.Count - 1)
                If XlSheet.Range($"{firstColumn}{i}").Value2 Is Nothing Then Return i
            Next
            Return i
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return 0
    End Function

    Public Sub ReleaseExcel(Optional XlAppAlso As Boolean = True)
        Try
            ' True frees range, sheet, workbook, workbooks and application in child-to-parent
            ' order, quits Excel before releasing it and clears each field. The loops drive each
            ' reference count to zero, except for XlSheets, which is released once.
            Select Case XlAppAlso
                Case True
                    If XlRng IsNot Nothing Then
                        While (Marshal.ReleaseComObject(XlRng) > 0)
                        End While
                        XlRng = Nothing
                    End If
                    If XlSheet IsNot Nothing Then
                        While (Marshal.ReleaseComObject(XlSheet) > 0)
                        End While
                        XlSheet = Nothing
                    End If
                    If XlSheets IsNot Nothing Then
                        Marshal.ReleaseComObject(XlSheets)
                        XlSheets = Nothing
                    End If
                    If XlBook IsNot Nothing Then
                        While (Marshal.ReleaseComObject(XlBook) > 0)
                        End While
                        XlBook = Nothing
                    End If
                    If XlBooks IsNot Nothing Then
                        While (Marshal.ReleaseComObject(XlBooks) > 0)
                        End While
                        XlBooks = Nothing
                    End If
                    If XlApp IsNot Nothing Then
                        XlApp.Quit()
                        While (Marshal.ReleaseComObject(XlApp) > 0)
                        End While
                        XlApp = Nothing
                    End If
                Case Else
                    ' Releases each wrapper once and neither quits Excel nor clears the fields,
                    ' since assigning o only clears the loop variable.
                    For Each o As Object In New Object() {XlRng, XlSheet, XlSheets, XlBook, XlBooks}
                        If o IsNot Nothing Then
                            Marshal.ReleaseComObject(o)
                            o = Nothing
                        End If
                    Next
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Releases until the count reaches zero; o is passed ByVal, so the caller's variable still
    ''' holds the released wrapper, and errors are ignored.
    ''' </summary>
    Public Sub ReleaseObject(o As Object)
        Try
            If o IsNot Nothing Then
                While (Marshal.ReleaseComObject(o) > 0)
                End While
                o = Nothing
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes each trace value of the current dimension into the cell named by the first header
    ''' field of the same name. Names match exactly for QUINDOS imports and case-insensitively
    ''' otherwise. Returns True unless an exception occurs, even if nothing was written.
    ''' </summary>
    Public Function HeaderRowReport(currentColumn As Integer) As Boolean
        Try
            If myDimensions(ListIndex).ExcelTraces?.Count > 0 Then
                For Each xTrace As ClsTrace In myDimensions(ListIndex).ExcelTraces
                    Dim cCol As Integer
                    Dim cRow As Integer
                    Dim tName As String
                    Dim fName As String
                    For Each trFld As XlHeaderTraceField In ExcelReport.TraceFields.HeaderTraceFields
                        Select Case ImportFrom.ToUpper
                            Case "QUINDOS"
                                tName = xTrace.Name_
                                fName = trFld.Name
                            Case Else
                                tName = xTrace.Name_.ToUpper
                                fName = trFld.Name.ToUpper
                        End Select
                        If tName = fName Then
                            ' A field whose row is not an integer is skipped, and the search
                            ' continues with the next field for the same trace.
                            If Integer.TryParse(trFld.XlRow, cRow) Then
                                ' A column of "*" means the caller's current column; any other
                                ' value is resolved through ColumnDictionary, which uses XlSheet.
                                cCol = If(trFld.XlColumn = "*", currentColumn, ColumnDictionary(trFld.XlColumn).Values(0))
                                XlRng = XlSheet.Cells(cRow, cCol)
                                XlRng.Value = xTrace.Value_
                                Exit For
                            End If
                        End If
                    Next
                Next
            End If
            Return True
        Catch ex As Exception
            WriteErrorMessage(ex, False, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Mirrors HeaderRowReport for reports that run across rows. Here a row of "*" becomes
    ''' currentRow, and the column text is placed directly into an A1-style address.
    ''' </summary>
    Public Function HeaderColumnReport(currentRow As Integer) As Boolean
        Try
            If myDimensions(ListIndex).ExcelTraces?.Count > 0 Then
                For Each xTrace As ClsTrace In myDimensions(ListIndex).ExcelTraces
                    Dim xCol As String
                    Dim xRow As String
                    Dim tName As String
                    Dim fName As String
                    For Each trFld As XlHeaderTraceField In ExcelReport.TraceFields.HeaderTraceFields
                        Select Case ImportFrom.ToUpper
                            Case "QUINDOS"
                                tName = xTrace.Name_
                                fName = trFld.Name
                            Case Else
                                tName = xTrace.Name_.ToUpper
                                fName = trFld.Name.ToUpper
                        End Select
                        If tName = fName Then
                            xCol = trFld.XlColumn
                            xRow = If(trFld.XlRow = "*", currentRow.ToString, trFld.XlRow)
                            XlRng = XlSheet.Range($"{xCol}{xRow}")
                            XlRng.Value = xTrace.Value_
                            Exit For
                        End If
                    Next
                Next
            End If
            Return True
        Catch ex As Exception
            WriteErrorMessage(ex, False, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A failed Open is swallowed by the inner Try, so the result simply says whether XlBook
    ''' received a workbook, which stays in XlBook for the caller.
    ''' </summary>
    Public Function CanOpenWb(sFile As String) As Boolean
        Try
            XlBook = Nothing
            Try
                XlBook = XlApp.Workbooks.Open(sFile)
            Catch ex As Exception
            End Try
            Return XlBook IsNot Nothing
        Catch ex As Exception
            WriteErrorMessage(ex, True, Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Ends an Excel process by finding its process id through the main window handle of the
    ''' application object.
    ''' </summary>
    Friend Class KillXlClass

        <DllImport("user32.DLL", EntryPoint:="GetWindowThreadProcessId")>
        Public Shared Function GetWindowThreadProcessId(ByVal hWnd As Integer, ByRef lpdwProcessID As IntPtr) As IntPtr
        End Function

        Public Shared Sub KillExcelInstanceById(ByRef myExcelApp As Application)
            Dim lpdwProcessID As IntPtr
            lpdwProcessID = New IntPtr()
            If myExcelApp IsNot Nothing Then
                ' Asks user32 which process owns Excel's main window, writing the id into
                ' lpdwProcessID, and then kills that process. The caller's reference is left as it
                ' is.
                GetWindowThreadProcessId(myExcelApp.Hwnd, lpdwProcessID)
                Dim myProcess As Process = Process.GetProcessById(lpdwProcessID.ToInt32())
                myProcess.Kill()
            End If
        End Sub

    End Class

End Module
