' Makes FormFirst through the Visual Basic application framework, as at a real start, then checks
' its Load with a settings file, the persistence of My.Settings, and the search over imported
' characteristics. Tests that show the form close and dispose it in Finally and then call
' TakeEndOfLoopMessage, so no window outlives its test.
Imports System.Reflection
Imports System.Windows.Forms
Imports VelviLin

''' <summary>
''' The start of the program: the application framework's main form, its Load with a settings
''' file, the user settings that outlive a run, and a search in the loaded characteristics.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' OnCreateMainForm is protected, so it is called by reflection and sets the framework's
    ''' MainForm, which is then read through a non-public property. The assert pins the framework
    ''' setting that saves My.Settings on exit.
    ''' </summary>
    Private Shared Function CreateMainForm() As FormFirst
        Dim app As New VelviLin.My.MyApplication()
        GetType(VelviLin.My.MyApplication).GetMethod("OnCreateMainForm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app, Nothing)
        Assert.True(app.SaveMySettingsOnExit)
        Return CType(GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(app), FormFirst)
    End Function

    <Fact>
    Public Sub MainFormLoadsTheSettingsFile()
        ResetProgramState()
        ' Only two keys are given, so these values can only have come from the file.
        File.WriteAllText(SettingsFile, "{""VelviLin"":{""General"":{""DateFormat"":""dd.MM.yyyy""},""QDAS"":{""IdSeparator"":""/""}}}")
        Dim form = CreateMainForm()
        Try
            form.Show()
            Application.DoEvents()
            Assert.Equal("dd.MM.yyyy", AppSettings.General.DateFormat)
            Assert.Equal("/", AppSettings.QDAS.IdSeparator)
            ' No licence exists in the test run; Load still completes and the window stays
            ' visible.
            Assert.False(LicenseValid)
            Assert.True(form.Visible)
        Finally
            form.Close()
            form.Dispose()
            TakeEndOfLoopMessage()
        End Try
    End Sub

    <Fact>
    Public Sub SettingsSurviveSaveAndReload()
        ' My.Settings.Default is one shared instance, so the Reset at the end puts back its
        ' defaults for later tests.
        Dim settings = VelviLin.My.MySettings.Default
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        settings.LastPathQdas = folder
        settings.CollapsExcelMenu = True
        settings.Save()
        ' The values are cleared in memory only, so the asserts pass only if Reload reads the
        ' saved values back.
        settings.LastPathQdas = ""
        settings.CollapsExcelMenu = False
        settings.Reload()
        Assert.Equal(folder, settings.LastPathQdas)
        Assert.True(settings.CollapsExcelMenu)
        settings.Reset()
    End Sub

    <Fact>
    Public Sub SearchSelectsTheMatchingCharacteristic()
        ResetProgramState()
        ' Deleted so that Load starts without a settings file.
        File.Delete(SettingsFile)
        Dim dfq = Path.Combine(NewTempFolder(), "part.dfq")
        ' Three characteristics are given, with the target L7 second, so a selection that stayed
        ' on the first row would fail.
        File.WriteAllLines(dfq, {"K0100 3", "K1001 Shaft",
            "K2001/1 D1", "K2101/1 10", "K2112/1 -0.1", "K2113/1 0.1",
            "K2001/2 L7", "K2101/2 50", "K2112/2 -0.2", "K2113/2 0.2",
            "K2001/3 R2", "K2101/3 5", "K2112/3 -0.1", "K2113/3 0.1",
            "K0001/1 10.05", "K0001/2 50.1", "K0001/3 5.02"})
        Dim form = CreateMainForm()
        Try
            form.Show()
            Application.DoEvents()
            AppSettings.Import = ImportType.QDAS
            ' ImportData takes a String array of files, so Invoke gets that array wrapped in its
            ' argument array.
            GetType(FormFirst).GetMethod("ImportData", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {New String() {dfq}})
            Application.DoEvents()
            ' The key handler is called as a keypress on '7' would call it; then the text is set
            ' and the search run directly, and exactly one row, bound to L7, must be selected.
            GetType(FormFirst).GetMethod("TbSearch_KeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {form.TbSearch, New KeyPressEventArgs("7"c)})
            form.TbSearch.Text = "L7"
            form.SearchCharacteristic()
            Dim selected = form.DgvCharacteristics.SelectedRows.Cast(Of DataGridViewRow).Single()
            Assert.Equal("L7", CType(selected.DataBoundItem, Characteristic).ID)
        Finally
            form.Close()
            form.Dispose()
            TakeEndOfLoopMessage()
        End Try
    End Sub
End Class
