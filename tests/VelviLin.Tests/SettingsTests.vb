' Round-trips the application settings through a JSON file, either via FormFirst's private save
' step or through a hand-written older file, and reads it back with JsonHandling.GetAppSettings.
' Each test first calls ResetProgramState and works in a new folder from NewTempFolder, so no test
' reads another test's file. The first test needs a FormFirst instance because the save step is an
' instance method reached by reflection, and it redirects the global SettingsFile so the save and
' the read use the same temporary path.
Imports System.Reflection
Imports VelviLin

''' <summary>
''' The settings file Settings_VelviLin.json: written when the window closes, read when it loads,
''' and an older flat layout converted on reading.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingsWrittenAtCloseAreReadAtStart()
        EnsureWorkingPath()
        Using form As New FormFirst()
            ResetProgramState()
            ' Set after ResetProgramState; the save below writes to this global path and the read
            ' takes the same value, keeping the round trip inside the temporary folder.
            SettingsFile = Path.Combine(NewTempFolder(), "Settings_VelviLin.json")
            With AppSettings
                .General.Language = "German"
                .General.QuantityIndex = 13
                .QDAS.QdasIdFrom = New List(Of String) From {"K2001", "K2003", ""}
                .QDAS.IdSeparator = "_"
                .PCDMIS.MinimizeToTray = True
                .Advanced.DecimalPlaces = 4
                .ASCII.AsciiConfigFile = "D:\Designs\report.json"
                .EXCEL.ExcelConfigFile = "D:\Designs\sheet.json"
                .Import = ImportType.QDAS
            End With

            ' SaveSettingsBeforeClose is a non-public instance method, so it is found by
            ' reflection and invoked with no arguments; if it is renamed, GetMethod returns
            ' Nothing and Invoke throws.
            GetType(FormFirst).GetMethod("SaveSettingsBeforeClose", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, Nothing)
            ' Replacing the global AppSettings object means the asserts can only see values that
            ' went through the file.
            AppSettings = JsonHandling.GetAppSettings(SettingsFile)

            With AppSettings
                Assert.Equal("German", .General.Language)
                Assert.Equal(13, .General.QuantityIndex)
                Assert.Equal({"K2001", "K2003", ""}, .QDAS.QdasIdFrom)
                Assert.Equal("_", .QDAS.IdSeparator)
                Assert.True(.PCDMIS.MinimizeToTray)
                Assert.Equal(4, .Advanced.DecimalPlaces)
                Assert.Equal("D:\Designs\report.json", .ASCII.AsciiConfigFile)
                Assert.Equal("D:\Designs\sheet.json", .EXCEL.ExcelConfigFile)
                ' The run's import type is not kept, and the window, which the file does not
                ' hold, is given a place so that SetWindow can use it.
                Assert.Equal(ImportType.Null, .Import)
                Assert.NotNull(.General.AppWindow)
            End With
        End Using
    End Sub

    <Fact>
    Public Sub OldLayoutSettingsFileIsConverted()
        ResetProgramState()
        Dim settingsFile = Path.Combine(NewTempFolder(), "Settings_VelviLin.json")
        ' The older layout puts nearly everything under General and the Excel values under
        ' ExcelReportSetup, with no QDAS, PCDMIS or Advanced sections; the doubled backslashes are
        ' JSON escapes, so the stored path is D:\old\ascii.json.
        File.WriteAllText(settingsFile,
            "{""VelviLin"": {" &
            " ""General"": {""Language"": ""French"", ""DateFormat"": ""dd.MM.yyyy"", ""MinimizeToTray"": true, ""PcdCmdMode"": 2," &
            "  ""MultiLineComments"": false, ""UseAxisLetter"": false, ""DecimalPlaces"": 5, ""ActionLimit"": ""80""," &
            "  ""QuantityIndex"": 31, ""QdasIdFrom"": [""K2002"", """", """"], ""IdSeparator"": ""-"", ""OutputTPAxisOnly"": true," &
            "  ""AppWindow"": {""Height"": 700, ""Width"": 1200, ""LocX"": 10, ""LocY"": 20}}," &
            " ""ASCII"": {""AsciiConfigFile"": ""D:\\old\\ascii.json""}," &
            " ""ExcelReportSetup"": {""ExcelColumnFormat"": true, ""ExcelConfigFile"": ""D:\\old\\excel.cfg""}}}")

        ' Read into a local, so the global AppSettings is not touched.
        Dim settings = JsonHandling.GetAppSettings(settingsFile)

        ' Expected moves: QdasIdFrom and IdSeparator go to QDAS; MinimizeToTray, PcdCmdMode,
        ' MultiLineComments and OutputTPAxisOnly go to PCDMIS; UseAxisLetter, DecimalPlaces and
        ' ActionLimit go to Advanced; ExcelReportSetup becomes EXCEL.
        With settings
            Assert.Equal("French", .General.Language)
            Assert.Equal("dd.MM.yyyy", .General.DateFormat)
            Assert.Equal(31, .General.QuantityIndex)
            Assert.Equal(1200, .General.AppWindow.Width)
            Assert.Equal(20, .General.AppWindow.LocY)
            Assert.Equal({"K2002", "", ""}, .QDAS.QdasIdFrom)
            Assert.Equal("-", .QDAS.IdSeparator)
            Assert.True(.PCDMIS.MinimizeToTray)
            Assert.Equal(2, .PCDMIS.PcdCmdMode)
            Assert.False(.PCDMIS.MultiLineComments)
            Assert.True(.PCDMIS.OutputTPAxisOnly)
            Assert.False(.Advanced.UseAxisLetter)
            Assert.Equal(5, .Advanced.DecimalPlaces)
            ' ActionLimit stays the string "80" and is not turned into a number.
            Assert.Equal("80", .Advanced.ActionLimit)
            Assert.Equal("D:\old\ascii.json", .ASCII.AsciiConfigFile)
            Assert.True(.EXCEL.ExcelColumnFormat)
            Assert.Equal("D:\old\excel.cfg", .EXCEL.ExcelConfigFile)
        End With
    End Sub

    ''' <summary>
    ''' A settings file that is missing or empty gives the default settings, with every section
    ''' there, and no message.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub MissingOrEmptySettingsFileGivesDefaults(fileExists As Boolean)
        ResetProgramState()
        Dim settingsFile = Path.Combine(NewTempFolder(), "Settings_VelviLin.json")
        ' With False no file exists; with True it is zero bytes long. Both cases must give the
        ' same defaults.
        If fileExists Then File.WriteAllText(settingsFile, "")

        Dim settings = JsonHandling.GetAppSettings(settingsFile)

        Assert.Equal("English", settings.General.Language)
        Assert.Equal(3, settings.Advanced.DecimalPlaces)
        Assert.Equal("...", settings.ASCII.AsciiConfigFile)
        ' These checks require the sections to be created even though the file supplied none of
        ' them.
        Assert.NotNull(settings.QDAS)
        Assert.NotNull(settings.PCDMIS)
        Assert.NotNull(settings.EXCEL)
        Assert.NotNull(settings.General.AppWindow)
    End Sub

End Class
