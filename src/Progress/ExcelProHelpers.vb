Imports System.Runtime.InteropServices

Namespace Progress

    Class ExcelProHelpers
        ''' <summary>
        ''' These values match the Windows PROCESS_DPI_AWARENESS values that shcore expects.
        ''' </summary>
        Friend Enum Process_DPI_Awareness
            Process_DPI_Unaware = 0
            Process_System_DPI_Aware = 1
            Process_Per_Monitor_DPI_Aware = 2
        End Enum

        ''' <summary>
        ''' Returns an HRESULT, which is zero on success; the call fails once the process's
        ''' awareness has already been set.
        ''' </summary>
        <DllImportAttribute("shcore.dll")>
        Public Shared Function SetProcessDpiAwareness(ByVal value As Process_DPI_Awareness) As Integer
        End Function

    End Class


End Namespace
