Imports VelviLin

''' <summary>
''' The licence and the write right, as the program checks them before an import or export.
''' </summary>
Public Class LicenceTests

    <Fact>
    Public Sub CheckLicenseComesBackInvalid()
        ResetProgramState()
        LicFileName = "VelviLin_License.dat"
        AppInformations = AllLicenseInformations(New Engine_PCDLRN.License.MSGBoxComments_ApplicationInformations)
        Assert.False(CheckLicense())
        Assert.False(New Available.PcdApp().Licensed)
    End Sub

    <Fact>
    Public Sub WriteRightIsCheckedOnTheFolder()
        ResetProgramState()
        Assert.True(CanWriteFile(Path.Combine(NewTempFolder(), "report.txt")))
        Assert.False(CanWriteFile("/proc/report.txt"))
    End Sub
End Class
