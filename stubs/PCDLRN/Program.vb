' Stand-in for PC-DMIS's automation interface (type library PCDLRN), not PC-DMIS: the PCDLRN
' executable. It only stays running, so that a search for a running process named PCDLRN finds it;
' the automation objects themselves are made inside the program that uses them.

Namespace PCDLRN

    Friend Module Program

        Sub Main()
            If File.Exists("/proc/self/exe") AndAlso Process.GetCurrentProcess().ProcessName <> "PCDLRN" Then RunAsPCDLRN()
            Console.WriteLine("PCDLRN stand-in (not PC-DMIS) is running; end it with Ctrl+C or kill.")
            Thread.Sleep(Timeout.Infinite)
        End Sub

        ''' <summary>
        ''' Under Mono a process is named after the runtime's file (mono-sgen), not after PCDLRN.exe.
        ''' This copies the runtime beside PCDLRN.exe under the name PCDLRN (once, or again when the
        ''' runtime has changed) and replaces this process with it running PCDLRN.exe; execv keeps the
        ''' process id. When that fails the process goes on under the runtime's name.
        ''' </summary>
        Private Sub RunAsPCDLRN()
            Dim self As String = Reflection.Assembly.GetEntryAssembly().Location
            Dim runtime As String = Path.Combine(Path.GetDirectoryName(self), "PCDLRN")
            Try
                Dim current As New FileInfo("/proc/self/exe")
                If Not File.Exists(runtime) OrElse New FileInfo(runtime).Length <> current.Length Then File.Copy(current.FullName, runtime, True)
                execv(runtime, {"PCDLRN", self, Nothing})
                Console.Error.WriteLine($"PCDLRN stand-in: cannot start {runtime} (error {Marshal.GetLastWin32Error()}); this process is not named PCDLRN.")
            Catch ex As Exception
                Console.Error.WriteLine($"PCDLRN stand-in: cannot copy the runtime to {runtime} ({ex.Message}); this process is not named PCDLRN.")
            End Try
        End Sub

        <DllImport("libc", SetLastError:=True)>
        Private Function execv(path As String, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPStr)> argv As String()) As Integer
        End Function

    End Module

End Namespace
