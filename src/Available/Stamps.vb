' Checks once, when each object is built, whether external tools are licensed, installed or
' running. Options creates one checker per tool, and each checker sets its read-only flags only in
' its constructor, so the values never refresh later.
Namespace Available
Public Class Options
    Public Property Pcd As New PcdApp
    Public Property Qds As New QdsApp
    Public Property Xls As New XlsApp

End Class

Public Class PcdApp
    Public ReadOnly Property IsRunning As Boolean
    Public ReadOnly Property Installed As Boolean
    Public ReadOnly Property Licensed As Boolean

    Public Sub New()
        _Licensed = PcdAvailable()
        _IsRunning = WindowPcd() > 0
        _Installed = PcdInstalled()
    End Sub

    Private Function PcdAvailable(Optional checkPrivileg As Boolean = False) As Boolean
        Try
            ' Licensed is True only when the additional options contain "0". A missing option list
            ' makes the condition Nothing, which If treats as False. Any exception also falls
            ' through to False.
            If LicenseInfo.AdditionalOptions?.Contains("0") Then Return True
        Catch ex As Exception

        End Try

        Return False
    End Function
End Class

Public Class XlsApp
    Public ReadOnly Property Installed As Boolean
    Public Sub New()
        _Installed = ExcelInstalled()
    End Sub
End Class

End Namespace
