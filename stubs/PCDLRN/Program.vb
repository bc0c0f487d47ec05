' Stand-in for PC-DMIS's automation interface (type library PCDLRN), not PC-DMIS: the PCDLRN
' executable. It only stays running, so that a search for a running process named PCDLRN finds it;
' the automation objects themselves are made inside the program that uses them. With /regserver or
' /unregserver it registers itself instead (Registration.vb).

Namespace PCDLRN

    Friend Module Program

        Function Main(args As String()) As Integer
            If args.Length > 0 Then Return Registration.Run(args)
            Dim runtime As String = RunningFile()
            If runtime IsNot Nothing AndAlso Path.GetFileName(runtime) <> "PCDLRN" Then RunAsPCDLRN(runtime)
            Console.WriteLine("PCDLRN stand-in (not PC-DMIS) is running; end it with Ctrl+C or kill.")
            Thread.Sleep(Timeout.Infinite)
            Return 0
        End Function

        ''' <summary>
        ''' Other processes see a Mono process under the name of the runtime's file (mono-sgen), not
        ''' PCDLRN. This copies the runtime beside PCDLRN.exe under the name PCDLRN (once, and again
        ''' when the runtime's size has changed) and replaces this process with that copy running
        ''' PCDLRN.exe; execv keeps the process id. When that fails the process goes on as it is.
        ''' </summary>
        Private Sub RunAsPCDLRN(runtime As String)
            Dim self As String = Reflection.Assembly.GetEntryAssembly().Location
            Dim copy As String = Path.Combine(Path.GetDirectoryName(self), "PCDLRN")
            Try
                If Not File.Exists(copy) OrElse New FileInfo(copy).Length <> New FileInfo(runtime).Length Then File.Copy(runtime, copy, True)
                execv(copy, {"PCDLRN", self, Nothing})
                Console.Error.WriteLine($"PCDLRN stand-in: cannot start {copy} (error {Marshal.GetLastWin32Error()}); this process is not named PCDLRN.")
            Catch ex As Exception
                Console.Error.WriteLine($"PCDLRN stand-in: cannot copy the runtime to {copy} ({ex.Message}); this process is not named PCDLRN.")
            End Try
        End Sub

        ''' <summary>
        ''' The file this process runs (where /proc/self/exe points), whose name other processes see;
        ''' Nothing where there is no /proc (Windows).
        ''' </summary>
        Private Function RunningFile() As String
            If Not File.Exists("/proc/self/exe") Then Return Nothing
            Dim buffer(4095) As Byte
            Dim length As Integer = readlink("/proc/self/exe", buffer, New IntPtr(buffer.Length)).ToInt32()
            If length <= 0 Then Return Nothing
            Return Encoding.UTF8.GetString(buffer, 0, length)
        End Function

        <DllImport("libc", SetLastError:=True)>
        Private Function readlink(path As String, buffer As Byte(), size As IntPtr) As IntPtr
        End Function

        <DllImport("libc", SetLastError:=True)>
        Private Function execv(path As String, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPStr)> argv As String()) As Integer
        End Function

    End Module

End Namespace
