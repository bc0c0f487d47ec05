Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports System.Text.RegularExpressions

Module Mdl_Functions

#Region "Methods"

    ''' <summary>
    ''' Sets the DoubleBuffered property by reflection because it is protected on Control.
    ''' GetProperty on the runtime type finds the inherited property, so any control type works
    ''' here.
    ''' </summary>
    Public Sub DoubleBuffered(c As Control, Optional setting As Boolean = True)
        Dim aType = c.GetType()
        Dim pi = aType.GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
        pi.SetValue(c, setting, Nothing)
    End Sub

    ''' <summary>
    ''' Same reflection approach as DoubleBuffered, limited to a TableLayoutPanel; RecolorThemes
    ''' calls it for each panel it finds.
    ''' </summary>
    Public Sub DoubleBufferedTlp(tlp As TableLayoutPanel, Optional setting As Boolean = True)
        '//Double-buffer			--------------------------------------------------------------------------------
        Dim aType = tlp.GetType()
        Dim pi = aType.GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
        pi.SetValue(tlp, setting, Nothing)
    End Sub

    ''' <summary>
    ''' Widens the drop-down list so that the longest item text fits, but never below the combo's
    ''' own width.
    ''' </summary>
    Public Sub CbAutosizeDropDownWidth(cb As ComboBox)
        Dim maxWidth As Integer = 0

        Using grfx As Graphics = Graphics.FromHwnd(cb.Handle)
            ' GetItemText honours DisplayMember, so the text measured is the text shown. Max
            ' throws on an empty sequence, so the combo must hold at least one item.
            Dim items = From item In cb.Items.Cast(Of Object)()
                        Select cb.GetItemText(item)
            maxWidth = CInt(items.Max(Function(text) grfx.MeasureString(text, cb.Font).Width))
        End Using

        ' With more items than MaxDropDownItems the list shows a vertical scrollbar, and the extra
        ' 15 pixels leave room for it.
        If cb.Items.Count > cb.MaxDropDownItems Then
            maxWidth += 15
        End If

        cb.DropDownWidth = Math.Max(maxWidth, cb.Width)
    End Sub

    ''' <summary>
    ''' Shows the error (optionally prefixed with showDimension) and appends one line with time,
    ''' version and message to Debug_VelviLin.txt. Any failure while doing so falls back to a plain
    ''' message box.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub WriteErrorMessage(ex As Exception,
                                Optional ShowMsg As Boolean = True,
                                Optional showDimension As String = Nothing)
        ' Frame 0 is this method itself, so the fallback message boxes below carry this routine's
        ' own name as their title.
        Dim RoutineName As String = New StackTrace().GetFrame(0).GetMethod.Name

        Try
            ' The timestamp is built from Today and TimeOfDay separately, e.g. "05.03.2024
            ' 14:07:09" for the log line.
            Dim aDate As String = Format(Today, "dd.MM.yyyy").ToString & " " & Format(TimeOfDay, "HH:mm:ss").ToString
            ' An exception that was never thrown has no stack trace; ToString on it then fails,
            ' and the outer Catch shows only the plain message.
            Dim Fehlermeldung As String = ex.StackTrace.ToString
            If Fehlermeldung.Contains("\") Then
                Fehlermeldung = (" (" & Fehlermeldung.Remove(0, Fehlermeldung.LastIndexOf("\"c) + 1).ToString & ")").Replace(vbNewLine, "")
            ElseIf Fehlermeldung.Contains("\") = False Then
                Fehlermeldung = ""
            End If
            Dim ver As String = FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FilePrivatePart.ToString
            Dim vers As String = Application.ProductVersion & "." & ver
            Dim fnl As String = (ex.Message & Fehlermeldung).Replace(vbNewLine, "; ")

            ' The optional showDimension text goes on its own line above the message, so the user
            ' sees which characteristic failed.
            If showDimension IsNot Nothing Then fnl = showDimension & vbNewLine & fnl
            If ShowMsg = True Then
                ShowOnTop(fnl, Application.ProductName & " " & vers, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            ' Falls back to the startup folder when the working path no longer exists; the
            ' fallback is written back to WorkingPath for later calls.
            If Directory.Exists(WorkingPath) = False Then WorkingPath = Application.StartupPath
            Dim fiDebug As New FileInfo(Path.Combine(WorkingPath, "Debug_VelviLin.txt"))
            ' A new log file first receives a header line; the append below then adds one line per
            ' error.
            If fiDebug.Exists = False Then
                Using sw = New StreamWriter(fiDebug.FullName)
                    sw.Write("/// Debug for " & Application.ProductName & " ///" & vbNewLine)
                End Using
            End If
            Using sw = New StreamWriter(fiDebug.FullName, True)
                sw.WriteLine(aDate & "; " & "Version " & vers & "; " & fnl)
            End Using

        Catch unexcept As UnauthorizedAccessException
            ShowOnTop(ex.Message, RoutineName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch e As Exception
            ShowOnTop(ex.Message, RoutineName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shows an exception with the trimmed stack-trace location and, when onlyPath is True, the
    ''' folder of strFile. Unlike WriteErrorMessage it writes nothing to the log and has no Try, so
    ''' a failure inside propagates.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub ShowErrorMessage(ex As Exception,
                     strFile As String,
                     Optional onlyPath As Boolean = True)

        Dim Fehlermeldung As String = ex.StackTrace.ToString
        If Fehlermeldung.Contains("\") Then
            Fehlermeldung = (" (" & Fehlermeldung.Remove(0, Fehlermeldung.LastIndexOf("\"c) + 1).ToString & ")").Replace(vbNewLine, "")
        ElseIf Fehlermeldung.Contains("\") = False Then
            Fehlermeldung = ""
        End If
        Dim fnl As String = (ex.Message & Fehlermeldung).Replace(vbNewLine, "; ")
        If onlyPath = True Then fnl += vbNewLine & vbNewLine & Path.GetDirectoryName(strFile)
        ShowOnTop(fnl, FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Grows the array by one slot per call, copying all existing items each time; a Nothing array
    ''' becomes a one-item array. ByRef is needed because ReDim and Array.Resize replace the array
    ''' instance.
    ''' </summary>
    Public Sub AddItem(Of T)(ByRef arr() As T, item As T)
        If arr Is Nothing Then
            ReDim arr(0)
            arr(0) = item
            Return
        End If
        Array.Resize(arr, arr.Length + 1)
        arr(arr.Length - 1) = item
    End Sub

    <DebuggerStepThrough()>
    Public Function IsDirectory(ByVal sPath As String) As Boolean
        ' GetAttributes throws for a path that does not exist, so callers get an exception rather
        ' than False.
        Return (System.IO.File.GetAttributes(sPath) And System.IO.FileAttributes.Directory) = System.IO.FileAttributes.Directory
    End Function

    ''' <summary>
    ''' percent runs from 0 to 1 with 0.5 as the unchanged colour. Above 0.5 each channel blends
    ''' toward 255, e.g. R=100 at 0.75 gives 155*0.5+100 = 177.5, which CInt rounds to 178. Below
    ''' 0.5 it scales toward 0, e.g. R=100 at 0.25 gives 50. Alpha is kept; values outside 0..1 can
    ''' give channels outside 0..255, and FromArgb then throws.
    ''' </summary>
    Public Function ChangeColor(Col As Color, percent As Double) As Color
        Select Case percent
            Case = 0.5
                Return Col
            Case > 0.5
                Return Color.FromArgb(Col.A,
                                      CInt((255 - Col.R) * ((percent - 0.5) * 2) + Col.R),
                                      CInt((255 - Col.G) * ((percent - 0.5) * 2) + Col.G),
                                      CInt((255 - Col.B) * ((percent - 0.5) * 2) + Col.B))
            Case Else
                Return Color.FromArgb(Col.A,
                                      CInt(Col.R * percent * 2),
                                      CInt(Col.G * percent * 2),
                                      CInt(Col.B * percent * 2))
        End Select
    End Function

    ''' <summary>
    ''' Chooses a contrasting text colour for a background: DarkColor for bright inputs and
    ''' LightColor for dark ones, defaulting to black and white.
    ''' </summary>
    Public Function AdjustColor(ByVal ColorValue As Color,
                    Optional ByVal DarkColor As Color = Nothing,
                    Optional ByVal LightColor As Color = Nothing) _
                    As Color

        Try

            ' Color is a structure, so comparing with Nothing tests for the empty colour; an
            ' omitted argument therefore picks up the default.
            If DarkColor = Nothing Then DarkColor = Color.Black
            If LightColor = Nothing Then LightColor = Color.White

            Dim Red As Long
            Dim Green As Long
            Dim Blue As Long
            Dim c As Long

            ' The colour is packed into one number and split back into three bytes by integer
            ' division by 65536 and 256 before the weighting below.
            c = RGB(ColorValue.R, ColorValue.G, ColorValue.B)

            Red = c \ 65536
            c = c - CInt(Red * 65536.0)


            Green = c \ 256
            c = c - CInt(Green * 256)


            Blue = Int(c)

            ' Two of the bytes are weighted by 2 and 5 and the sum is tested against 1024. White
            ' gives 255 + 1275 + 510 = 2040, so it returns DarkColor; black gives 0, so it returns
            ' LightColor.
            Blue = Blue * 2
            Green = Green * 5
            If Blue + Green + Red > 1024 Then
                Return DarkColor
            Else
                Return LightColor
            End If

        Catch ex As Exception

            ' After a logged error the function ends without a Return, so the caller receives the
            ' default, empty Color.
            WriteErrorMessage(ex)

        End Try

    End Function

    ''' <summary>
    ''' Applies the light or dark theme to a panel and every control nested inside it, chosen by
    ''' AppSettings.General.ThemeLight.
    ''' </summary>
    Public Sub RecolorThemes(panel As Panel)

        If AppSettings.General.ThemeLight = True Then
            panel.BackColor = Color.White
        Else
            panel.BackColor = Color.FromArgb(19, 46, 53)
        End If

        ' ListControls yields every descendant at all depths, not only direct children, so nested
        ' panels are recoloured too.
        For Each ctr As Control In Mdl_Functions.ListControls(panel)

            If TypeOf ctr Is TableLayoutPanel Then
                Dim tlp As TableLayoutPanel = DirectCast(ctr, TableLayoutPanel)
                DoubleBufferedTlp(tlp)
            End If

            If AppSettings.General.ThemeLight = True Then
                ' Arrow colour is set in addition to the generic colours below, because
                ' CustomComboBox is neither a grid nor a PictureBox.
                If TypeOf ctr Is CustomComboBox Then
                    DirectCast(ctr, CustomComboBox).ArrowColor = Color.Black
                End If
                If TypeOf ctr Is DataGridView Then
                    Dim dgv As DataGridView = DirectCast(ctr, DataGridView)
                    Mdl_DataGrid.DgvFormat(dgv, Color.Black, Color.White, Color.White, Color.FromArgb(255, 240, 240, 240), Color.White, False)
                    Mdl_DataGrid.DoubleBuffered(dgv, True)
                    ' A grid's original row height in its parent table is stored in Tag once; a
                    ' Tag that Val already reads as a positive number is left alone, so repeated
                    ' theming keeps the first height.
                    Dim tlp = TryCast(ctr.Parent, TableLayoutPanel)
                    If tlp IsNot Nothing Then
                        If Val(ctr.Tag) > 0 = False Then ctr.Tag = tlp.RowStyles(tlp.GetRow(ctr)).Height
                    End If
                    AddHandler DirectCast(ctr, DataGridView).CellEnter, AddressOf Mdl_DataGrid.Dgv_CellEnter
                Else
                    ' PictureBoxes keep their own colours so that their images are not put on a
                    ' theme background.
                    If TypeOf ctr Is PictureBox = False Then
                        ctr.BackColor = Color.White
                        ctr.ForeColor = Color.Black
                    End If
                End If
            Else
                If TypeOf ctr Is CustomComboBox Then
                    DirectCast(ctr, CustomComboBox).ArrowColor = Color.White
                End If
                If TypeOf ctr Is DataGridView Then
                    Dim dgv As DataGridView = DirectCast(ctr, DataGridView)
                    Mdl_DataGrid.DgvFormat(dgv, Color.White, Color.FromArgb(19, 46, 53), Color.FromArgb(31, 56, 63), Color.FromArgb(63, 83, 90), Color.FromArgb(10, 50, 50), False)
                    Mdl_DataGrid.DoubleBuffered(dgv, True)
                    Dim tlp = TryCast(ctr.Parent, TableLayoutPanel)
                    If tlp IsNot Nothing Then
                        If Val(ctr.Tag) > 0 = False Then ctr.Tag = tlp.RowStyles(tlp.GetRow(ctr)).Height
                    End If
                    AddHandler DirectCast(ctr, DataGridView).CellEnter, AddressOf Mdl_DataGrid.Dgv_CellEnter
                Else
                    If TypeOf ctr Is PictureBox = False Then
                        ctr.BackColor = Color.FromArgb(19, 46, 53)
                        ctr.ForeColor = Color.White
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Colours the checkbox text by its state; ByRef is not needed to change properties because
    ''' CheckBox is a reference type.
    ''' </summary>
    Public Sub SetCheckBoxFormat(ByRef MyChb As CheckBox,
                                 CheckedColor As Color,
                                 UnCheckedColor As Color)

        '//Checking of selected checkbox        ----------------------------------------------------
        Try
            'Selektion lesen
            Select Case MyChb.Checked
                Case False                              'wie UnCheckedColor bestimmen
                    MyChb.ForeColor = UnCheckedColor
                Case True                               'wie CheckedColor bestimmen
                    MyChb.ForeColor = CheckedColor
            End Select

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Recurses into every child first and then appends the direct children, keeping only controls
    ''' whose runtime type is exactly T; subclasses of T are not matched.
    ''' </summary>
    Public Function GetAllControls(Of T)(container As Control) As IEnumerable(Of Control)
        Dim controls = container.Controls.Cast(Of Control)()

        Return controls.SelectMany(Function(ctl) GetAllControls(Of T)(ctl)).Concat(controls).Where(Function(ctl) ctl.[GetType]() Is GetType(T))
    End Function

    Public Function ListControls(control As Control) As IEnumerable(Of Control)
        Dim controls = control.Controls.Cast(Of Control)()

        ' Returns the direct children first, followed by each child's whole subtree in turn, so a
        ' control appears before its own descendants.
        Return controls.Concat(controls.SelectMany(AddressOf ListControls))
    End Function

    ''' <summary>
    ''' A height of 0 or less hides every control placed in that row, and any positive height shows
    ''' them again, so the row collapses together with its contents.
    ''' </summary>
    Public Sub ControlVisibility(tlp As TableLayoutPanel, iRow As Integer, rowHight As Single)

        tlp.RowStyles(iRow).Height = rowHight

        For Each ctl As Control In tlp.Controls
            If tlp.GetRow(ctl) = iRow Then ctl.Visible = rowHight > 0
        Next

    End Sub

    '//Change Enable / Disable					--------------------------------------------------------------------------------
    Public Sub ChangeCtrStatus(tlp As TableLayoutPanel)

        Try
            ' Flips each direct child individually, so controls that were disabled become enabled;
            ' nested controls follow only through their parent's Enabled state.
            For Each ctl As Control In tlp.Controls
                ctl.Enabled = Not ctl.Enabled
            Next
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    '//ToolStripMenuItem color change					    --------------------------------------------------------------------------------
    '      Item_MouseEnter, Item_MouseLeave
    Public Sub Item_MouseEnter(sender As Object, e As EventArgs)
        ' The cast throws if the handler is attached to anything other than a ToolStripMenuItem.
        Dim item As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        item.ForeColor = Color.Black
    End Sub

    Public Sub Item_MouseLeave(sender As Object, e As EventArgs)
        Dim item As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        item.ForeColor = Color.White
    End Sub

    '//Report Setting form | Format values			    --------------------------------------------------------------------------------
    '//Nur Digits für Zeilenangaben aktiv
    '      Digits = 48 bis 57, Backspace = [Chr(8)] be KeyPress-Event 
    Public Sub ReportRow_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Backspace (Chr(8)) always passes so the user can delete. Otherwise only digits, comma
        ' and minus get through, e.g. "3,5-7"; any other key is marked Handled and never reaches
        ' the text box.
        If e.KeyChar <> Chr(8) Then
            If e.KeyChar <> "," AndAlso e.KeyChar <> "-" AndAlso (e.KeyChar < "0" OrElse e.KeyChar > "9") Then
                e.Handled = True
            End If
        End If
    End Sub

    Public Sub ReportRowA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If e.KeyChar <> Chr(8) Then
            ' Same filter as ReportRow_KeyPress with "*" allowed in addition.
            If e.KeyChar <> "*" AndAlso e.KeyChar <> "," AndAlso e.KeyChar <> "-" AndAlso (e.KeyChar < "0" OrElse e.KeyChar > "9") Then
                e.Handled = True
            End If
        End If
    End Sub

    '//Nur Spalten und Digits für Zeilenangaben aktiv
    '      Digits = 48 bis 57, Backspace = [Chr(8)], Buchstaben 65 bis 90 be KeyPress-Event 
    Public Sub ReportColumn_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim FormatString As String = "abcdefghijklmnopqrstuvwxyz,-"

        ' Allows a–z in either case, comma, minus and any character Char.IsDigit accepts; letters
        ' are then uppercased, so "a" is entered as "A".
        If Not e.KeyChar = Chr(8) Then
            If FormatString.Contains(e.KeyChar.ToString.ToLower) = False AndAlso
           Char.IsDigit(e.KeyChar) = False Then
                e.Handled = True
            End If
            ' The uppercase step runs even for a rejected letter such as "ä"; it stays blocked
            ' because Handled is already True.
            If Char.IsLetter(e.KeyChar) Then
                e.KeyChar = Char.ToUpper(e.KeyChar)
            End If
        End If
    End Sub

    Public Sub ReportColumnA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Same as ReportColumn_KeyPress with "*" added to the allowed characters.
        Dim FormatString As String = "abcdefghijklmnopqrstuvwxyz,-*"

        If Not e.KeyChar = Chr(8) Then
            If FormatString.Contains(e.KeyChar.ToString.ToLower) = False AndAlso
           Char.IsDigit(e.KeyChar) = False Then
                e.Handled = True
            End If
            If Char.IsLetter(e.KeyChar) Then
                e.KeyChar = Char.ToUpper(e.KeyChar)
            End If
        End If
    End Sub

    Public Sub OnlyDigits_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If Not e.KeyChar = Chr(8) Then
            ' Asc gives the code in the current ANSI code page; only 48 to 57 ("0" to "9") pass.
            ' The 8 case is never reached here because backspace is excluded one level up.
            Select Case Asc(e.KeyChar)
                Case 8, 48 To 57
                Case Else
                    e.Handled = True
            End Select
        End If
    End Sub

    Public Sub Words_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        '//Only Letters      ----------------------------------------------------------------------------------------
        If Not e.KeyChar = Chr(8) Then
            ' Nothing is blocked here; letters are only converted to uppercase and all other keys
            ' pass unchanged.
            If Char.IsLetter(e.KeyChar) Then e.KeyChar = Char.ToUpper(e.KeyChar)
        End If
    End Sub

    '//Get a ReportName			                        --------------------------------------------------------------------------------
    Public Function AsciiFileName(tlp As TableLayoutPanel) As String

        ' Builds the full path of the next ASCII report file, or returns Nothing when the folder
        ' cannot be created or any step throws.
        Try
            Dim aValue As String = String.Empty
            Dim gFileName As String = String.Empty
            Dim gPath As String = String.Empty

            With AsciiReport
                Dim gSep As String = .OutputFile.Separator
                Dim gExten As String = .OutputFile.FileExtension

                Dim MyPath As String
                ' Folder precedence: an explicit AsciiOutputFolder, then the configured output
                ' path if it exists, then the last used folder from user settings.
                If AsciiOutputFolder IsNot Nothing Then
                    MyPath = AsciiOutputFolder
                ElseIf Directory.Exists(AsciiReport.OutputFile.Path) = True Then
                    MyPath = AsciiReport.OutputFile.Path
                Else
                    MyPath = My.Settings.LastPathAscii
                End If

                ' The placeholder "..." or an empty value falls back to the folder of the current
                ' dimension's source file, or to WorkingPath when that file name is empty.
                If MyPath = "..." OrElse MyPath = "" Then
                    If Not String.IsNullOrEmpty(myDimensions(ListIndex)?.DFileName) Then
                        gPath = Path.GetDirectoryName(myDimensions(ListIndex).DFileName)
                    Else
                        gPath = WorkingPath
                    End If
                Else
                    gPath = MyPath
                End If

                If CanCreatePath(gPath) = False Then Return Nothing

                With .OutputFile
                    ' Blank entries are removed, so NamePart's index counts only the non-blank
                    ' captions; their order decides which name part each caption maps to.
                    Dim lstLang As List(Of String) = SetAscOutputFileNameCb()
                    Dim lstName As List(Of String) = lstLang.Where(Function(t) Not String.IsNullOrWhiteSpace(t)).ToList
                    ' Five slots, one per possible name part. A Name list with more than five
                    ' entries overflows the slots, throws, and makes the whole function return
                    ' Nothing.
                    Dim myName As New List(Of String) From {"", "", "", "", ""}
                    If .Name IsNot Nothing Then
                        For k = 0 To .Name.Count - 1
                            myName(k) = NamePart(.Name(k), lstName)
                        Next
                    End If

                    With AsciiReport.OutputFile
                        ' The "_" default is only used for the counter and its lookup in FileCount.
                        ' The name parts themselves are joined with .Separator.
                        If gSep = String.Empty Then gSep = "_"
                        If gExten = String.Empty Then gExten = ".csv"

                        ' The last non-empty slot decides how many slots are joined, and empty
                        ' slots before it stay in, e.g. {"Part","","Rev","",""} with "-" gives
                        ' "Part--Rev". All slots empty gives the Nameless text.
                        Select Case True
                            Case myName(4) <> ""
                                gFileName = String.Join(.Separator, {myName(0), myName(1), myName(2), myName(3), myName(4)})
                            Case myName(3) <> ""
                                gFileName = String.Join(.Separator, {myName(0), myName(1), myName(2), myName(3)})
                            Case myName(2) <> ""
                                gFileName = String.Join(.Separator, {myName(0), myName(1), myName(2)})
                            Case myName(1) <> ""
                                gFileName = String.Join(.Separator, {myName(0), myName(1)})
                            Case myName(0) <> ""
                                gFileName = String.Join(.Separator, {myName(0)})
                            Case Else
                                gFileName = Nameless
                        End Select

                        ' Example: name "Bracket_123", separator "_", extension ".csv", with
                        ' "Bracket_123_0002.csv" already in the folder: the counter gives "0003"
                        ' and the name becomes "Bracket_123_0003".
                        If .UseCounter = True Then gFileName = String.Join(gSep, {gFileName, FileCount(gPath, gFileName, gSep, gExten)})

                        ' Cleaning runs after the counter is added, so characters such as ":"
                        ' coming from a date or time part become "_" in the final file name.
                        gFileName = CleanFilename(gFileName)
                        aValue = IO.Path.Combine(gPath, gFileName & gExten)
                    End With

                End With
            End With
            Return aValue
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try

    End Function

    ''' <summary>
    ''' Maps a name-part caption to its value by its position in lstLang: 0 description, 1 part
    ''' number, 2 amendment, 3 today's date, 4 the current time. A caption not found leaves iString
    ''' at lstLang.Count, no case matches, and the result is "".
    ''' </summary>
    Public Function NamePart(searchPart As String,
                             lstLang As List(Of String)) As String
        Try
            NamePart = ""

            If myDimensions IsNot Nothing Then
                Dim iString As Integer
                For iString = 0 To lstLang.Count - 1
                    If lstLang(iString) = searchPart Then Exit For
                Next
                Dim dtiFrench As CultureInfo = CultureInfo.CreateSpecificCulture(UICulture) 'German / "fr-FR"
                Dim d As DateTime = DateTime.Now
                Select Case iString
                    Case 0
                        Return myDimensions(ListIndex).DPartDescript
                    Case 1
                        Return myDimensions(ListIndex).DPartNumber
                    Case 2
                        Return myDimensions(ListIndex).DPartAmendment
                    Case 3
                        ' The date uses GetDate, so its format follows
                        ' AppSettings.General.DateFormat.
                        Return GetDate(d)
                    Case 4
                        Dim upCurrentCultureInfo As String = Now.ToString(CultureInfo.InvariantCulture.DateTimeFormat.LongTimePattern)
                        Return d.ToString(upCurrentCultureInfo).Trim
                End Select
            End If

        Catch ex As Exception
            WriteErrorMessage(ex)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the next free four-digit counter for files named fileName + sep + number in
    ''' filePath, or "" after a logged error.
    ''' </summary>
    Public Function FileCount(filePath As String,
                             fileName As String,
                             sep As String,
                             fileExten As String) As String
        Try
            Dim count As Integer = 0
            Dim number As Integer = 0
            Dim fName As String
            Dim skey As String = "*" & fileExten & "*"

            ' The extension check only decides whether the folder is scanned at all; the scan
            ' below then looks at every file, whatever its extension.
            If Directory.GetFileSystemEntries(filePath, skey).Length > 0 Then
                For Each foundFile As String In Directory.GetFiles(filePath)
                    fName = Path.GetFileNameWithoutExtension(foundFile)
                    If fName.Contains(sep) Then
                        If fName.Substring(0, fName.LastIndexOf(sep)) = fileName Then
                            ' The counter is taken as the text after the last sep, e.g.
                            ' "Part_0003" gives 3 and the result "0004". number keeps the highest
                            ' value of all matching files.
                            Dim n As Integer
                            If Integer.TryParse(fName.Substring(fName.LastIndexOf(sep) + sep.Length), n) Then
                                number = Math.Max(number, n)
                            End If
                        End If
                    End If
                Next
            End If

            ' No matching file gives "0001"; counters above 9999 simply get more digits.
            Return (number + 1).ToString("D4")
        Catch ex As Exception
            WriteErrorMessage(ex)
            Return ""
        End Try

    End Function

#End Region

#Region "All Dimension"

#Region "CalcValues"

    ''' <summary>
    ''' Raises the shared ResultColorIndex for the characteristic at index Cnt of the current
    ''' dimension set. It only moves upward: at 3 nothing changes, and at 2 only an OOT can raise it
    ''' further.
    ''' </summary>
    Public Sub CalcValues(Cnt As Integer, WarnLim As Double)
        Try
            ' A non-positive warning limit means 100 percent of the tolerance.
            If WarnLim <= 0 Then WarnLim = 100
            '0 = ok
            '1 = ==
            '2 = CRIT
            '3 = OOT

            If ResultColorIndex = 3 Then Return
            '//Wenn Zeichen "DF:" für BONUS
            If myDimensions(ListIndex).ca.Count > 0 Then
                ' Characteristics whose axis letter starts with "DF" are skipped entirely; the
                ' length check prevents Substring from throwing on a one-letter value.
                If myDimensions(ListIndex).ca(Cnt).AxLetter IsNot Nothing Then
                    If myDimensions(ListIndex).ca(Cnt).AxLetter.Length > 1 Then
                        If myDimensions(ListIndex).ca(Cnt).AxLetter.Substring(0, 2) = "DF" Then Return
                    End If
                End If

                With myDimensions(ListIndex).ca(Cnt)

                    Select Case .OOT
                        Case = 0
                            If ResultColorIndex <> 2 Then
                                ' With zero tolerance no percentage can be computed, so such
                                ' characteristics never turn critical here.
                                Dim Tol As Double = .UTOL - .LTOL
                                If Tol <> 0 Then 'TOLERANCE <> 0
                                    Dim aTemp As Double

                                    Select Case .DimType
                                        Case "POSITION",
                                             "SYMMETRY",
                                             "COAXIALITY",
                                             "CONCENTRICITY",
                                             "CYLINDRICITY",
                                             "PERPENDICULARITY",
                                             "ANGULARITY",
                                             "PARALLELISM",
                                             "FLATNESS",
                                             "FLATNESS_LOCATION",
                                             "TRUE_FLATNESS_LOCATION",
                                             "CIRCULARITY",
                                             "TRUE_DIAM_LOCATION",
                                             "PROFILE_LINE",
                                             "PROFILE_SURFACE",
                                             "ROUNDNESS",
                                             "ROUNDNESS_LOCATION",
                                             "TRUE_ROUNDNESS_LOCATION",
                                             "STRAIGHTNESS",
                                             "STRAIGHTNESS_LOCATION",
                                             "TRUE_STRAIGHTNESS_LOCATION",
                                             "RUNOUT",
                                             "TOTAL_RUNOUT",
                                             "CIRCULAR_RUNOUT"
                                            ' Geometric types compare the absolute deviation with
                                            ' the tolerance plus bonus, e.g. DEV 0.2, UTOL 0.2,
                                            ' LTOL 0, BONUS 0.05 gives 0.2*100/0.25 = 80 percent.
                                            aTemp = (Math.Abs(.DEV) * 100 / (Tol + .BONUS))
                                        Case Else
                                            ' Other types double the ratio, treating DEV as a
                                            ' distance from the middle of the band, e.g. UTOL 0.1,
                                            ' LTOL -0.1, DEV 0.08 gives 0.08*100/0.2*2 = 80
                                            ' percent; with WarnLim 75 that marks it critical.
                                            aTemp = (Math.Abs(.DEV) * 100 / Tol) * 2
                                    End Select

                                    If aTemp > WarnLim Then ResultColorIndex = 2
                                End If
                            End If
                        Case Else
                            ' Any non-zero OOT value counts as out of tolerance.
                            ResultColorIndex = 3
                    End Select
                End With
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Classifies one characteristic, stores the code in its Quantity and increments the matching
    ''' DimResult counter, so each characteristic must be evaluated only once per run. Skipped
    ''' characteristics get 4 in addition to the codes listed below; after an error the result is 0.
    ''' </summary>
    Public Function GetQuantity(cnt As Integer, WarnLim As Double) As Integer

        Try
            If WarnLim <= 0 Then WarnLim = 100

            '//fct returns:  0 = STANDBY
            '                1 = OK
            '                2 = CRIT
            '                3 = OOT
            Dim cDim As ClsCharacteristics = myDimensions(ListIndex).ca(cnt)

            Select Case cDim.Skipped
                Case True
                    cDim.Quantity = 4
                    DimResult.Inv += 1
                    Return cDim.Quantity
                Case Else
                    '.Skipped = False => check Quantity
                    Select Case cDim.OOT
                        Case = 0
                            '//Normal Value and Bonus Value
                            Dim Tol As Double = cDim.UTOL - cDim.LTOL
                            ' Bar is the middle of the tolerance band, NOM + (UTOL + LTOL) / 2, so
                            ' asymmetric tolerances are measured from their centre.
                            Dim Bar As Double = (cDim.NOM + cDim.UTOL + cDim.NOM + cDim.LTOL) / 2
                            Dim DIFF As Double = cDim.MEAS - Bar

                            Dim aTemp As Double

                            Select Case Tol
                                ' A zero-width tolerance is always rated OK.
                                Case = 0
                                    cDim.Quantity = 1
                                    DimResult.Ok += 1
                                Case <> 0
                                    Select Case cDim.DimType
                                        Case "POSITION",
                                             "SYMMETRY",
                                             "COAXIALITY",
                                             "CONCENTRICITY",
                                             "CYLINDRICITY",
                                             "PERPENDICULARITY",
                                             "ANGULARITY",
                                             "PARALLELISM",
                                             "FLATNESS",
                                             "FLATNESS_LOCATION",
                                             "TRUE_FLATNESS_LOCATION",
                                             "CIRCULARITY",
                                             "TRUE_DIAM_LOCATION",
                                             "PROFILE_LINE",
                                             "PROFILE_SURFACE",
                                             "ROUNDNESS",
                                             "ROUNDNESS_LOCATION",
                                             "TRUE_ROUNDNESS_LOCATION",
                                             "STRAIGHTNESS",
                                             "STRAIGHTNESS_LOCATION",
                                             "TRUE_STRAIGHTNESS_LOCATION",
                                             "RUNOUT",
                                             "TOTAL_RUNOUT",
                                             "CIRCULAR_RUNOUT"
                                            aTemp = (Math.Abs(cDim.DEV) * 100 / (Tol + cDim.BONUS))
                                        Case Else
                                            ' Non-geometric types measure from the band centre,
                                            ' e.g. NOM 10, UTOL 0.2, LTOL -0.1, MEAS 10.14: Bar
                                            ' 10.05, DIFF 0.09, Tol 0.3, giving 0.09*100/0.3*2 =
                                            ' 60 percent, OK under the default limit of 100.
                                            aTemp = (Math.Abs(DIFF) * 100 / Tol) * 2
                                    End Select
                                    If aTemp > WarnLim Then
                                        cDim.Quantity = 2
                                        DimResult.Crit += 1
                                    Else
                                        cDim.Quantity = 1
                                        DimResult.Ok += 1
                                    End If
                            End Select
                        Case Else
                            cDim.Quantity = 3
                            DimResult.Bad += 1
                    End Select
                    Return cDim.Quantity
            End Select

        Catch ex As Exception
            WriteErrorMessage(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Q-Das"

    ''' <summary>
    ''' Takes the text after the last space as the code, so both "K2009 101" and "101" give
    ''' "FLATNESS". The code is padded with spaces only to match the Case strings. Unknown codes
    ''' return "".
    ''' </summary>
    Public Function QdasK2009(sString As String) As String

        Dim id As String = " " & sString.Substring(sString.LastIndexOf(" ") + 1).Trim & " "

        Select Case id
            Case " 100 " : Return "STRAIGHTNESS" 'Geradheit
            Case " 101 " : Return "FLATNESS" 'Ebenheit
            Case " 102 " : Return "CIRCULARITY" 'Rundheit
            Case " 103 " : Return "CYLINDRICITY" 'Zylinderform
            Case " 104 " : Return "PROFILE_LINE" 'Linienform
            Case " 105 " : Return "PROFILE_SURFACE" 'Flächenform
            Case " 106 " : Return "ANGULARITY" 'Winkligkeit
            Case " 107 " : Return "PERPENDICULARITY" 'Rechtwinkligkeit
            Case " 108 " : Return "PARALLELISM" 'Parallelität
            Case " 109 " : Return "POSITION" 'Position
            Case " 110 " : Return "CONCENTRICITY" 'Konzentrizität/Koaxialität
            Case " 111 " : Return "SYMMETRY" 'Symmetrie
            Case " 112 " : Return "CIRCULAR_RUNOUT" 'Rundlauf
            Case " 113 " : Return "TOTAL_RUNOUT" 'Gesamtlauf
            Case " 117 " : Return "LOCATION" 'Lagewert
            Case " 120 " : Return "X_LOCATION" 'X-Lagewert
            Case " 121 " : Return "Y_LOCATION" 'Y-Lagewert
            Case " 122 " : Return "Z_LOCATION" 'Z-Lagewert
            Case " 200 " : Return "DISTANCE" 'Abstand
            Case " 201 " : Return "R_LOCATION" 'Radius
            Case " 202 " : Return "D_LOCATION" 'Durchmesser
            Case " 203 " : Return "ANGLE" 'Winkel
            Case " 206 " : Return "A_LOCATION" 'Auf Lage bezogen
            Case " 230 " : Return "THICKNESS_GAGE" 'Dickenmeßgerät
            Case " 250 " : Return "TEMPERATURE" 'Temperatur
            Case " 251 " : Return "TEMPERATURE" 'Temperatur
            Case " 663 " : Return "COAXIALITY" 'Koaxialität / Drehsymmetrie

            Case Else
                Return ""
        End Select
    End Function


    Public Function QuindosK2009(sString As String) As String

        ' Unlike QdasK2009 the whole trimmed string must be the code, so "K2009 101" returns "".
        Dim id As String = sString.Trim

        Select Case id
            Case "0" : Return "FORM" 'Form
            Case "100" : Return "STRTNS" 'Geradheit
            Case "101" : Return "FLATNS" 'Ebenheit
            Case "102" : Return "RNDNES" 'Rundheit
            Case "103" : Return "CYLFRM" 'Zylinderform
            Case "106" : Return "ANGRTY" 'Winkligkeit
            Case "107" : Return "SQRNES" 'Rechtwinkligkeit
            Case "108" : Return "PARALL" 'Parallelität
            Case "109" : Return "POSITN" 'Position
            Case "110" : Return "CONCENTRICITY" 'Konzentrizität/Koaxialität
            Case "111" : Return "SYMTRY" 'Symmetrie
            Case "112" : Return "RADRUN" 'Rundlauf
            Case "113" : Return "RADRUN_T" 'Gesamtlauf
            Case "118" : Return "AXIRUN" 'Planlauf
            Case "120" : Return "X" 'X-Koordinate
            Case "121" : Return "Y" 'Y-Koordinate
            Case "122" : Return "Z" 'Z-Koordinate
            Case "150" : Return "Rz" 'arithm. gemittelte Rauhtiefe
            Case "151" : Return "Rt" 'Rauhtiefe
            Case "152" : Return "Ra" 'arithm. Rauhwert
            Case "154" : Return "Rk" 'Kernrauhtiefe
            Case "155" : Return "Rpk" 'reduzierte Spitzenhöhe
            Case "156" : Return "Rvk" 'reduzierte Riefenhöhe
            Case "158" : Return "Rmax" 'max. Rauhtiefe
            Case "161" : Return "Mr1" 'Abbott-Tragkraftkurve, oberer Knickpunkt
            Case "162" : Return "Mr2" 'Abbott-Tragkraftkurve, unterer Knickpunkt
            Case "200" : Return "DISTANCE" 'Abstand
            Case "201" : Return "RA" 'Radius
            Case "202" : Return "DM" 'Durchmesser
            Case "203" : Return "ANGLE" 'Winkel
            Case "206" : Return "CONANG" 'konvexer/konkaver Winkel
            Case "250" : Return "TEMP" 'Temperatur
            Case "251" : Return "TEMPERATURE" 'Temperatur
            Case "541" : Return "FORM" 'Oberflächenform
            Case "602" : Return "fu" 'Profil einer gegebenen Linie
            Case "604" : Return "Fp" 'Richtung
            Case "606" : Return "Rp" 'Formmodul Punkt-zu-Punkt
            Case "621" : Return "ffb" 'Profil einer Fläche
            Case "631" : Return "ffa" 'Ausschnitt
            Case "632" : Return "fHa" 'modifiziertes Mantellinienmodul
            Case "641" : Return "Ca" 'kreisförmig
            Case "642" : Return "Cb" 'kegelförmig
            Case "651" : Return "fHb" 'Mantelformmodul
            Case "660" : Return "Fr" 'radial
            Case "663" : Return "COAXTY" 'Koaxialität / Drehsymmetrie
            Case "800" : Return "T" 'Temperatur

            Case Else
                Return ""
        End Select
    End Function

