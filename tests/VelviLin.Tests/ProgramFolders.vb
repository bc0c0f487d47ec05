''' <summary>
''' The folder the program keeps its settings in must exist before FormFirst is made (its
''' constructor ends the process when it can't create it, which it can only do on a Windows
''' drive). The tests make it where the program looks for it, as an installer would.
''' </summary>
Module ProgramFolders
    Public Function EnsureWorkingPath() As String
        Dim version = FileVersionInfo.GetVersionInfo(System.Windows.Forms.Application.ExecutablePath).ProductVersion
        Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "Fabrikam\LanreFen Universal Converter", version)
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
