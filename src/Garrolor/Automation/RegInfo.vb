Namespace Garrolor.Automation

    ''' <summary>
    ''' One registered PCDLRN.Application class as RegisteredPcdlrnVersions reads it from the
    ''' registry: its key name, CLSID and local server paths. The version numbers come from the key
    ''' name, so "PCDLRN.Application.14.1" gives major 14 and minor 1, a missing part gives 0.
    ''' </summary>
    Public Class RegInfo
        Implements IRegInfo

        Private Const KeyPrefix As String = "PCDLRN.Application"

        Public Property Name As String Implements IRegInfo.Name

        Public Property ClassId As String Implements IRegInfo.ClassId

        Public Property LocalServerPath_x32 As String Implements IRegInfo.LocalServerPath_x32

        Public Property LocalServerPath_x64 As String Implements IRegInfo.LocalServerPath_x64

        Public Property IsCurrent As Boolean Implements IRegInfo.IsCurrent

        Public ReadOnly Property Has32BitServer As Boolean Implements IRegInfo.Has32BitServer
            Get
                Return Not String.IsNullOrEmpty(LocalServerPath_x32)
            End Get
        End Property

        Public ReadOnly Property Has64BitServer As Boolean Implements IRegInfo.Has64BitServer
            Get
                Return Not String.IsNullOrEmpty(LocalServerPath_x64)
            End Get
        End Property

        Public ReadOnly Property MajorVersionNumber As Integer Implements IRegInfo.MajorVersionNumber
            Get
                Return VersionPart(0)
            End Get
        End Property

        Public ReadOnly Property MinorVersionNumber As Integer Implements IRegInfo.MinorVersionNumber
            Get
                Return VersionPart(1)
            End Get
        End Property

        ''' <summary>
        ''' The version text after "PCDLRN.Application." in the key name, e.g. "14.1"; empty for the
        ''' unversioned key.
        ''' </summary>
        Public ReadOnly Property PCDMISVersionName As String Implements IRegInfo.PCDMISVersionName
            Get
                If Name Is Nothing OrElse Not Name.StartsWith(KeyPrefix, StringComparison.OrdinalIgnoreCase) Then Return String.Empty
                Return Name.Substring(KeyPrefix.Length).TrimStart("."c)
            End Get
        End Property

        Private Function VersionPart(index As Integer) As Integer
            Dim parts() As String = PCDMISVersionName.Split("."c)
            Dim number As Integer
            If index < parts.Length AndAlso Integer.TryParse(parts(index), number) Then Return number
            Return 0
        End Function

    End Class

End Namespace
