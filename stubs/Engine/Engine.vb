' Stand-in for the maker's Engine library (namespace Engine), which no registry serves.
' Written from the program's calls only: the culture switch, the folder dialog, the write-right check
' and the comment format values.

Namespace Engine

    ''' <summary>
    ''' Switches the culture that formatting and parsing of numbers and dates follow.
    ''' </summary>
    Public Class CultureInfo

        ''' <summary>
        ''' Sets the current culture of the calling thread to cultureName (for example "en-US").
        ''' The settings folder in path is not needed for that. An unknown name throws
        ''' CultureNotFoundException.
        ''' </summary>
        Public Sub SetCulture(path As String, cultureName As String)
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(cultureName)
        End Sub

    End Class

    ''' <summary>
    ''' Lets the user pick a folder through the framework's FolderBrowserDialog.
    ''' </summary>
    Public Class OpenFolderDialog

        ''' <summary>Text shown above the folder tree.</summary>
        Public Property Title As String

        ''' <summary>Folder selected when the dialog opens, if it exists.</summary>
        Public Property InitialDirectory As String

        ''' <summary>The chosen folder after ShowDialog returned OK.</summary>
        Public Property SelectedPath As String

        Public Function ShowDialog() As DialogResult
            Using dialog As New FolderBrowserDialog()
                dialog.Description = Title
                dialog.ShowNewFolderButton = True
                If Not String.IsNullOrEmpty(InitialDirectory) AndAlso Directory.Exists(InitialDirectory) Then
                    dialog.SelectedPath = InitialDirectory
                End If

                Dim result As DialogResult = dialog.ShowDialog()
                If result = DialogResult.OK Then SelectedPath = dialog.SelectedPath
                Return result
            End Using
        End Function

    End Class

    ''' <summary>
    ''' Tells whether the current user may write a file into a folder, by trying it.
    ''' </summary>
    Public Class UserAccessRights

        Private ReadOnly _basePath As String

        ''' <summary>basePath is the folder that relative file names are taken from.</summary>
        Public Sub New(basePath As String)
            _basePath = basePath
        End Sub

        ''' <summary>
        ''' True when a file can be created in the folder of fileName (taken relative to folderPath,
        ''' or the base path, when it is not rooted) and, if fileName exists, when it can be opened
        ''' for writing. Without a file name the folder itself is checked. A missing folder gives
        ''' False. The probe file is removed again; an existing file is not changed.
        ''' </summary>
        Public Function DirectoryPermissionsExist(folderPath As String, fileName As String) As Boolean
            Dim baseFolder As String = If(String.IsNullOrEmpty(folderPath), _basePath, folderPath)
            Dim target As String = Nothing
            If Not String.IsNullOrEmpty(fileName) Then
                target = If(Path.IsPathRooted(fileName) OrElse String.IsNullOrEmpty(baseFolder),
                            fileName, Path.Combine(baseFolder, fileName))
            End If

            Dim folder As String = If(target Is Nothing, baseFolder, Path.GetDirectoryName(Path.GetFullPath(target)))
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return False

            If target IsNot Nothing AndAlso File.Exists(target) AndAlso Not CanOpenForWriting(target) Then Return False
            Return CanCreateFileIn(folder)
        End Function

        Private Shared Function CanOpenForWriting(fileName As String) As Boolean
            Try
                Using New FileStream(fileName, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Shared Function CanCreateFileIn(folder As String) As Boolean
            Dim probe As String = Path.Combine(folder, $"~{Guid.NewGuid():N}.tmp")
            Try
                Using New FileStream(probe, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                End Using
                Return True
            Catch ex As Exception
                Return False
            Finally
                Try
                    If File.Exists(probe) Then File.Delete(probe)
                Catch ex As Exception
                End Try
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Kind of a comment command, compared with the CommentType of a PC-DMIS comment.
    ''' </summary>
    Public Enum CommentFormat
        TEXT_COMMENT = 0
        EEK_COMMENT_CONFIGURATION = 1
    End Enum

End Namespace
