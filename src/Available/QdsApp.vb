' Reports whether the license's additional options contain "1", treating a missing value or any
' error as unlicensed.
Imports VelviLin.Available

Namespace Available
Public Class QdsApp

    ''' <summary>
    ''' Computed once per instance at construction, so later license changes are not seen.
    ''' </summary>
    Public ReadOnly Property Licensed As Boolean = QdsLicensed()

    Private Function QdsLicensed() As Boolean
        Try
            If LicenseInfo.AdditionalOptions?.Contains("1") Then Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

End Class
End Namespace
