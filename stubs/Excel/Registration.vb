' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel), not Excel: its own
' registration. Run as a program, /regserver records the stand-in as Excel.Application in the
' registry (Mono's registry on Linux), so that a program looking for Excel there finds it;
' /unregserver takes the record away again.

Imports Microsoft.Win32

Namespace Microsoft.Office.Interop.Excel

    Friend Module Registration

        Private Const ClassKey As String = "Excel.Application"
        Private Const Version As String = "Excel.Application.16"

        Function Main(args As String()) As Integer
            Dim command As String = If(args.Length = 1, args(0).ToLowerInvariant().TrimStart("/"c, "-"c), "")
            Select Case command
                Case "regserver"
                    Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(ClassKey)
                        key.SetValue("", "Excel automation stand-in")
                        Using curVer As RegistryKey = key.CreateSubKey("CurVer")
                            curVer.SetValue("", Version)
                        End Using
                    End Using
                    Console.WriteLine($"Registered: HKEY_CLASSES_ROOT\{ClassKey}\CurVer = {Version}")
                    Return 0
                Case "unregserver"
                    Registry.ClassesRoot.DeleteSubKeyTree(ClassKey, False)
                    Console.WriteLine($"Unregistered: HKEY_CLASSES_ROOT\{ClassKey}")
                    Return 0
                Case Else
                    Console.Error.WriteLine("Stand-in for Excel's automation interface, not Excel.")
                    Console.Error.WriteLine("Usage: mono Microsoft.Office.Interop.Excel.exe /regserver | /unregserver")
                    Return 2
            End Select
        End Function

    End Module

End Namespace
