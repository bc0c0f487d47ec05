' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel), not Excel: the errors
' it raises, as COM exceptions with the codes Excel's own automation gives, and the test for an
' optional argument that was left out.

Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    Friend Module Errors

        ''' <summary>Excel's general automation error (0x800A03EC).</summary>
        Friend Function ExcelError(message As String) As COMException
            Return New COMException(message, &H800A03EC)
        End Function

        ''' <summary>"Invalid index" (DISP_E_BADINDEX), for a sheet or workbook that is not there.</summary>
        Friend Function BadIndex(index As Object) As COMException
            Return New COMException($"Invalid index: {index}", &H8002000B)
        End Function

        ''' <summary>True when an optional argument was passed: not Nothing and not Type.Missing.</summary>
        Friend Function Given(arg As Object) As Boolean
            Return arg IsNot Nothing AndAlso Not TypeOf arg Is System.Reflection.Missing
        End Function

    End Module

End Namespace
