Imports System.Reflection

''' <summary>
''' The start of the program: the application framework's main form and the user settings that
''' outlive a run.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainFormIsFormFirst()
        EnsureWorkingPath()
        Dim app As New VelviLin.My.MyApplication()
        GetType(VelviLin.My.MyApplication).GetMethod("OnCreateMainForm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app, Nothing)
        Dim mainForm = GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(app)
        Assert.IsType(Of VelviLin.FormFirst)(mainForm)
        Assert.True(app.SaveMySettingsOnExit)
    End Sub

    <Fact>
    Public Sub SettingsSurviveSaveAndReload()
        Dim settings = VelviLin.My.MySettings.Default
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        settings.LastPathQdas = folder
        settings.CollapsExcelMenu = True
        settings.Save()
        settings.LastPathQdas = ""
        settings.CollapsExcelMenu = False
        settings.Reload()
        Assert.Equal(folder, settings.LastPathQdas)
        Assert.True(settings.CollapsExcelMenu)
    End Sub
End Class