#End Region

#Region "Symbols"

    ''' <summary>
    ''' Returns a short symbol code for a characteristic. For the "QDAS" and "QUINDOS" sources
    ''' strDim is the numeric code; for "PCD" it is the type name. Unknown codes give a double-quote
    ''' character for the first two sources and "" for "PCD"; any other source gives "".
    ''' </summary>
    Public Function GetSymbol(strDim As String) As String

        Select Case ImportFrom.ToUpper
            Case "QDAS", "QUINDOS"
                Select Case strDim
                    Case "100" : Return "u" 'Geradheit
                    Case "101" : Return "c" 'Ebenheit
                    Case "102" : Return "e" 'Rundheit
                    Case "103" : Return "g" 'Zylinderform
                    Case "104" : Return "k" 'Linienform
                    Case "105" : Return "d" 'Flächenform
                    Case "106" : Return "a" 'Winkligkeit
                    Case "107" : Return "b" 'Rechtwinkligkeit
                    Case "108" : Return "f" 'Parallelität
                    Case "109" : Return "j" 'Position
                    Case "110" : Return "r" 'Konzentrizität/Koaxialität
                    Case "111" : Return "i" 'Symmetrie
                    Case "112" : Return "h" 'Rundlauf
                    Case "113" : Return "h" 'Gesamtlauf
                    Case "118" : Return "h" 'Planlauf

                    Case "117" : Return """"  'Lagewert --> kein Symbol in Q-DAS
                    Case "120" : Return """"  'X-Lagewert
                    Case "121" : Return """"  'Y-Lagewert
                    Case "122" : Return """"  'Z-Lagewert
                    Case "200" : Return "#"   'Abstand --> #
                    Case "201" : Return """"  'Radius
                    Case "202" : Return """"  'Durchmesser
                    Case "203" : Return "$"   'Winkel
                    Case "206" : Return "$"   'Auf Lage bezogen

                    Case "230" : Return "x" 'Dickenmeßgerät
                    Case "250" : Return "T" 'Temperatur
                    Case "251" : Return "T" 'Temperatur
                    Case "663" : Return "%" 'Koaxialität / Drehsymmetrie
                    Case Else
                        Return """"
                End Select
            Case "PCD"
                Select Case strDim
                    Case "X_LOCATION" : Return """"
                    Case "Y_LOCATION" : Return """"
                    Case "Z_LOCATION" : Return """"
                    Case "H_LOCATION" : Return """"
                    Case "L_LOCATION" : Return """"
                    Case "PA_LOCATION" : Return """"
                    Case "PD_LOCATION" : Return """"
                    Case "PR_LOCATION" : Return """"
                    Case "R_LOCATION" : Return """"
                    Case "RS_LOCATION" : Return """"
                    Case "RT_LOCATION" : Return """"
                    Case "S_LOCATION" : Return """"
                    Case "T_LOCATION" : Return """"
                    Case "V_LOCATION" : Return """"
                    Case "2D_ANGLE" : Return "2D $"
                    Case "2D_DISTANCE" : Return "2D #"
                    Case "3D_ANGLE" : Return "3D $"
                    Case "3D_DISTANCE" : Return "3D #"
                    Case "ANGULARITY" : Return "a"
                    Case "PERPENDICULARITY" : Return "b"
                    Case "FLATNESS" : Return "c"
                    Case "FLATNESS_LOCATION" : Return "c"
                    Case "TRUE_FLATNESS_LOCATION" : Return "c"
                    Case "PROFILE_SURFACE" : Return "d"
                    Case "PROFILE" : Return "d"
                    Case "TRUE_ROUNDNESS_LOCATION" : Return "e"
                    Case "ROUNDNESS" : Return "e"
                    Case "ROUNDNESS_LOCATION" : Return "e"
                    Case "CIRCULARITY" : Return "e"
                    Case "PARALLELISM" : Return "f"
                    Case "CYLINDRICITY" : Return "g"
                    Case "RUNOUT" : Return "h"
                    Case "CIRCULAR_RUNOUT" : Return "h"
                    Case "SYMMETRY" : Return "i"
                    Case "TRUE_DIAM_LOCATION", "POSITION" : Return "j"
                    Case "TRUE_D1_LOCATION" : Return "n"
                    Case "TRUE_D2_LOCATION" : Return "n"
                    Case "TRUE_D3_LOCATION" : Return "n"
                    Case "TRUE_DF_LOCATION" : Return "n"
                    Case "TRUE_DD_LOCATION" : Return """"
                    Case "TRUE_LD_LOCATION" : Return """"
                    Case "TRUE_LF_LOCATION" : Return """"
                    Case "TRUE_PA_LOCATION" : Return """"
                    Case "TRUE_PR_LOCATION" : Return """"
                    Case "TRUE_WD_LOCATION" : Return """"
                    Case "TRUE_WF_LOCATION" : Return """"
                    Case "TRUE_X_LOCATION" : Return """"
                    Case "TRUE_Y_LOCATION" : Return """"
                    Case "TRUE_Z_LOCATION" : Return """"
                    Case "PROFILE_LINE" : Return "k"
                    Case "D_LOCATION" : Return "n"
                    Case "CONCENTRICITY" : Return "r"
                    Case "TOTAL_RUNOUT" : Return "t"
                    Case "STRAIGHTNESS" : Return "u"
                    Case "STRAIGHTNESS_LOCATION" : Return "u"
                    Case "TRUE_STRAIGHTNESS_LOCATION" : Return "u"
                    Case "A_LOCATION" : Return "$"
                    Case "KEYIN" : Return "&"
                    Case "READ_TEMPERATURE" : Return "T"
                    Case "X_TEMPERATURE" : Return "T"
                    Case "Y_TEMPERATURE" : Return "T"
                    Case "Z_TEMPERATURE" : Return "T"
                    Case "PART_TEMPERATURE" : Return "T"
                    Case "COAXIALITY" : Return "%"
                    Case "THICKNESS_GAGE" : Return "x"
                    Case "DISTANCE_GAGE" : Return "#"
                    Case "SIZE" : Return "S"
                    Case Else
                        Return ""
                End Select
            Case Else
                Return ""
        End Select
    End Function

#End Region

#Region "Functions"

#Region "Check"

    ''' <summary>
    ''' Builds a display ID from the fields named in kList, joined with
    ''' AppSettings.General.IdSeparator, e.g. {"K2001","K2002"} with "12" and "Dia" and separator
    ''' "_" gives "12_Dia".
    ''' </summary>
    Public Function IdFrom(item As ClsCharacteristics, kList As List(Of String)) As String
        Try
            Dim iderName As New List(Of String)
            For Each kstring In kList
                Select Case kstring
                    Case "K2001" : iderName.Add(item.KField.K2001)
                    Case "K2002" : iderName.Add(item.KField.K2002)
                    Case "K2003" : iderName.Add(item.KField.K2003)
                    Case Else
                        ' Other keys are looked up in the current file's traces by the part of the
                        ' trace name before "/", compared case-insensitively, and the trace value
                        ' at position DimNumber - 1 is taken.
                        Dim lst = FileTraces(ListIndex).Select(Function(x, i) New With {.name = x.Name_, .value = x.Value_}).Where(Function(y) y.name.ToUpper.Split("/"c)(0) = kstring.ToUpper).ToList
                        If lst.Count > 0 Then iderName.Add(lst(item.DimNumber - 1).value)
                End Select
            Next
            If iderName.Count > 0 Then Return String.Join(AppSettings.General.IdSeparator, iderName)
        Catch
        End Try
        ' Fallback when nothing was collected: the first non-empty of K2001, K2002 and K2003,
        ' otherwise Nothing.
        If Not String.IsNullOrEmpty(item.KField.K2001) Then
            Return item.KField.K2001
        ElseIf Not String.IsNullOrEmpty(item.KField.K2002) Then
            Return item.KField.K2002
        ElseIf Not String.IsNullOrEmpty(item.KField.K2003) Then
            Return item.KField.K2003
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills DisplayID for every characteristic of the current dimension set, using the rules of
    ''' the active import source; any other ImportFrom value leaves the IDs unchanged.
    ''' </summary>
    Public Sub GetDisplayId()
        Try
            If myDimensions IsNot Nothing Then
                If myDimensions(ListIndex).ca.Count > 0 Then
                    Select Case ImportFrom.ToUpper
                        Case "QDAS"
                            Dim iderStrings = AppSettings.General.QdasIdFrom.Where(Function(x) Not String.IsNullOrEmpty(x)).ToList
                            For Each item In myDimensions(ListIndex).ca
                                item.DisplayID = Mdl_Functions.IdFrom(item, iderStrings)
                                ' Only the "QDAS" branch also sets FullID.
                                item.FullID = item.DisplayID
                            Next
                        Case "PCD", "QUINDOS"
                            For Each item In myDimensions(ListIndex).ca
                                Select Case AppSettings.General.UseAxisLetter
                                    Case True
                                        Select Case AppSettings.General.AxLetterExtended
                                            Case True
                                                If item.AxLetterEx IsNot Nothing Then
                                                    ' ID and axis letter are joined with ".", e.g.
                                                    ' "LOC1" and "X" give "LOC1.X"; String.Join treats a
                                                    ' Nothing axis letter as empty, giving "LOC1.".
                                                    item.DisplayID = String.Join(".", {item.ID, item.AxLetterEx})
                                                Else
                                                    item.DisplayID = String.Join(".", {item.ID, item.AxLetter})
                                                End If
                                            Case False
                                                item.DisplayID = String.Join(".", {item.ID, item.AxLetter})
                                        End Select
                                    Case Else
                                        item.DisplayID = item.ID
                                End Select
                            Next
                    End Select
                End If
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the folder when it is missing and reports whether it exists afterwards. Errors are
    ''' shown to the user and turn into False; the path itself is not appended to the message
    ''' because onlyPath is False.
    ''' </summary>
    Public Function CanCreatePath(sPath As String) As Boolean
        'Verzeichnisse vorhanden, wenn nicht > erstellen
        '//die output.dir
        Try
            If Directory.Exists(sPath) = False Then Directory.CreateDirectory(sPath)
            Return Directory.Exists(sPath)
        Catch unexcept As UnauthorizedAccessException
            ShowErrorMessage(unexcept, sPath, False)
            Return False
        Catch e As Exception
            ShowOnTop(e.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The target folder is created first. The write check itself is delegated to UserAccessRights,
    ''' which is given WorkingPath and the file; any failure returns False.
    ''' </summary>
    Public Function CanWriteFile(sFile As String) As Boolean
        Try
            '//proofing the permission to write in the folder
            If CanCreatePath(Path.GetDirectoryName(sFile)) Then
                Dim ua = New Engine.UserAccessRights(WorkingPath)
                Return ua.DirectoryPermissionsExist(WorkingPath, sFile, "FileWrite")
            End If
        Catch e As Exception
            ShowOnTop(e.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Checks the ACL of the file if it exists, otherwise of its parent folder, for rules that
    ''' grant or deny write access to the current user.
    ''' </summary>
    Public Function HasWritePermission(FilePath As String) As Boolean
        Try
            Dim fileSecurity As FileSystemSecurity
            If File.Exists(FilePath) Then
                fileSecurity = File.GetAccessControl(FilePath)
            Else
                fileSecurity = Directory.GetAccessControl(Path.GetDirectoryName(FilePath))
            End If

            ' Explicit and inherited rules are both read; identities that cannot be translated to
            ' an account name remain SID strings.
            Dim rules As AuthorizationRuleCollection = fileSecurity.GetAccessRules(True, True, GetType(NTAccount))
            Dim currentUser As New WindowsPrincipal(WindowsIdentity.GetCurrent())
            Dim writeAllow As Boolean = False

            For Each rule As FileSystemAccessRule In rules
                ' Rules without any write bit are ignored.
                If (rule.FileSystemRights And FileSystemRights.Write) = 0 Then
                    Continue For
                End If

                ' SID strings starting with "S-1-" are tested as SIDs, all other identities by
                ' account name, so untranslated groups still match the current user's memberships.
                If rule.IdentityReference.Value.StartsWith("S-1-") Then
                    Dim sid As New SecurityIdentifier(rule.IdentityReference.Value)
                    If Not currentUser.IsInRole(sid) Then
                        Continue For
                    End If
                Else
                    If Not currentUser.IsInRole(rule.IdentityReference.Value) Then
                        Continue For
                    End If
                End If

                ' A matching Deny returns False at once, even after a matching Allow; True needs
                ' at least one matching Allow and no matching Deny. Any exception, such as a
                ' missing folder, also gives False.
                If rule.AccessControlType = AccessControlType.Deny Then
                    Return False
                End If

                If rule.AccessControlType = AccessControlType.Allow Then
                    writeAllow = True
                End If

            Next

            Return writeAllow

        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Checks that report entry 6 is enabled and has a target: a row for the "ROW" format, a column
    ''' for any other format. Otherwise it warns the user and returns False.
    ''' </summary>
    Public Function CharacteristicsAvailable() As Boolean

        Try
            Select Case ExcelReport.ReportFormat.ToUpper
                Case "ROW"
                    If Not ExcelReport.Report(6).Use Or ExcelReport.Report(6).Row = "" Then
                        ShowOnTop(LangString("Msg_CharsNeeded"),
                                        FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                Case Else
                    If Not ExcelReport.Report(6).Use Or ExcelReport.Report(6).Column = "" Then
                        ShowOnTop(LangString("Msg_CharsNeeded"),
                                        FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
            End Select
            Return True

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Expects the status strip's first item to be the status label and its second the progress
    ''' bar. The label is hidden while the bar shows.
    ''' </summary>
    Public Sub StartProgressBar(sSt As StatusStrip)
        If AppSettings.General.ShowProgress = True Then
            Dim slbl As ToolStripStatusLabel = DirectCast(sSt.Items(0), ToolStripStatusLabel)
            Dim pBar As ToolStripProgressBar = DirectCast(sSt.Items(1), ToolStripProgressBar)

            ' Changes are marshalled to the parent's UI thread when called from a worker thread.
            If sSt.Parent.InvokeRequired Then
                sSt.Parent.Invoke(Sub()
                                      slbl.Visible = False
                                      pBar.Value = 0
                                      pBar.Visible = True
                                      ' The bar fills the parent's width minus 35 pixels and keeps
                                      ' the height of the strip's second item.
                                      pBar.Size = New Size(sSt.Parent.Width - 35, sSt.Items(1).Height)
                                  End Sub)
            Else
                slbl.Visible = False
                pBar.Value = 0
                pBar.Visible = True
                pBar.Size = New Size(sSt.Parent.Width - 35, sSt.Items(1).Height)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverses StartProgressBar and runs whether or not ShowProgress is set, so the label is
    ''' always visible again afterwards.
    ''' </summary>
    Public Sub StopProgressBar(sSt As StatusStrip)
        Dim slbl As ToolStripStatusLabel = DirectCast(sSt.Items(0), ToolStripStatusLabel)
        Dim pBar As ToolStripProgressBar = DirectCast(sSt.Items(1), ToolStripProgressBar)
        If sSt.Parent.InvokeRequired Then
            sSt.Parent.Invoke(Sub()
                                  slbl.Visible = True
                                  pBar.Value = 0
                                  pBar.Visible = False
                              End Sub)
        Else
            slbl.Visible = True
            pBar.Value = 0
            pBar.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sets Maximum and then advances by one step; once Value reaches Maximum further calls leave
    ''' it there instead of throwing.
    ''' </summary>
    Public Sub UpdateProgressBar(sSt As StatusStrip, max As Integer)
        Dim pBar As ToolStripProgressBar = DirectCast(sSt.Items(1), ToolStripProgressBar)

        If sSt.Parent.InvokeRequired Then
            sSt.Parent.Invoke(Sub()
                                  pBar.Maximum = max
                                  If Not pBar.Value = pBar.Maximum Then pBar.Value += 1
                              End Sub)
        Else
            pBar.Maximum = max
            If Not pBar.Value = pBar.Maximum Then pBar.Value += 1
        End If
    End Sub

    ''' <summary>
    ''' Sets the status text on the form that owns the strip and colours the strip red for errors or
    ''' blue otherwise. Returns False after a logged failure.
    ''' </summary>
    Public Function UpdateStatusLabel(sLine As String, tssl As ToolStripStatusLabel, Optional IsError As Boolean = False) As Boolean
        '//Update der StatusBar				        --------------------------------------------------------------------------
        Try
            Dim FoParent As Form = DirectCast(tssl.GetCurrentParent().Parent, Form)

            If FoParent.InvokeRequired Then
                FoParent.Invoke(Sub()
                                    tssl.Text = sLine

                                    ' The search includes nested controls; PboxOpenFolder may be
                                    ' absent, and then only the text and colour change.
                                    Dim PboxOpenFolder As PictureBox = CType(FoParent.Controls.Find("PboxOpenFolder", True).FirstOrDefault, PictureBox)

                                    Select Case True
                                        Case IsError
                                            tssl.GetCurrentParent().BackColor = Color.Red
                                            If tssl.GetCurrentParent().Parent.Name.ToUpper = "FORMFIRST" Then
                                                If PboxOpenFolder IsNot Nothing Then PboxOpenFolder.Visible = False
                                            End If
                                        Case Else
                                            tssl.GetCurrentParent().BackColor = Color.FromArgb(0, 151, 186)
                                            Try
                                                If tssl.GetCurrentParent().Parent.Name.ToUpper = "FORMFIRST" Then
                                                    If PboxOpenFolder IsNot Nothing Then
                                                        Select Case tssl.Text
                                                            Case ""
                                                            Case Else
                                                                ' The path is the text between the first "<" and the
                                                                ' first ">", e.g. "Saved <report.csv>" gives
                                                                ' "report.csv". Text without both markers makes
                                                                ' Substring throw, and the inner Catch ignores it.
                                                                Dim sPath As String = tssl.Text.Substring(tssl.Text.IndexOf("<") + 1, tssl.Text.IndexOf(">") - tssl.Text.IndexOf("<") - 1)
                                                                If File.Exists(sPath) Then
                                                                    ' .CFG and .JSON files leave the button as it is;
                                                                    ' any other existing file shows it. Outside the
                                                                    ' error case this code never hides the button.
                                                                    Select Case Path.GetExtension(sPath).ToUpper
                                                                        Case ".CFG", ".JSON"
                                                                        Case Else
                                                                            PboxOpenFolder.Visible = True
                                                                    End Select
                                                                End If
                                                        End Select
                                                    End If
                                                End If
                                            Catch ex As Exception
                                            End Try
                                    End Select
                                End Sub)
            Else
                tssl.Text = sLine

                Dim PboxOpenFolder As PictureBox = CType(FoParent.Controls.Find("PboxOpenFolder", True).FirstOrDefault, PictureBox)

                Select Case True
                    Case IsError
                        tssl.GetCurrentParent().BackColor = Color.Red
                        If tssl.GetCurrentParent().Parent.Name.ToUpper = "FORMFIRST" Then
                            If PboxOpenFolder IsNot Nothing Then PboxOpenFolder.Visible = False
                        End If
                    Case Else
                        tssl.GetCurrentParent().BackColor = Color.FromArgb(0, 151, 186)
                        Try
                            If tssl.GetCurrentParent().Parent.Name.ToUpper = "FORMFIRST" Then
                                If PboxOpenFolder IsNot Nothing Then
                                    Select Case tssl.Text
                                        Case ""
                                        Case Else
                                            Dim sPath As String = tssl.Text.Substring(tssl.Text.IndexOf("<") + 1, tssl.Text.IndexOf(">") - tssl.Text.IndexOf("<") - 1)
                                            If File.Exists(sPath) Then
                                                Select Case Path.GetExtension(sPath).ToUpper
                                                    Case ".CFG", ".JSON"
                                                    Case Else
                                                        PboxOpenFolder.Visible = True
                                                End Select
                                            End If
                                    End Select
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                End Select
            End If
            Return True
        Catch ex As Exception
            WriteErrorMessage(ex)
            Return False
        End Try
    End Function

#End Region

#Region "Convert"

    ''' <summary>
    ''' Formats with the configured date pattern; an invalid pattern makes ToString throw, and then
    ''' ISO "yyyy-MM-dd" is used.
    ''' </summary>
    Public Function GetDate(d As Date) As String
        Try
            Return d.ToString(AppSettings.General.DateFormat) 'DateFormat in Config, German: "dd.MM.yyyy"
        Catch
            Return d.ToString("yyyy-MM-dd")
        End Try
    End Function

    ''' <summary>
    ''' With multi-line comments, DimItemCounter is a 1-based index into Comments, e.g. counter 2
    ''' returns Comments(1). Too few comments gives Nothing. Otherwise all comments are concatenated
    ''' with no separator.
    ''' </summary>
    Public Function GetComment(cDim As ClsCharacteristics) As String

        Try

            Select Case AppSettings.General.MultiLineComments
                Case True
                    If cDim.Comments.Count >= cDim.DimItemCounter Then
                        Return cDim.Comments(cDim.DimItemCounter - 1)
                    End If
                Case False
                    Return String.Join("", cDim.Comments)
            End Select

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try

        Return Nothing
    End Function

