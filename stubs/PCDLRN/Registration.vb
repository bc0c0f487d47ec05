' Stand-in for PC-DMIS's automation interface (type library PCDLRN), not PC-DMIS: its own
' registration. Run as a program, /regserver records the stand-in in the registry (Mono's registry
' on Linux) as PC-DMIS's automation server PCDLRN.Application, version PCDLRN.Application.1, so that
' a program looking for registered PC-DMIS versions finds it; /unregserver takes the record away.

Imports Microsoft.Win32

Namespace PCDLRN

    Friend Module Registration

        Private Const ClassKey As String = "PCDLRN.Application"
        Private Const VersionKey As String = "PCDLRN.Application.1"

        ''' <summary>/regserver or /unregserver (also with -); the exit code of the program.</summary>
        Function Run(args As String()) As Integer
            Dim command As String = If(args.Length = 1, args(0).ToLowerInvariant().TrimStart("/"c, "-"c), "")
            Dim classId As String = GetType(Application).GUID.ToString("B").ToUpperInvariant()
            Select Case command
                Case "regserver"
                    For Each name As String In {ClassKey, VersionKey}
                        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(name)
                            key.SetValue("", "PC-DMIS automation stand-in")
                            Using clsid As RegistryKey = key.CreateSubKey("CLSID")
                                clsid.SetValue("", classId)
                            End Using
                        End Using
                    Next
                    Using server As RegistryKey = Registry.ClassesRoot.CreateSubKey($"CLSID\{classId}\LocalServer32")
                        server.SetValue("", Reflection.Assembly.GetEntryAssembly().Location)
                    End Using
                    ListAsWritten(VersionKey, True)
                    Console.WriteLine($"Registered: HKEY_CLASSES_ROOT\{VersionKey}\CLSID = {classId}")
                    Return 0
                Case "unregserver"
                    ListAsWritten(VersionKey, False)
                    For Each name As String In {ClassKey, VersionKey, $"CLSID\{classId}"}
                        Registry.ClassesRoot.DeleteSubKeyTree(name, False)
                    Next
                    Console.WriteLine($"Unregistered: HKEY_CLASSES_ROOT\{ClassKey}, {VersionKey}")
                    Return 0
                Case Else
                    Console.Error.WriteLine("Stand-in for PC-DMIS's automation interface, not PC-DMIS.")
                    Console.Error.WriteLine("Usage: mono PCDLRN.exe [/regserver | /unregserver]")
                    Return 2
            End Select
        End Function

        ''' <summary>
        ''' Mono's registry keeps each key as a folder named in lower case, so it lists the key as
        ''' pcdlrn.application.1 where Windows lists it as written. With add, this links the name as
        ''' written to that folder, so the key is listed under both names (and opens under either);
        ''' without, it takes the link away. Nothing to do where the registry keeps the case
        ''' (Windows) or where the link's name is the folder itself (a file system ignoring case).
        ''' </summary>
        Private Sub ListAsWritten(name As String, add As Boolean)
            If Path.DirectorySeparatorChar = "\"c Then Return
            Dim store As String = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")
            If String.IsNullOrEmpty(store) Then store = Path.Combine(Path.GetDirectoryName(RuntimeEnvironment.SystemConfigurationFile), "..", "registry")
            Dim folder As String = Path.Combine(store, "ClassesRoot", name.ToLowerInvariant())
            Dim link As String = Path.Combine(store, "ClassesRoot", name)
            If Not add Then
                unlink(link) ' removes only a link, never a folder
            ElseIf Directory.Exists(folder) AndAlso Not Directory.Exists(link) Then
                symlink(name.ToLowerInvariant(), link)
            End If
        End Sub

        <DllImport("libc", SetLastError:=True)>
        Private Function symlink(target As String, linkPath As String) As Integer
        End Function

        <DllImport("libc", SetLastError:=True)>
        Private Function unlink(path As String) As Integer
        End Function

    End Module

End Namespace
