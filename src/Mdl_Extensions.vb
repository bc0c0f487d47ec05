Imports System.Globalization, System.Reflection
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' Shared helpers for Windows Forms controls, error reporting and characteristic display. The two
''' double-buffering routines and the combo box routine change controls directly. WriteErrorMessage
''' and ShowErrorMessage both shorten the exception's stack trace to the text after its last
''' backslash. WriteErrorMessage also appends a timestamped, single-line entry to a debug file.
''' GetDisplayID and IsSelected read AppSettings, and when they fail they log through
''' WriteErrorMessage without showing a message box.
''' </summary>
Module Mdl_Extensions

    ''' <summary>
    ''' DoubleBuffered is a protected member of Control, so reflection on the runtime type is the
    ''' only way to switch it from outside the control.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub DoubleBuffered(c As Control, Optional setting As Boolean = True)
        c.GetType().GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(c, setting, Nothing)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub DoubleBufferedTlp(tlp As TableLayoutPanel, Optional setting As Boolean = True)
        tlp.GetType().GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(tlp, setting, Nothing)
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Potential Code Quality Issues", "VSTHRD110:Observe result of async calls", Justification:="<Ausstehend>")>
    Public Sub CbAutosizeDropDownWidth(cb As ComboBox)
        Dim maxWidth As Integer = 0
        ' Reading cb.Handle creates the window handle if it does not exist yet, so the text can be
        ' measured against the real control.
        Using g As Graphics = Graphics.FromHwnd(cb.Handle)
            If cb.Items.Count > 0 Then
                ' Each item is measured by its display text in the combo's font, and CInt rounds
                ' the widest value. For example, if the widest item is 120.6, has more items than
                ' MaxDropDownItems and sits in a combo 150 wide, the drop-down becomes max(121 +
                ' 15, 150) = 150.
                maxWidth = CInt(cb.Items.Cast(Of Object).Select(Function(item) cb.GetItemText(item)).Max(Function(text) g.MeasureString(text, cb.Font).Width))
            End If
        End Using
        'determine if items are more than 'MaxDropDownItems'
        If cb.Items.Count > cb.MaxDropDownItems Then
            'vertical scrollbar is enabled, dropdownwidth has to be extended
            maxWidth += 15
        End If
        'dropdownwidth cannot be less than combobox width
        cb.DropDownWidth = System.Math.Max(maxWidth, cb.Width)
    End Sub

    <DebuggerStepThrough()>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub WriteErrorMessage(exception As Exception, Optional showMsg As Boolean = True, <System.Runtime.CompilerServices.CallerMemberName()> Optional caller As String = Nothing,
                                 Optional msgIcon As MessageBoxIcon = MessageBoxIcon.Error)
        ' Frame 0 is this method itself, so errors raised while reporting are titled with its own
        ' name.
        Dim methodName As String = New StackTrace().GetFrame(0).GetMethod().Name

        Try
            ' Builds a "dd.MM.yyyy HH:mm:ss" timestamp for the log line.
            Dim tday As String = Format(Today, "dd.MM.yyyy").ToString & " " & Format(TimeOfDay, "HH:mm:ss").ToString
            Dim strStackTrace As String = exception.StackTrace.ToString
            Dim debugInclSource As Boolean = True

            'lookup method source code line
            Select Case debugInclSource
                Case strStackTrace.Contains("\")
                    strStackTrace = (" (" & strStackTrace.Remove(0, strStackTrace.LastIndexOf("\"c) + 1) & ")").Replace(vbNewLine, "")
                Case False
                    strStackTrace = ""
            End Select

            Dim myFVI As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
            ' The version string is built from the minor, build and private parts only.
            Dim appVersion As String = String.Format("{0}.{1}.{2}", myFVI.FileMinorPart, myFVI.FileBuildPart, myFVI.FilePrivatePart)

            ' Replacing line breaks keeps each log entry on one line.
            Dim config As String = (exception.Message & strStackTrace).Replace(vbNewLine, "; ")

            'show error message; icon: https://learn.microsoft.com/de-de/dotnet/visual-basic/developing-apps/libraries/microsoft.visualbasic/microsoftvisualbasic.msgboxstyle
            If showMsg Then
                ' Unless the caller passes it, caller is filled in by the compiler with the name
                ' of the calling member.
                Dim strNewMessage As String = $"<{caller}>{Environment.NewLine}{Environment.NewLine}{config}"
                ' The new TopMost form acts as owner, which keeps the box in front of other
                ' windows.
                ShowOnTop(strNewMessage, $"{Application.ProductName} {appVersion}", MessageBoxButtons.OK, msgIcon)
            End If
            'write message to file
            If Not IO.Directory.Exists(WorkingPath) Then
                ' When WorkingPath does not exist, WorkingPath is set to the startup folder.
                WorkingPath = Application.StartupPath
            End If
            Dim debugFile As New IO.FileInfo(IO.Path.Combine(WorkingPath, "Debug_VelviLin.txt"))

            ' The header is written only when the file is created. Later calls append.
            If Not debugFile.Exists Then
                Using tw As New IO.StreamWriter(debugFile.FullName)
                    tw.Write($"/// Debug for {Application.ProductName} ///{vbNewLine}")
                End Using
            End If
            Using tw As New IO.StreamWriter(debugFile.FullName, True)
                tw.WriteLine($"{tday}; Version {appVersion}; <{caller}>; {config}")
            End Using
        Catch ex As UnauthorizedAccessException
            ShowOnTop(ex.Message, methodName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            ShowOnTop(ex.Message, methodName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    <DebuggerStepThrough()>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub ShowErrorMessage(exception As Exception, strFile As String, Optional onlyPath As Boolean = True)
        Dim strStackTrace As String = exception.StackTrace.ToString
        Dim strConfig As String
        Dim debugInclSource As Boolean = True

        'lookup method source code line
        Select Case debugInclSource
            Case strStackTrace.Contains("\")
                strStackTrace = (" (" & strStackTrace.Remove(0, strStackTrace.LastIndexOf("\"c) + 1) & ")").Replace(vbNewLine, "")
            Case False
                strStackTrace = ""
        End Select

        ' If onlyPath is set, the folder of strFile is added after a blank line. Nothing is
        ' written to the debug file.
        strConfig = (exception.Message & strStackTrace).Replace(vbNewLine, "; ")
        If onlyPath Then strConfig &= $"{vbNewLine}{vbNewLine}{IO.Path.GetDirectoryName(strFile)}"

        ShowOnTop(strConfig, FormTitle(True), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Shows a message box owned by a new TopMost form, which keeps the box in front of other
    ''' windows, and disposes that form with its window handle once the box is closed.
    ''' </summary>
    Public Function ShowOnTop(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, Optional defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        Using owner As New Form With {.TopMost = True}
            Return MessageBox.Show(owner, text, caption, buttons, icon, defaultButton)
        End Using
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
    Public Sub AddItem(Of T)(ByRef arr As T(), item As T)
        Select Case arr IsNot Nothing
            Case True
                ' The new upper bound equals the old length, so the array grows by one. For
                ' example, a length of 3 gives indices 0 to 3, and the item lands at index 3.
                ReDim Preserve arr(arr.Length)
                arr(arr.Length - 1) = item
            Case Else
                ' A Nothing array becomes a new one-element array.
                ReDim arr(0)
                arr(0) = item
        End Select
    End Sub

    <DebuggerStepThrough()>
    <System.Runtime.CompilerServices.Extension()>
    Public Function IsDirectory(ByVal sPath As String) As Boolean
        Try
            ' Any failure, such as a missing path, makes the function return False.
            Return (IO.File.GetAttributes(sPath) And IO.FileAttributes.Directory) = IO.FileAttributes.Directory
        Catch ex As Exception
        End Try

        Return False
    End Function

    Public Function GetDisplayID(item As Characteristic) As String
        Try
            If AppSettings.Advanced.UseAxisLetter Then
                If AppSettings.Advanced.AxLetterExtended AndAlso item.AxLetterEx IsNot Nothing Then
                    ' For example, ID "12" with axis letter "X" gives "12.X". The extended letter
                    ' is used only when it is set.
                    Return String.Join(".", item.ID, item.AxLetterEx)
                Else
                    Return String.Join(".", item.ID, item.AxLetter)
                End If
            Else
                Return item.ID
            End If
        Catch ex As Exception
            WriteErrorMessage(ex, False, msgIcon:=MessageBoxIcon.Error)
        End Try
        ' This point is reached only after an exception has been logged.
        Return Nothing
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function IsSelected(item As Characteristic) As Boolean
        Try
            ' 0 selects every item and -1 selects none. Any other value is read digit by digit as
            ' a set of quantities.
            Select Case AppSettings.General.QuantityIndex
                Case 0 : Return True
                Case -1 : Return False
                Case Else
                    ' For example, 135 gives {"1","3","5"}, so an item with Quantity 3 matches but
                    ' one with Quantity 13 does not.
                    Dim qtyFilter As String() = AppSettings.General.QuantityIndex.ToString.ToCharArray.Select(Function(x) x.ToString).ToArray
                    Return qtyFilter.Contains(item.Quantity.ToString)
            End Select
        Catch ex As Exception
            WriteErrorMessage(ex, False, msgIcon:=MessageBoxIcon.Error)
        End Try
        ' After a logged failure the item counts as selected.
        Return True
    End Function
End Module