#End Region

#End Region

#Region "Form"

    ''' <summary>
    ''' Stores the read result in the shared LicenseInfo before testing it. A Valid value of Nothing
    ''' or any error counts as unlicensed.
    ''' </summary>
    Public Function CheckLicense() As Boolean
        Try
            Dim obj As New Engine_PCDLRN.License
            LicenseInfo = Nothing
            LicenseInfo = obj.ReadLicenseOrLicenseRequestFile(AppInformations)
            If LicenseInfo.Valid Is Nothing Then Return False
            Return CBool(LicenseInfo.Valid)
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
        Return False
    End Function

    Public Function IsFontInstalled(fontName As String) As Boolean
        '//Überprüfung Schriftart auf Vorhandensein		------------------------------------------

        Using testFont = New Font(fontName, 8)
            ' A missing font is replaced by a fallback family when the Font is created, so a
            ' different Name means the font is not installed.
            Return String.Compare(fontName, testFont.Name, StringComparison.InvariantCultureIgnoreCase) = 0
        End Using
    End Function

    Public Function Screens() As Integer
        Return Screen.AllScreens.Length
    End Function

    ''' <summary>
    ''' Rejects saved window bounds that would place the form out of view, so the caller can fall
    ''' back to defaults.
    ''' </summary>
    Public Function CanUseWindowSettings(w As Window) As Boolean
        '//Für Formeinstellungen
        '//Wenn Monitor nicht vorhanden oder
        '//Wenn Monitorvergrößerung
        Try
            '//unsichtbaren Bereich verhindern
            If Screen.AllScreens.Length > 1 = False Then
                ' With a single monitor, offsets down to -8 are allowed for the window frame;
                ' anything further left or up is rejected.
                If w.LocX < -8 OrElse w.LocY < -8 Then Return False
            End If
            ' Size and position are always checked against the primary screen, e.g. on 1920x1080 a
            ' width of 1936 passes and 1937 fails. An error is logged silently and the settings
            ' are accepted.
            If w.Width > Screen.PrimaryScreen.Bounds.Width + 16 OrElse
               w.Height > Screen.PrimaryScreen.Bounds.Height + 16 Then Return False
            If (Math.Abs(w.LocX)) > Screen.PrimaryScreen.Bounds.Width + 8 OrElse
               (Math.Abs(w.LocY)) > Screen.PrimaryScreen.Bounds.Height + 8 Then Return False

        Catch ex As Exception
            WriteErrorMessage(ex, False)
        End Try

        Return True
    End Function

    Public Sub LockUnlock(sp As SplitContainer,
                          pbAct As PictureBox)
        '//RepoertChanged Method to LockUnlock PictureBox at Repot konfig.
        '      True = enabled, False = disabled
        '//Aktuell angeklickter Picturebox bleibt immer aktiv, alle anderen wechsel ihren Status True <> false
        For Each pBox As PictureBox In sp.Panel1.Controls.Cast(Of Object)() _
                                    .Where(Function(t) TypeOf t Is PictureBox) _
                                    .Select(Function(t) t)
            ' The clicked picture box stays as it is, and every other picture box directly in
            ' Panel1 toggles its Enabled state.
            If pBox IsNot pbAct Then pBox.Enabled = Not pBox.Enabled
        Next

    End Sub

    ''' <summary>
    ''' Looks for a file with the settings file's name in the subfolders of sPath, then in sPath
    ''' itself, and places it at SettingsFile. The result is True when SettingsFile exists at the
    ''' end.
    ''' </summary>
    Public Function CopySettings(sPath As String) As Boolean

        Try
            Dim serarchSub = Directory.GetDirectories(sPath)

            ' Subfolders are searched in reverse of the order GetDirectories returns, and the
            ' first match wins.
            For Each folder In serarchSub.Reverse        'sucht im Ordner nach der Config
                Dim searchFiles As List(Of String) = Directory.GetFiles(folder, "*.json", SearchOption.TopDirectoryOnly).ToList

                For Each foundFile In searchFiles
                    If Path.GetFileName(foundFile).Equals(Path.GetFileName(SettingsFile)) Then
                        ' File.Copy without overwrite throws if SettingsFile already exists; the
                        ' error is logged and False is returned.
                        File.Copy(foundFile, SettingsFile) 'kopiert die Config-Datei
                        Return File.Exists(SettingsFile)
                    End If
                Next
            Next

            ' A copy at the top level of sPath is moved, not copied.
            If File.Exists(Path.Combine(sPath, Path.GetFileName(SettingsFile))) Then My.Computer.FileSystem.MoveFile(Path.Combine(sPath, Path.GetFileName(SettingsFile)), SettingsFile)

            Return File.Exists(SettingsFile)

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try

        Return False

    End Function

    Public Function ReadFile(sFile As String) As List(Of String)
        'Datei einlesen für .xlv / .xld			----------------------------------------------------
        Return IO.File.ReadAllLines(sFile, System.Text.Encoding.Default).ToList
    End Function

    Public Function IsAdmin() As Boolean
        Dim identity = WindowsIdentity.GetCurrent()
        Dim principal = New WindowsPrincipal(identity)
        Return principal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' Returns the pixel width of the widest item text, or 0 for an empty list; unlike
    ''' CbAutosizeDropDownWidth it changes nothing on the control.
    ''' </summary>
    Public Function DropDownWidth(comboBox As ComboBox) As Integer

        Dim maxWidth As Integer = 0

        For Each obj As Object In comboBox.Items
            Dim itemWidth As Integer = 0
            itemWidth = System.Windows.Forms.TextRenderer.MeasureText(obj.ToString, comboBox.Font).Width
            If itemWidth > maxWidth Then maxWidth = itemWidth
        Next

        Return maxWidth

    End Function

    Public Function CleanFilename(source As String,
                                 Optional sChar As String = "_") As String

        ' Each of \ / : * ? " < > | is replaced by sChar, e.g. "A/B:C" gives "A_B_C".
        Return Regex.Replace(source, "[\\/:*?""<>|]", sChar)

    End Function

    Public Function ProcesRunning(ProcesID As String) As Boolean
        ' GetProcessesByName expects the name without the ".exe" extension.
        Return (Process.GetProcessesByName(ProcesID).Length > 0)
    End Function

    Public Sub OpenManual()

        Try
            Dim mString As String = String.Empty
            Dim pdfFile As String

            ' Only "German" and "Deutsch" select the German manual; every other language gets the
            ' English one, which is expected in a ".Docs" folder next to the executable.
            Select Case AppSettings.General.Language
                Case "German", "Deutsch"
                    mString = "Bedienerhandbuch.pdf"
                Case Else
                    mString = "User Manual.pdf"
            End Select
            pdfFile = Path.Combine(Application.StartupPath, ".Docs", mString)

            OpenAnFile(pdfFile)

        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the file for reading with read sharing locked; an IOException, such as a sharing
    ''' violation, means another process holds it. Missing files count as not in use, and other
    ''' exception types propagate to the caller.
    ''' </summary>
    Public Function FileInUse(FilePath As String,
                              Optional showMsg As Boolean = False) As Boolean
        Try
            If File.Exists(FilePath) Then
                Dim ff = FreeFile()
                FileOpen(ff, FilePath, OpenMode.Binary, OpenAccess.Read, OpenShare.LockRead)
                FileClose(ff)
            End If
        Catch ex As IOException
            If showMsg = True Then
                Dim err As String = (ex.Message & " <" & FilePath & ">").Replace(vbNewLine, "; ")
                ShowOnTop(err, FormTitle(False, False), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return True
        End Try
        Return False
    End Function

    Public Sub OpenAnFile(sFile As String)

        Try
            ' Missing or locked files are skipped without a message. Process.Start opens the file
            ' with its associated application, and Dispose releases only the process handle, not
            ' the application.
            If File.Exists(sFile) AndAlso FileInUse(sFile) = False Then
                Process.Start(sFile).Dispose()
            End If
        Catch unexcept As UnauthorizedAccessException
            ShowErrorMessage(unexcept, sFile, False)
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
    End Sub

#End Region

#Region "WorkingList"

    ''' <summary>
    ''' filter codes: 0 excludes "REPORT" and "NONE", 1 excludes "STATS" and "NONE", 3 keeps only
    ''' "NONE", 4 keeps everything, and 2 or any other value excludes only "NONE".
    ''' </summary>
    Public Function OutputByFeatureFilter(dimensionsList As BindingList(Of ClsCharacteristics), filter As Integer) As List(Of ClsCharacteristics)
        Try
            If dimensionsList IsNot Nothing Then
                Dim cDims As List(Of ClsCharacteristics) = dimensionsList.ToList
                Select Case filter
                    Case 0
                        ' A Nothing OutType compares as an empty string, so it passes the
                        ' exclusion filters and is dropped by filter 3.
                        cDims = cDims.Where(Function(x) x.OutType?.ToUpper <> "REPORT" AndAlso x.OutType?.ToUpper <> "NONE").ToList
                    Case 1 'Report
                        cDims = cDims.Where(Function(x) x.OutType?.ToUpper <> "STATS" AndAlso x.OutType?.ToUpper <> "NONE").ToList
                    Case 2
                        cDims = cDims.Where(Function(x) x.OutType?.ToUpper <> "NONE").ToList
                    Case 3 'Neutral
                        cDims = cDims.Where(Function(x) x.OutType?.ToUpper = "NONE").ToList
                    Case 4 'All
                    Case Else
                        cDims = cDims.Where(Function(x) x.OutType?.ToUpper <> "NONE").ToList
                End Select
                Return cDims
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
        Return Nothing
    End Function

    Public Function OutputBySelected(dimensionsList As List(Of ClsCharacteristics)) As List(Of ClsCharacteristics)
        Try
            If dimensionsList IsNot Nothing Then
                ' ToList makes a new list, so the caller's list is not changed.
                Dim cDims As List(Of ClsCharacteristics) = dimensionsList.ToList
                cDims = cDims.Where(Function(x) x.Selected).ToList
                Return cDims
            End If
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
        Return Nothing
    End Function

    Public Function FileDataLabeling(lbl As Label, lblIndex As Integer) As String
        '//get label text      ----------------------------------------------------------------------------
        Try
            Select Case ImportFrom.ToUpper
                Case "PCD"
                    ' The label text key is built from the index, e.g. index 2 under "PCD" reads
                    ' "Lbl_FileData_Pcd2". After an error the label's current text is returned.
                    Return LangString("Lbl_FileData_Pcd" & lblIndex)
                Case Else
                    Return LangString("Lbl_FileData_Qdas" & lblIndex)
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
        Return lbl.Text
    End Function

    ''' <summary>
    ''' With start arguments the codes are joined digits of the single results in descending order,
    ''' e.g. "OK,CRIT" gives 21. Combinations are tested in the order written, so "OOT,CRIT,OK"
    ''' gives 32. Unlisted mixes such as "INV,OK" fall through to 0.
    ''' </summary>
    Public Function GetSelectedResult(resultType As String) As Integer

        If UseStartArgs = True Then
            Dim list As List(Of String) = resultType.ToUpper.Split(","c).ToList
            If list.Contains("INV") AndAlso list.Contains("OOT") AndAlso list.Contains("CRIT") Then Return 432
            If list.Contains("INV") AndAlso list.Contains("OOT") AndAlso list.Contains("OK") Then Return 431
            If list.Contains("INV") AndAlso list.Contains("CRIT") AndAlso list.Contains("OK") Then Return 421
            If list.Contains("OOT") AndAlso list.Contains("CRIT") Then Return 32
            If list.Contains("OOT") AndAlso list.Contains("OK") Then Return 31
            If list.Contains("CRIT") AndAlso list.Contains("OK") Then Return 21
            Select Case resultType.ToUpper
                Case "INV" : Return 4
                Case "OOT" : Return 3
                Case "CRIT" : Return 2
                Case "OK" : Return 1
                Case Else : Return 0
            End Select
        End If

        ' Without start arguments the stored QuantityIndex from the settings is used.
        Return AppSettings.General.QuantityIndex

    End Function

    Public Function RemoveTruePosAxis(myList As List(Of ClsCharacteristics)) As List(Of ClsCharacteristics)
        Try
            ' tempList refers to the same list object, so RemoveAll changes the caller's list as
            ' well as the returned one.
            Dim tempList = myList
            ' Among true-position characteristics, only POSITION survives for geometric-tolerance
            ' commands and only TRUE_DIAM_LOCATION for FCF and legacy commands; all other axis
            ' rows of those are removed.
            tempList.RemoveAll(Function(x) (x.IsGeoTolCommand AndAlso x.IsTruePosition AndAlso x.DimType <> "POSITION") Or
                                           (x.IsFcfCommand AndAlso x.IsTruePosition AndAlso x.DimType <> "TRUE_DIAM_LOCATION") Or
                                           (x.IsLegacyCommand AndAlso x.IsTruePosition AndAlso x.DimType <> "TRUE_DIAM_LOCATION"))
            Return tempList
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
        Return myList
    End Function

    Public Function OutputList(dimList As BindingList(Of ClsCharacteristics), filter As Integer) As List(Of ClsCharacteristics)
        Try
            ' The order is feature filter, then selection, then optional true-position pruning for
            ' "PCD". Nothing as input yields Nothing, because the pruning step then fails and
            ' hands back its Nothing argument.
            Dim cDims = OutputByFeatureFilter(dimList, filter)
            cDims = OutputBySelected(cDims)
            If ImportFrom.ToUpper = "PCD" AndAlso AppSettings.General.OutputTPAxisOnly = True Then
                cDims = RemoveTruePosAxis(cDims)
            End If
            Return cDims
        Catch ex As Exception
            WriteErrorMessage(ex)
        End Try
        Return Nothing
    End Function

    Public Function AssemblyFrameWork() As String
        Try
            Dim asm As Assembly = Assembly.GetExecutingAssembly()
            ' Finds the TargetFramework attribute on the running assembly. A missing attribute or
            ' one without named arguments throws, and the function returns Nothing.
            Dim fwAttr As CustomAttributeData = asm.CustomAttributes _
                                                        .FirstOrDefault( _
                                                            Function(a) a.AttributeType _
                                                                            Is GetType(System.Runtime.Versioning.TargetFrameworkAttribute))

            ' Returns the value of the attribute's first named argument as text.
            Dim fwName As String = fwAttr.NamedArguments(0).TypedValue.Value.ToString()
            Return fwName
        Catch
            Return Nothing
        End Try
    End Function

#End Region

End Module
