Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace JsonHandling

    ''' <summary>
    ''' Reads and writes the settings file and the design files as JSON.
    ''' </summary>
    Public Module Mdl_JsonHandling

        ''' <summary>
        ''' Reads the application settings (layout Root{VelviLin}) from settingsFile. A file in the
        ''' old flat layout (General, ASCII, ExcelReportSetup) is converted by the SettingsConverter.
        ''' With defaultSettings True, or when the file is missing or unreadable, the defaults are
        ''' returned. Sections missing from the file get their defaults, and a window the file does
        ''' not hold is placed on the screen with the index screen.
        ''' </summary>
        Public Function GetAppSettings(settingsFile As String, Optional defaultSettings As Boolean = False, Optional screen As Integer = 0) As ApplicationSettings
            Dim settings As ApplicationSettings = Nothing
            Try
                If Not defaultSettings AndAlso File.Exists(settingsFile) Then
                    Dim json As JObject = JObject.Parse(File.ReadAllText(settingsFile))
                    If json.SelectToken("VelviLin.ExcelReportSetup") IsNot Nothing Then
                        Dim oldRoot = json.ToObject(Of ObsoleteSettings.Root)()
                        settings = New ObsoleteSettings.SettingsConverter(oldRoot.VelviLin).NewSettings.VelviLin
                    Else
                        settings = json.ToObject(Of Root)()?.VelviLin
                    End If
                End If
            Catch ex As Exception
                ex.WriteErrorMessage(False, NameOf(GetAppSettings), MessageBoxIcon.Error)
            End Try

            If settings Is Nothing Then settings = New ApplicationSettings
            With settings
                If .General Is Nothing Then .General = New General
                If .QDAS Is Nothing Then .QDAS = New UcQDAS
                If .PCDMIS Is Nothing Then .PCDMIS = New UcPCDMIS
                If .Advanced Is Nothing Then .Advanced = New Advanced
                If .ASCII Is Nothing Then .ASCII = New UcASCII
                If .EXCEL Is Nothing Then .EXCEL = New UcEXCEL
                If .General.AppWindow Is Nothing Then
                    Dim area = Windows.Forms.Screen.AllScreens(Math.Min(Math.Max(screen, 0), Windows.Forms.Screen.AllScreens.Length - 1)).WorkingArea
                    .General.AppWindow = New Window With {.LocX = area.X, .LocY = area.Y}
                End If
            End With
            Return settings
        End Function

        ''' <summary>
        ''' Reads a JSON file into a T; Nothing when the file can't be read.
        ''' </summary>
        Public Function ReadJsonFile(Of T)(jsonFile As String) As T
            Try
                Return JsonConvert.DeserializeObject(Of T)(File.ReadAllText(jsonFile))
            Catch ex As Exception
                ex.WriteErrorMessage(False, NameOf(ReadJsonFile), MessageBoxIcon.Error)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes obj to jsonFile as indented JSON. With showMsg a failure is also shown to the user.
        ''' </summary>
        Public Function WriteJsonFile(Of T)(jsonFile As String, obj As T, Optional showMsg As Boolean = False) As Boolean
            Try
                File.WriteAllText(jsonFile, JsonConvert.SerializeObject(obj, Formatting.Indented))
                Return True
            Catch ex As Exception
                ex.WriteErrorMessage(showMsg, NameOf(WriteJsonFile), MessageBoxIcon.Error)
            End Try
            Return False
        End Function

    End Module

End Namespace
