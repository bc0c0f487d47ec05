' Exposes the current registered entry and a multiple-installation flag, with a Refresh method
' whose effect is left to implementers.
Namespace Garrolor.Automation
Public Interface IRegisteredPcdlrnVersions

#Region "Properties"

    ReadOnly Property CurrentVersion() As IRegInfo

    ReadOnly Property HasMoreThanOnePCDMIS() As Boolean

#End Region

#Region "Methods"

    Sub Refresh()

#End Region

End Interface
End Namespace
