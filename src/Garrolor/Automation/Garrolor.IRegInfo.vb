' Declares the shape of one registered server entry: editable name, class id, server paths and
' current flag, plus read-only server-presence flags and version values whose derivation is left
' to implementers.
Namespace Garrolor.Automation
Public Interface IRegInfo

#Region "Properties"

    Property Name() As String

    Property ClassId() As String

    Property LocalServerPath_x32() As String

    Property LocalServerPath_x64() As String

    Property IsCurrent() As Boolean

    ReadOnly Property Has32BitServer() As Boolean

    ReadOnly Property Has64BitServer() As Boolean

    ReadOnly Property MajorVersionNumber() As Integer

    ReadOnly Property MinorVersionNumber() As Integer

    ReadOnly Property PCDMISVersionName() As String

#End Region

End Interface
End Namespace
