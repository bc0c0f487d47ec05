' Stand-in for the maker's Engine_PCDLRN library (namespace Engine_PCDLRN), which no registry serves.
' Written from the program's calls only. The licence service here always refuses: no licence file,
' setting or key makes it answer Valid, and rehosting always fails.

Imports System.Runtime.InteropServices

Namespace Engine_PCDLRN

    ''' <summary>
    ''' Licence service. There is no licence server behind this stand-in, so every licence read
    ''' comes back invalid and every rehost fails.
    ''' </summary>
    Public Class License

        ''' <summary>
        ''' Always answers with a LicenseInfos whose Valid is False and which has no options.
        ''' </summary>
        Public Function ReadLicenseOrLicenseRequestFile(infos As MSGBoxComments_ApplicationInformations) As LicenseInfos
            Return New LicenseInfos With {.Valid = False}
        End Function

        ''' <summary>
        ''' Always fails: False.
        ''' </summary>
        Public Function RehostLicense(licenseFile As String) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Outcome of a licence read. Valid is Nothing until a read has given an answer.
        ''' </summary>
        Public Class LicenseInfos
            Public Property Valid As Boolean?
            Public Property CustomerName As String
            Public Property Plant As String
            Public Property OrderNumber As String
            Public Property Version As String
            Public Property Type As String
            Public Property Volume As String
            Public Property ExpiryDate As String
            Public Property DongleID As String
            Public Property AdditionalOptions As New List(Of String)
        End Class

        ''' <summary>
        ''' What the application hands to the licence service: file, keys, paths, messages, dialog
        ''' labels, main form, pictures and window position.
        ''' </summary>
        Public Class MSGBoxComments_ApplicationInformations
            Public Property LicenseOrLicenseRequestFile As String
            Public Property CodeKeyForReadLicenseOrLicenseRequest As Integer
            Public Property ApplicationPath As String
            Public Property FolderAlleUserSettings As String
            Public Property DebugMode As Boolean
            Public Property SoftwareCodeKey As Integer
            Public Property ApplicationMajorVersion As Integer
            Public Property CommentApplicationMajorVersionIsHigherThanInLicense As String
            Public Property CommentExpiryDateExceeded As String
            Public Property CommentExpiryDateWillBeExceeded1 As String
            Public Property CommentExpiryDateIsExceeded As String
            Public Property CommentExpiryDateWillBeExceeded2 As String
            Public Property CommentFalsePortlockID As String
            Public Property CommentFalseSoftwareCodeKey As String
            Public Property CommentTitle As String
            Public Property CommentItIsNotALicenseFile As String
            Public Property MSGBOXInfoPCDMISHasToBeStarted As String
            Public Property LanguageStrings As New LanguageStringsInfo
            Public Property MainForm As Form
            Public Property LayoutOptionLight As Boolean
            Public Property PictureLogo As Image
            Public Property PictureAdditional As Image
            Public Property LogoImageLayout As ImageLayout
            Public Property AdditionalImageLayout As ImageLayout
            Public Property Window As New WindowInfo
        End Class

        ''' <summary>
        ''' Dialog labels of the licence and about windows, already translated by the caller.
        ''' </summary>
        Public Class LanguageStringsInfo
            Public Property Lizenz1 As String
            Public Property Lizenz2 As String
            Public Property Lizenz3 As String
            Public Property LicenseRequest1 As String
            Public Property LicenseRequest2 As String
            Public Property LicenseRequest3 As String
            Public Property LicenseRequest4 As String
            Public Property LicenseRequest5 As String
            Public Property LicenseRequest6 As String
            Public Property LicenseRequest7 As String
            Public Property LicenseRequest8 As String
            Public Property LicenseRequest9 As String
            Public Property LicenseRequest10 As String
            Public Property LicenseRequest11 As String
            Public Property LicenseRequest12 As String
            Public Property LicenseRequest13 As String
            Public Property LicenseRequest14 As String
            Public Property LicenseRequest15 As String
            Public Property LicenseRequest16 As String
            Public Property LicenseRequest17 As String
            Public Property LicenseRequest18 As String
            Public Property LicenseRequest19 As String
            Public Property LicenseRequest20 As String
            Public Property LicenseRequest21 As String
            ''' <summary>Names of the licence options; an option value is an index into this list.</summary>
            Public Property AdditionalOptions As New List(Of String)
            Public Property InfoUeber0 As String
            Public Property InfoUeber1 As String
            Public Property InfoUeber2 As String
            Public Property InfoUeber3 As String
            Public Property InfoUeber4 As String
            Public Property InfoUeber5 As String
            Public Property InfoUeber6 As String
            Public Property InfoUeber7 As String
            Public Property InfoUeber8 As String
            Public Property InfoUeber9 As String
            Public Property InfoUeber10 As String
            Public Property InfoUeber11 As String
            Public Property InfoUeber12 As String
            Public Property InfoUeber13 As String
            Public Property InfoUeber14 As String
            Public Property InfoUeber15 As String
            Public Property InfoUeber16 As String
            Public Property InfoUeber17 As String
            Public Property InfoUeber18 As String
            Public Property InfoUeber19 As String
            Public Property InfoUeber20 As String
            Public Property InfoUeber21 As String
            Public Property InfoUeber22 As String
            Public Property InfoUeber23 As String
            Public Property InfoUeber24 As String
            Public Property InfoUeber25 As String
            Public Property InfoUeberIsBETAVersion As String
            Public Property InfoUeberUsedCPU As String
        End Class

        ''' <summary>Screen position of the licence windows.</summary>
        Public Class WindowInfo
            Public Property Top As Integer
            Public Property Left As Integer
        End Class

    End Class

    ''' <summary>
    ''' Licence request window. No licence server can be reached from this stand-in, so there is
    ''' nothing to request: the window says so and can only be closed.
    ''' </summary>
    Public Class FrmLicenseRequest
        Inherits Form

        Public Sub New()
            Text = "License Request"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            ClientSize = New Size(360, 120)

            Dim info As New Label With {
                .Text = "No license server can be reached. A license cannot be requested here.",
                .AutoSize = False,
                .TextAlign = ContentAlignment.MiddleCenter,
                .Location = New Point(12, 12),
                .Size = New Size(336, 56)
            }
            Dim closeButton As New Button With {
                .Text = "Close",
                .DialogResult = DialogResult.Cancel,
                .Location = New Point(273, 80),
                .Size = New Size(75, 26)
            }
            Controls.Add(info)
            Controls.Add(closeButton)
            AcceptButton = closeButton
            CancelButton = closeButton
        End Sub

    End Class

    Namespace CSWZ

        ''' <summary>
        ''' Compares the user this program runs as with the user of the processes of another program.
        ''' </summary>
        Public Class WinAPI

            ''' <summary>
            ''' True when every running process named processName (without path or .exe) runs as
            ''' the same user as this process, and also when none runs. With showMessage a message
            ''' box tells the user when they differ.
            ''' </summary>
            Public ReadOnly Property EqualUserPrivileg As Boolean

            Public Sub New(processName As String, showMessage As Boolean)
                Dim own As String = ProcessUser(Process.GetCurrentProcess())
                EqualUserPrivileg = Process.GetProcessesByName(processName).All(Function(p) ProcessUser(p) = own)

                If Not EqualUserPrivileg AndAlso showMessage Then
                    MessageBox.Show($"{processName} runs as another user than {Application.ProductName}. Start both as the same user.",
                                    Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End Sub

            ''' <summary>
            ''' The effective user id from /proc where there is one, otherwise the account SID
            ''' of the process token. Throws when the owner cannot be read.
            ''' </summary>
            Private Shared Function ProcessUser(p As Process) As String
                Dim statusFile As String = $"/proc/{p.Id}/status"
                If Environment.OSVersion.Platform = PlatformID.Unix Then
                    For Each line As String In File.ReadLines(statusFile)
                        If line.StartsWith("Uid:") Then
                            ' Uid: real, effective, saved, filesystem
                            Return line.Substring(4).Split({ControlChars.Tab, " "c}, StringSplitOptions.RemoveEmptyEntries)(1)
                        End If
                    Next
                    Throw New InvalidOperationException($"No Uid line in {statusFile}.")
                End If

                Dim token As IntPtr = IntPtr.Zero
                If Not OpenProcessToken(p.Handle, TokenQuery, token) Then
                    Throw New ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                End If
                Try
                    Using identity As New Security.Principal.WindowsIdentity(token)
                        Return identity.User.Value
                    End Using
                Finally
                    CloseHandle(token)
                End Try
            End Function

            Private Const TokenQuery As Integer = &H8

            <DllImport("advapi32.dll", SetLastError:=True)>
            Private Shared Function OpenProcessToken(processHandle As IntPtr, desiredAccess As Integer, ByRef tokenHandle As IntPtr) As Boolean
            End Function

            <DllImport("kernel32.dll", SetLastError:=True)>
            Private Shared Function CloseHandle(handle As IntPtr) As Boolean
            End Function

        End Class

    End Namespace

End Namespace
