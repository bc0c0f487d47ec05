Option Strict On
Option Explicit On
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Telerik.Windows.Documents.Spreadsheet.Model

''' <summary>
''' Module-level members are shared by every caller, and tCount is the only state the module keeps
''' between calls.
''' </summary>
Module Mdl_FileOperations
    ''' <summary>
    ''' Tick counter shared by OpenAFile and TimerFileOpen. OpenAFile resets it to 0 before starting
    ''' each timer, and TimerFileOpen increments it on every tick until its limit is passed. Because
    ''' it is a single module-level field, only one waiting sequence can use it at a time.
    ''' </summary>
    Private tCount As Integer

    ''' <summary>
    ''' Uses Encoding.Default, which on .NET Framework is the system ANSI code page rather than
    ''' UTF-8, unless the file starts with a byte order mark. There is no Try block, so a missing
    ''' or locked file throws to the caller.
    ''' </summary>
    Public Function ReadFile(sFile As String) As List(Of String)
        Dim content =
                File _
                    .ReadAllLines(sFile, Encoding.Default) _
                    .ToList

        Return content
    End Function

    ''' <summary>
    ''' The writing counterpart of ReadFile. If no encoding is passed, it writes UTF-8 with a byte
    ''' order mark, by which ReadFile reads it back as UTF-8.
    ''' </summary>
    Public Sub WriteFileContent(sFile As String, content As List(Of String), Optional encoding As Encoding = Nothing)

        Try
            ' An empty path or a Nothing list returns without writing. A failed write is reported.
            If String.IsNullOrEmpty(sFile) OrElse content Is Nothing Then Exit Sub
            ' True tells UTF8Encoding to emit a BOM.
            If encoding Is Nothing Then encoding = New UTF8Encoding(True)

            File.WriteAllLines(sFile, content, encoding)
        Catch ex As Exception
            WriteErrorMessage(ex, True, "WriteFileContent", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' erzeugt Filenamen wie 
    ''' original.abc > original_yyyyddmm_hhmmss.abc
    ''' </summary>
    ''' <param name="sFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NewFileName(sFile As String) As String
        Try
            ' A blank or whitespace-only input skips straight to Return Nothing.
            If Not String.IsNullOrWhiteSpace(sFile) Then
                Dim sFilePath As String = Path.GetDirectoryName(sFile)
                Dim sFileName As String = Path.GetFileNameWithoutExtension(sFile)
                Dim sFileExtension As String = Path.GetExtension(sFile)

                ' The invariant LongTimePattern is "HH:mm:ss", so removing the colons gives a
                ' 24-hour "HHmmss". For example, 14:05:09 becomes "140509", and
                ' "C:\Out\report.txt" becomes "C:\Out\report_yyyyMMdd_140509.txt".
                Dim sDate As String = Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
                Dim sTime = Now _
                                .ToString(CultureInfo.InvariantCulture.DateTimeFormat.LongTimePattern) _
                                .Replace(":", "")
                Dim sDateTime = String.Join("_", sDate, sTime)
                ' For a bare name such as "report.txt", GetDirectoryName returns "", so Combine
                ' yields just the new file name with no folder.
                Return Path.Combine(sFilePath, $"{sFileName}_{sDateTime}{sFileExtension}")
            End If
        Catch ex As Exception
            ' Any failure, for example a path GetDirectoryName rejects, is reported here and the
            ' function returns Nothing.
            WriteErrorMessage(ex, True, "NewFileName", MessageBoxIcon.Stop)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Erzeugt Exceldatei-Namen wie
    ''' PC-DLRN_ID_yyyyddmm_hhmmss.xls
    ''' </summary>
    ''' <param name="sFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NewExcelBookName(sFile As String, Optional isSecond As Boolean = False) As String
        Try
            If Not String.IsNullOrWhiteSpace(sFile) Then
                Dim sFilePath As String = Path.GetDirectoryName(sFile)
                Dim sFileName As String = Path.GetFileNameWithoutExtension(sFile)
                Dim sFileExtension As String = Path.GetExtension(sFile)

                Dim sDate As String = Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
                Dim sTime = Now _
                                .ToString(CultureInfo.InvariantCulture.DateTimeFormat.LongTimePattern) _
                                .Replace(":", "")
                ' Only the isSecond flag changes the result. With the default False, "ID" is
                ' inserted, so "D:\Rep\Part.xlsx" becomes "D:\Rep\Part_ID_yyyyMMdd_140509.xlsx".
                ' With True it becomes "D:\Rep\Part_yyyyMMdd_140509.xlsx".
                Dim sDateTime = If(
                        isSecond,
                        String.Join("_", sDate, sTime),
                        String.Join("_", "ID", sDate, sTime))
                Return Path.Combine(sFilePath, $"{sFileName}_{sDateTime}{sFileExtension}")
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "NewExcelBookName", MessageBoxIcon.Stop)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Dateinamen erzeugen, ohne unerlaubte Zeichen
    ''' </summary>
    ''' <param name="source"></param>
    ''' <remarks></remarks>
    Public Function CleanFilename(source As String, Optional sChar As String = "_") As String
        ' Replaces each of \ / : * ? " < > | with sChar; the doubled quote in the pattern is a
        ' single quote character. For example, "A/B:1" becomes "A_B_1". Backslashes and colons are
        ' replaced too, so pass only a file name, never a full path. A Nothing source makes
        ' Regex.Replace throw.
        Return Regex.Replace(source, "[\\/:*?""<>|]", sChar)
    End Function

    ''' <summary>
    ''' Check whether a file is in use by another user or application
    ''' </summary>
    ''' <param name="FilePath"></param>
    ''' <returns>True if file is accessed by somebody else, otherwise False</returns>
    Public Function FileInUse(FilePath As String, Optional showMsg As Boolean = False) As Boolean
        ' Probes by opening the file with the VB runtime in binary read mode with a LockRead share
        ' flag and closing it at once. A sharing violation arrives as an IOException and yields
        ' True. A missing file yields False. Exceptions other than IOException are not caught and
        ' reach the caller.
        Try
            If File.Exists(FilePath) Then
                'Filenumber besorgen
                Dim hFile As Integer = FreeFile()

                'als lesenden und mit LockRead-Flag zum Schutz
                'des Windows-Systems vor ewigem vorbei-lock zum
                'Lesen und damit Schreiben öffnen
                FileOpen(hFile, FilePath, OpenMode.Binary,
                         OpenAccess.Read, OpenShare.LockRead)

                'Gleich wieder schließen
                FileClose(hFile)
            End If
        Catch exIo As IOException
            If showMsg Then
                ' Line breaks are turned into "; " to keep the message on one line. The path is
                ' wrapped in angle brackets, which is the same form OpenTarget extracts a path
                ' from.
                Dim s As String = (exIo.Message + " <" + FilePath + ">").Replace(vbCrLf, "; ")
                ShowOnTop(s, FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return True
        End Try

        Return False
    End Function

    ''' <summary>
    ''' liefert Dateianzahl pro Extension
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <param name="fileName"></param>
    ''' <param name="fileExten"></param>
    ''' <returns></returns>
    Public Function FileCount(filePath As String, fileName As String, sep As String, fileExten As String) As String
        ' Returns the next four-digit counter for names of the form fileName + sep + NNNN +
        ' fileExten in filePath. It uses only the top directory, and the name comparison is
        ' case-sensitive.
        Try
            Dim iCount As Integer = 0
            Dim stellen As Integer = 4
            If Directory.Exists(filePath) Then
                ' This is the shared extension filter. If it fails it returns Nothing, the ToArray
                ' call below then throws, and the function returns "".
                Dim fFiles = GetFilesByExtension(filePath, fileExten, SearchOption.TopDirectoryOnly)
                If fFiles.ToArray.Length > 0 Then
                    For Each fileFull As String In fFiles.ToArray()
                        Dim fileBase As String = Path.GetFileNameWithoutExtension(fileFull)
                        ' The base name must be longer than the four digits plus the separator, so
                        ' a name consisting of only a counter cannot match.
                        If fileBase.Length > stellen + sep.Length Then

                            ' The last four characters are taken as the counter, and the separator
                            ' length is cut off before them without checking its characters.
                            ' Example with sep "_": "Part_0002" gives sCount "0002" and sFile =
                            ' Substring(0, 9 - 1 - 4) = "Part".
                            Dim sCount As String = fileBase.Substring(fileBase.Length - stellen)
                            Dim sFile As String = fileBase.Substring(0, fileBase.Length - sep.Length - sCount.Length)

                            If sFile.Equals(fileName) Then

                                ' TryParse only validates; the value is then parsed again. iCount
                                ' keeps the highest counter of all matching files, whatever order
                                ' they are enumerated in.
                                If Integer.TryParse(sCount, New Integer) Then iCount = Math.Max(iCount, Integer.Parse(sCount))
                            End If
                        End If
                    Next
                End If
            End If

            ' With no match iCount stays 0, so the first counter is "0001". Continuing the
            ' example, a match on "Part_0002" gives "0003".
            iCount += 1
            ' Builds the format "D4", which pads to at least four digits. Values above 9999
            ' produce more digits.
            Dim sCountSerial As String = String.Format("D{0}", stellen)
            Return iCount.ToString(sCountSerial)
        Catch ex As Exception
            WriteErrorMessage(ex, True, "FileCount", MessageBoxIcon.Hand)
        End Try
        Return ""
    End Function

    Public Function GetFilesByExtension(
            sPath As String, ext As String, sOption As SearchOption) As IEnumerable(Of String)
        Try
            ' A wildcard such as "*.xls" also matches longer extensions like ".xlsx" on Windows.
            ' The Where clause therefore keeps only files whose extension equals ext exactly,
            ' ignoring case.
            Return Directory _
                .EnumerateFiles(sPath, "*" & ext, sOption) _
                .Where(Function(x) String.Equals(System.IO.Path.GetExtension(x), ext,
                                                 StringComparison.InvariantCultureIgnoreCase))
        Catch ex As Exception
            WriteErrorMessage(ex, True, "GetFilesByExtension", MessageBoxIcon.Hand)
        End Try
        ' Reached only after an error. Callers that enumerate the result must allow for Nothing.
        Return Nothing
    End Function


    Public Sub RemoveAFile(sFile As String, Optional maxSec As Integer = 60)
        If Not File.Exists(sFile) Then Exit Sub
        Dim i As Integer = 0
        ' Polls every 100 ms until the file is free or the attempt limit is passed. With the
        ' default maxSec of 60, the loop ends once i exceeds 600, after 601 sleeps of about 60
        ' seconds in total, and the calling thread is blocked the whole time.
        Do Until Not FileInUse(sFile) Or i > maxSec * 10
            i += 1
            Threading.Thread.Sleep(100)
        Loop
        Try

            ' Runs whether or not the file became free. If it is still locked, Delete throws and
            ' the error is reported.
            File.Delete(sFile)
        Catch ex As Exception
            WriteErrorMessage(ex, True, "RemoveAFile", MessageBoxIcon.Hand)
        End Try
    End Sub

    Public Function FileToOpen(source As String, target As String) As String
        Try
            ' An empty argument or identical strings return Nothing without copying. The
            ' comparison is an exact, case-sensitive string match.
            If Not String.IsNullOrEmpty(source) AndAlso Not String.IsNullOrEmpty(target) _
               AndAlso Not target.Equals(source) Then
                ' Overwrites an existing target. The path is returned only if the target exists
                ' after the copy.
                File.Copy(source, target, True)
                If File.Exists(target) Then Return target
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "FileToOpen", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' öffnet HIFO Bedienerhandbuch in Wunschsprache
    ''' </summary>
    Public Sub OpenManual()
        Try
            Dim sFile As String = String.Empty
            ' Only the setting values "German" and "Deutsch" select the German manual; every other
            ' language gets the English one.
            Select Case AppSettings.General.Language
                Case "German", "Deutsch"
                    sFile = "Bedienerhandbuch.pdf"
                Case Else
                    sFile = "User Manual.pdf"
            End Select
            ' Manuals are looked up in a ".Docs" folder under the application start path. remove
            ' is False, so the manual is opened and never deleted.
            OpenAFile(Path.Combine(Application.StartupPath, ".Docs", sFile), False)
        Catch ex As Exception
            WriteErrorMessage(ex, True, "OpenManual", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' OpenAFile - file is open for writing?
    ''' </summary>
    ''' <param name="sFile"></param>
    ''' <remarks></remarks>
    Public Sub OpenAFile(sFile As String, Optional remove As Boolean = False)
        Try
            Dim filepath = Path.GetDirectoryName(sFile)
            ' A path starting with "http" whose folder ends in "Desktop" or "Documents" is
            ' redirected to the matching local special folder, keeping only the file name.
            If sFile.StartsWith("http") Then
                If filepath.EndsWith("Desktop") Then
                    filepath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                ElseIf filepath.EndsWith("Documents") Then
                    filepath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                End If
            End If
            ' The path is always rebuilt from folder and file name, so for an ordinary local path
            ' it stays the same.
            sFile = Path.Combine(filepath, Path.GetFileName(sFile))
            If File.Exists(sFile) Then
                ' A locked file is neither opened nor reported; the call simply does nothing.
                If Not FileInUse(sFile) Then
                    ' Opens the file with its associated application through the shell.
                    Process.Start(sFile).Dispose()

                    ' /PCDLRN/DefaultOutputDirs/…    >  temporaere Datei, eindeutig benannt
                    '"%Workingpath%\DefaultOutputDirs\"  ist also vordefinierter ### Outputpfad
                    ' Excel, Ascii, Schriebtisch > Pcd.ini geht verloren > im Temp/aktuellen unter Logs gespeichert
                    ' Protokoll geht verloren
                    ' > wir brauchen bei Desktop/Docs die Dateien wegpacken.

                    If remove Then
                        ' Phase one: each 500 ms tick calls TimerFileOpen with checkOpen True,
                        ' which stops the timer once the file is in use, meaning the opened
                        ' application has taken it, or after the tick limit.
                        tCount = 0
                        Dim tFile As New Timers.Timer With {.Interval = 500, .AutoReset = True}
                        AddHandler tFile.Elapsed, Sub(o, e) TimerFileOpen(o, e, sFile, True)
                        tFile.Enabled = True
                        ' Busy-waits on the calling thread until TimerFileOpen calls Stop, which
                        ' sets Enabled to False. The tick handler runs on a thread-pool thread, so
                        ' this loop blocks the caller for up to about six seconds.
                        Do While tFile.Enabled : Loop

                        ' tCount must be reset here, otherwise phase two would start with the
                        ' ticks already used up by phase one.
                        tCount = 0
                        tFile = New Timers.Timer With {.Interval = 500, .AutoReset = True}

                        ' Phase two: checkOpen False stops the timer once the file is free again,
                        ' meaning the application has released it, or after the tick limit. Only
                        ' then is the delete attempted.
                        AddHandler tFile.Elapsed, Sub(o, e) TimerFileOpen(o, e, sFile, False)
                        tFile.Enabled = True

                        Do While tFile.Enabled : Loop

                        Try
                            File.Delete(sFile)
                        Catch exIo As Exception
                            WriteErrorMessage(exIo, True, "OpenAFile", MessageBoxIcon.Hand)
                        End Try
                    End If
                End If
            Else
                ' A missing file is routed to the FileNotFoundException handler below.
                Throw New System.IO.FileNotFoundException()
            End If
        Catch ex As System.IO.FileNotFoundException
            ' Passes the file path in the slot the other handlers fill with their method name, so
            ' the report names the missing file.
            WriteErrorMessage(ex, True, sFile, MessageBoxIcon.Exclamation)
        Catch ex As UnauthorizedAccessException
            ' Access errors are shown to the user with the path rather than written to the error
            ' log.
            ShowErrorMessage(ex, sFile, False)
        Catch ex As Exception
            WriteErrorMessage(ex, True, "OpenAFile", MessageBoxIcon.Hand)
        End Try
    End Sub

    Private Sub TimerFileOpen(
            sender As Object, e As Timers.ElapsedEventArgs, sFile As String, checkOpen As Boolean,
            Optional maxSec As Integer = 5)
        Dim t As Timers.Timer = CType(sender, Timers.Timer)
        ' Decides when to stop. With checkOpen True it stops once the file is in use; with False
        ' it stops once the file is free.
        Dim isLoop As Boolean = If(checkOpen, FileInUse(sFile), Not FileInUse(sFile))

        ' Converts the seconds into a tick count. With 5 seconds and a 500 ms interval, the limit
        ' is 10 ticks.
        Dim maxTime As Integer = CInt((maxSec * 1000 / t.Interval))

        ' The limit test is strict. tCount climbs from 0 to 11, and the timer stops on the 12th
        ' tick, about 6 seconds after the start.
        If isLoop Or tCount > maxTime Then
            t.Stop()
        Else
            tCount += 1
        End If
    End Sub


    Public Sub OpenTarget(s As String, isFile As Boolean)
        Try
            ' Extracts the text between the first "<" and the first ">". For example, "Access
            ' denied <C:\Out\a.txt>" gives "C:\Out\a.txt". If ">" comes before "<", the length is
            ' negative, Substring throws, and the error is reported.
            If Not String.IsNullOrEmpty(s) AndAlso s.Contains("<") AndAlso s.Contains(">") Then
                Dim sFile As String = s.Substring(
                        s.IndexOf("<") + 1, s.IndexOf(">") - s.IndexOf("<") - 1)
                Dim filepath = Path.GetDirectoryName(sFile)
                ' Unlike OpenAFile, the path is rebuilt only when a Desktop or Documents
                ' redirection actually happens.
                If sFile.StartsWith("http") Then
                    If filepath.EndsWith("Desktop") Then
                        filepath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                        sFile = Path.Combine(filepath, Path.GetFileName(sFile))
                    ElseIf filepath.EndsWith("Documents") Then
                        filepath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                        sFile = Path.Combine(filepath, Path.GetFileName(sFile))
                    End If
                End If

                ' Opens the file itself only when isFile is set and the file exists. Otherwise,
                ' including when isFile is True but the file is missing, the else branch runs if
                ' the file's folder exists.
                If isFile _
                        AndAlso File.Exists(sFile) Then
                    Process.Start(sFile)
                ElseIf Directory.Exists(Path.GetDirectoryName(sFile)) Then
                    ' Starts the folder through the shell, passing select arguments that name the
                    ' file.
                    Dim pInfo As New ProcessStartInfo() With {
                            .UseShellExecute = True, .FileName = filepath, .Arguments = "/e, /select,""" & sFile & """"
                        }
                    Process.Start(pInfo)
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "OpenTarget", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the text report's file name from the configured name parts and returns its full path
    ''' in the output folder. It returns Nothing when no dimensions are loaded, when the folder does
    ''' not exist, or on any error.
    ''' </summary>
    Public Function AsciiFileName(tlp As TableLayoutPanel) As String
        Try
            If AllDimensions Is Nothing Then Exit Function
            Dim fileNames As New List(Of String)
            Dim withTimeStamp As Boolean = False
            Dim idItem As String = "CbAscOutputFileNameItem"
            Dim oFile As OutFile = AsciiReport.OutputFile
            Dim sep As String = oFile.Separator
            ' Besides resolving the folder, TargetFilePath writes the chosen path back into the
            ' active report's settings.
            Dim filepath = TargetFilePath(oFile.Path)
            If Not Directory.Exists(filepath) Then Return Nothing
            Dim combo As ComboBox() = tlp.Controls _
                    .OfType(Of ComboBox) _
                    .ToArray
            ' The order of this dictionary's keys decides which name part each configured entry
            ' selects in the Select Case below.
            Dim dictLang As Dictionary(Of String, String) = OutputFileNameDataSource(combo, idItem)

            dictLang = dictLang _
                .Where(Function(x) Not String.IsNullOrEmpty(x.Key)) _
                .ToDictionary(Function(k) k.Key, Function(v) v.Value)
            ' Gets one string dictionary per culture, so a configured name saved in any language
            ' can be matched back to its key.
            Dim sa As List(Of Dictionary(Of String, String)) =
                    AllCultureStrings(idItem, combo.Length)
            Dim namesAtIni As List(Of String) = oFile.Name _
                .Where(Function(x) Not String.IsNullOrEmpty(x)) _
                .ToList()
            For Each item As String In namesAtIni
                ' in welchem Cultur-Dic enthalten?
                Dim kvp As KeyValuePair(Of String, String) =
                        If(sa.FirstOrDefault(Function(x) x.ContainsValue(item)), New Dictionary(Of String, String)) _
                            .FirstOrDefault(Function(k) k.Value.Equals(item))
                If kvp.Key IsNot Nothing Then
                    ' The key's position picks the part: 0 part description, 1 part number, 2
                    ' amendment, 3 current date. Any other position, including -1 for an unknown
                    ' key, adds nothing.
                    Select Case Array.IndexOf(dictLang.Keys.ToArray(), kvp.Key)
                        Case 0
                            fileNames.Add(AllDimensions(ListIndex).DPartDescript)
                        Case 1
                            fileNames.Add(AllDimensions(ListIndex).DPartNumber)
                        Case 2
                            fileNames.Add(AllDimensions(ListIndex).DPartAmendment)
                        Case 3
                            fileNames.Add(
                                GetDateFormat(Now))
                    End Select
                End If
            Next
            ' Blank parts are dropped. If nothing is left, "NameLess" is used, and a counter is
            ' added even when counters are switched off.
            fileNames = fileNames.Where(Function(x) Not String.IsNullOrWhiteSpace(x)).ToList()
            If fileNames.Count <= 0 Then
                withTimeStamp = True
                fileNames.Add("NameLess")
            End If
            If oFile.UseCounter OrElse withTimeStamp Then
                ' The counter continues the series for the joined, cleaned name. With parts
                ' "Bracket" and "A/12", sep "_" and an existing "Bracket_A_12_0004.txt", the counter
                ' is "0005".
                Dim counter As String = FileCount(filepath, CleanFilename(String.Join(sep, fileNames)), sep, oFile.FileExtension)
                fileNames.Add(counter)
            End If

            ' Illegal characters are replaced after joining, so a separator containing one of them
            ' is replaced as well.
            Dim newFile As String = CleanFilename(String.Join(sep, fileNames))
            newFile = Path.Combine(filepath, $"{newFile}{oFile.FileExtension}")
            Return newFile
        Catch ex As Exception
            WriteErrorMessage(ex, True, "AsciiFileName", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

#Region "Excel"

    ''' <summary>
    ''' Splits a specification of the form "template &lt;char&gt; target" into a single pair of
    ''' template path and target path. Any unusual input returns the pair {fileName, fileName}.
    ''' </summary>
    Public Function ExcelTemplateFileName(fileName As String) As Dictionary(Of String, String)
        Try
            Dim xxlOutput As XlOutFile = ExcelReport.OutputFile
            If xxlOutput Is Nothing Then Return New Dictionary(Of String, String) From {{fileName, fileName}}
            ' When several of these characters occur, the one listed first in the array is used,
            ' not the one that comes first in the text. For "a|b/c", '/' is chosen, giving the
            ' template "a|b" and the target "c". Where "/" separates folders (Mono), it is no
            ' separator here, or every full path would be split.
            Dim invalidChars As Char() = (New Char() {
                    "/"c, "|"c, "?"c, "*"c
                }).Where(Function(x) x <> Path.DirectorySeparatorChar).ToArray
            If String.IsNullOrEmpty(fileName) Then Return New Dictionary(Of String, String) From {{fileName, fileName}}

            Dim containsChar As Char = invalidChars.FirstOrDefault(Function(x) fileName.Contains(x))
            ' FirstOrDefault on a Char array returns Chr(0) when nothing matches, and comparing
            ' with Nothing tests for that value. Names without a separator are therefore returned
            ' unchanged.
            If containsChar = Nothing Then Return New Dictionary(Of String, String) From {{fileName, fileName}}

            Dim orgExcel As String = fileName.Substring(
                    0,
                    fileName.IndexOf(containsChar)).Trim()
            Dim newExcel As String = fileName.Substring(fileName.IndexOf(containsChar) + 1).Trim()

            ' Only a bare target name inherits the template's folder and, when it has no
            ' extension, the template's extension. For example, "C:\Tpl\Base.xlsx | Result" gives
            ' "C:\Tpl\Result.xlsx". A target that has its own folder is kept as written.
            If Not String.IsNullOrEmpty(newExcel) AndAlso String.IsNullOrWhiteSpace(Path.GetDirectoryName(newExcel)) Then
                newExcel = Path.Combine(
                    Path.GetDirectoryName(orgExcel),
                    newExcel)
                If Not Path.HasExtension(newExcel) Then
                    Dim extension As String = Path.GetExtension(orgExcel)
                    newExcel = $"{newExcel}{extension}"
                End If
            End If

            ' The target is stored on the Excel output settings, and this happens even when the
            ' target part is empty.
            xxlOutput.TempTargetName = newExcel
            Return New Dictionary(Of String, String) From {{orgExcel, newExcel}}

        Catch ex As Exception
            WriteErrorMessage(ex, True, "ExcelTemplateFileName", MessageBoxIcon.Hand)
        End Try
        Return New Dictionary(Of String, String) From {{fileName, fileName}}
    End Function

    ''' <summary>
    ''' sucht / erzeugt Pfad, fügt Dateinamen zusammen
    ''' </summary>
    ''' <param name="tlp"></param>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    Public Function ExcelFileName(tlp As TableLayoutPanel, fileName As String) As String
        ' Resolves the output folder, then produces the workbook path. For designs other than
        ' XlDesign2, it returns the given or generated name placed in that folder. For XlDesign2,
        ' it builds the name from configured parts the same way AsciiFileName does.
        Try
            If AllDimensions Is Nothing Then Exit Function
            Dim startParam As ClsStartParameter = AppStartParameter
            Dim xxlOutput As XlOutFile = ExcelReport.OutputFile
            Dim sep As String = xxlOutput?.Separator
            ' fileName and the second Excel file serve as fallback folders when the configured
            ' path cannot be used.
            Dim filepath As String = TargetFilePath(xxlOutput?.Path, fileName, startParam.SecondExcelFile)

            If Not Directory.Exists(filepath) Then Return Nothing

            ' When there is no file name and no main Excel file but a second file exists, the name
            ' becomes "NameLess" with the second file's extension, placed in the output folder.
            ' That file is copied there unless the design is XlDesign2.
            If String.IsNullOrEmpty(fileName) AndAlso startParam.ExcelFile Is Nothing AndAlso
               startParam.SecondExcelFile IsNot Nothing Then
                Dim fileExtension As String = Path.GetExtension(startParam.SecondExcelFile)
                fileName = Path.Combine(
                    filepath,
                    $"{"NameLess"}{fileExtension}")
                If ExcelReport.DesignType <> XlDesignType.XlDesign2 AndAlso
                   File.Exists(startParam.SecondExcelFile) Then
                    File.Copy(startParam.SecondExcelFile, fileName, True)
                End If
            End If

            ' With still no name, "NameLess.xlsx" is used. Outside XlDesign2 it gets a counter, so
            ' an existing "NameLess_0002.xlsx" leads to "NameLess_0003.xlsx".
            If String.IsNullOrEmpty(fileName) Then
                fileName = Path.Combine(filepath, $"{"NameLess"}.xlsx")
                If Not ExcelReport.DesignType = XlDesignType.XlDesign2 Then
                    Dim counter As String = FileCount(filepath, Path.GetFileNameWithoutExtension(fileName), "_",
                                                      Path.GetExtension(fileName))
                    fileName = Path.Combine(
                        filepath,
                        $"{"NameLess"}_{counter}.xlsx")
                End If
            End If

            ' Every design except XlDesign2 ends here and keeps only the file name from fileName.
            If Not ExcelReport.DesignType = XlDesignType.XlDesign2 Then Return Path.Combine(filepath, Path.GetFileName(fileName))

            Dim fileNames As New List(Of String)
            Dim withTimeStamp As Boolean = False
            Dim idItem As String = "CbXlOutputFileNameItem"

            Dim combo As ComboBox() = tlp.Controls _
                    .OfType(Of ComboBox) _
                    .ToArray
            Dim dictLang As Dictionary(Of String, String) = OutputFileNameDataSource(combo, idItem)
            dictLang = dictLang _
                .Where(Function(x) Not String.IsNullOrEmpty(x.Key)) _
                .ToDictionary(Function(k) k.Key, Function(v) v.Value)
            Dim sa As List(Of Dictionary(Of String, String)) =
                    AllCultureStrings(idItem, combo.Length)
            Dim namesAtIni As List(Of String) = xxlOutput.Name _
                .Where(Function(x) Not String.IsNullOrEmpty(x)) _
                .ToList()
            For Each item As String In namesAtIni
                ' in welchem Cultur-Dic enthalten?
                Dim kvp As KeyValuePair(Of String, String) =
                        If(sa.FirstOrDefault(Function(x) x.ContainsValue(item)), New Dictionary(Of String, String)) _
                            .FirstOrDefault(Function(k) k.Value.Equals(item))
                If kvp.Key IsNot Nothing Then
                    Select Case Array.IndexOf(dictLang.Keys.ToArray(), kvp.Key)
                        Case 0
                            fileNames.Add(AllDimensions(ListIndex).DPartDescript)
                        Case 1
                            fileNames.Add(AllDimensions(ListIndex).DPartNumber)
                        Case 2
                            fileNames.Add(AllDimensions(ListIndex).DPartAmendment)
                        Case 3
                            fileNames.Add(GetDateFormat(Now))
                        ' Position 4, which the ASCII version lacks, adds the base name of the
                        ' current fileName.
                        Case 4
                            fileNames.Add(Path.GetFileNameWithoutExtension(fileName))
                    End Select
                End If
            Next
            fileNames = fileNames.Where(Function(x) Not String.IsNullOrWhiteSpace(x)).ToList()
            ' Unlike the ASCII version, the fallback part is the current file's base name rather
            ' than "NameLess". The counter is still forced.
            If fileNames.Count <= 0 Then
                withTimeStamp = True
                fileNames.Add(Path.GetFileNameWithoutExtension(fileName))
            End If
            If xxlOutput.UseCounter OrElse withTimeStamp Then
                Dim counter As String = FileCount(filepath, CleanFilename(String.Join(sep, fileNames)), sep, Path.GetExtension(fileName))
                fileNames.Add(counter)
            End If
            Dim excelFile As String = CleanFilename(String.Join(sep, fileNames))
            ' The extension always comes from fileName, whatever it is.
            excelFile = Path.Combine(filepath, $"{excelFile}{Path.GetExtension(fileName)}")
            ' Without a main Excel file, the second file is copied onto the generated path,
            ' overwriting any existing file there.
            If startParam.ExcelFile Is Nothing AndAlso startParam.SecondExcelFile IsNot Nothing AndAlso
               File.Exists(startParam.SecondExcelFile) Then
                File.Copy(startParam.SecondExcelFile, excelFile, True)
            End If
            Return excelFile
        Catch ex As Exception
            WriteErrorMessage(ex, True, "ExcelFileName", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Tries the folders in this order: the start-parameter or configured path, the first file's
    ''' folder, the second file's folder, the current dimension file's folder, and
    ''' WorkingPath\Output. Each candidate is used only when the one before fails, and some
    ''' candidates are taken without checking them.
    ''' </summary>
    Public Function TargetFilePath(pathFromConfig As String, Optional firstFile As String = Nothing,
                                   Optional secondFile As String = Nothing) As String
        Dim result As String = Nothing
        Try
            ' This result is kept as soon as CanCreatePath accepts it; none of the fallbacks are
            ' consulted.
            result = GetOutputPath(pathFromConfig)
            If Not CanCreatePath(result) Then
                If firstFile IsNot Nothing Then
                    result = Path.GetDirectoryName(firstFile)
                    Return result
                End If
                If secondFile IsNot Nothing Then
                    result = Path.GetDirectoryName(secondFile)
                    Return result
                End If
                Dim filepath As String = AllDimensions(ListIndex)?.DFileName
                If Not String.IsNullOrEmpty(filepath) Then
                    result = Path.GetDirectoryName(filepath)
                    Return result
                End If
                Dim workPath As String = Path.Combine(WorkingPath, "Output")
                If CanCreatePath(workPath) Then
                    result = workPath
                    Return result
                End If
            End If
            ' If every fallback fails, this returns whatever GetOutputPath produced, possibly
            ' Nothing.
            Return result

        Catch ex As Exception
            WriteErrorMessage(ex, True, "TargetFilePath", MessageBoxIcon.Hand)
        Finally
            ' The Finally block runs on every return and on errors, so the chosen folder, or the
            ' value reached before a failure, is always written into the active report's settings.
            SetReportOutputPath(result)
        End Try
        Return Nothing
    End Function

    'export.ascii.outputfile.path
    ' export..excel.outputfile.path
    Private Sub SetReportOutputPath(outputPath As String)
        Try
            ' Only the report matching the current export type is updated; the other report's path
            ' is left as it was.
            If AppSettings.Export = ExportType.ASCII Then
                If AsciiReport.OutputFile IsNot Nothing Then
                    AsciiReport.OutputFile.Path = outputPath
                End If
            ElseIf AppSettings.Export = ExportType.EXCEL AndAlso
                   ExcelReport.OutputFile IsNot Nothing Then
                ExcelReport.OutputFile.Path = outputPath
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, True, "SetReportOutputPath", MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Unterweg-Element in cPCDLRN / deuten
    ''' </summary>
    ''' <param name="pathFromConfig"></param>
    ''' <returns></returns>
    Private Function GetOutputPath(pathFromConfig As String) As String
        Try
            ' The start-parameter output path takes precedence. If() falls back to the configured
            ' path only when it is Nothing, so an empty start parameter still takes precedence and
            ' leads to a Nothing result.
            Dim temp As String = AppStartParameter.OutputPath
            temp = If(temp, pathFromConfig)

            If Not String.IsNullOrWhiteSpace(temp) Then
                ' Surrounding quotes are removed so that quoted paths test and combine correctly.
                temp = temp.Replace("""", "")
                If temp.IsDirectory AndAlso
                   CanCreatePath(temp) Then
                    Return temp
                Else
                    Dim comparison As StringComparison = StringComparison.InvariantCultureIgnoreCase
                    If PcdAssignments IsNot Nothing AndAlso PcdAssignments.Count > 0 Then
                        Dim founds As ClsAssignment() = PcdAssignments _
                            .Where(Function(x) x.Name.Equals(temp, comparison)) _
                            .ToArray()
                        If founds.Length > 0 Then
                            ' The last matching assignment wins, and doubled backslashes are
                            ' collapsed. For example, a Value of "C:\\Data\\Out" becomes
                            ' "C:\Data\Out". The result is not checked here; TargetFilePath's
                            ' CanCreatePath test checks it.
                            Return founds.Last().Value.Replace("\\", "\")
                        End If
                    End If
                    If PcdTraces IsNot Nothing AndAlso PcdTraces.Count > 0 Then
                        Dim trace = PcdTraces _
                            .Where(Function(x) x.Name.Equals(temp, comparison)) _
                            .FirstOrDefault
                        If trace IsNot Nothing Then
                            Return trace.Value.Replace("\\", "\")
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            WriteErrorMessage(ex, True, "GetOutputPath", MessageBoxIcon.Hand)
        End Try
        Return Nothing
    End Function

#End Region

End Module
