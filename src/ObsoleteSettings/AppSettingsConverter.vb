Namespace ObsoleteSettings
    ''' <summary>
    ''' Top-level container of the obsolete layout; its single VelviLin property holds every
    ''' section, so SettingsConverter works from ApplicationSettings rather than from Root.
    ''' </summary>
    Public Class Root

        Sub New()

        End Sub

        Sub New(clsAppSettings As ApplicationSettings)
            Me.VelviLin = clsAppSettings
        End Sub
        Public Property VelviLin As ApplicationSettings

    End Class

    ''' <summary>
    ''' Obsolete grouping: everything except the two report config files sits flat in General, and
    ''' ConvertAppSettings splits it across several new sections.
    ''' </summary>
    Public Class ApplicationSettings
        Public Property General As General

        Public Property ASCII As ASCII

        Public Property ExcelReportSetup As ExcelReportSetup

        Sub New()

        End Sub

        Sub New(general As General, ascii As ASCII, excelReportSetup As ExcelReportSetup)
            Me.General = general
            Me.ExcelReportSetup = excelReportSetup
            Me.ASCII = ascii
        End Sub
    End Class

    ''' <summary>
    ''' Property initializers give the defaults for any General built by either constructor; the
    ''' Window overload sets only AppWindow and leaves the rest at these values.
    ''' </summary>
    Public Class General
        Public Sub New()

        End Sub

        Public Sub New(appWindow As Window)
            Me.AppWindow = appWindow
        End Sub

        Public Property Language As String = "English"

        Public Property DateFormat As String = "yyyy-MM-dd"

        Public Property ThemeLight As Boolean

        Public Property MinimizeToTray As Boolean

        Public Property PcdCmdMode As Short = 0

        Public Property ShowProgress As Boolean

        Public Property MultiLineComments As Boolean = True

        Public Property UseAxisLetter As Boolean = True

        Public Property AxLetterExtended As Boolean

        Public Property DecimalPlaces As Integer = 3

        Public Property ActionLimit As String = ""

        Public Property HeaderType As Short = 0

        Public Property QuantityIndex As Integer = 0

        ''' <summary>
        ''' Has no initializer, so it stays Nothing unless assigned, and ConvertAppSettings passes
        ''' that Nothing straight into the new QDAS section.
        ''' </summary>
        Public Property QdasIdFrom As List(Of String)

        Public Property IdSeparator As String = "."

        Public Property AlwaysAllCharacteristics As Boolean = True

        Public Property OutputTPAxisOnly As Boolean = False

        ''' <summary>
        ''' Also has no initializer; a General built with the parameterless constructor has a
        ''' Nothing AppWindow, which makes the window mapping in ConvertAppSettings throw and fall
        ''' back to defaults.
        ''' </summary>
        Public Property AppWindow As Window
    End Class

    Public Class Window
        Public Property Height() As Integer = 600

        Public Property Width() As Integer = 1000

        Public Property LocX As Integer = 0

        Public Property LocY As Integer = 0
    End Class

    Public Class ExcelReportSetup

        Public Property ExcelColumnFormat As Boolean

        Public Property ExcelConfigFile() As String = "..."
    End Class

    Public Class ASCII
        Public Property AsciiConfigFile() As String = "..."
    End Class


    ''' <summary>
    ''' Converts an obsolete ApplicationSettings into the current Root; the one-argument constructor
    ''' converts at once and keeps the result in NewSettings, while the parameterless one leaves
    ''' NewSettings as Nothing.
    ''' </summary>
    Public Class SettingsConverter


        Sub New()

        End Sub

        Sub New(oldSettings As ApplicationSettings)
            Me.NewSettings = ConvertAppSettings(oldSettings)
        End Sub

        Public Property NewSettings As VelviLin.Root

        ''' <summary>
        ''' Qualified VelviLin names refer to the current layout in the enclosing namespace; inside
        ''' ObsoleteSettings an unqualified Root or General would bind to the obsolete classes of
        ''' this file.
        ''' </summary>
        Public Function ConvertAppSettings(oldSettings As ApplicationSettings) As VelviLin.Root

            Dim newSettings As VelviLin.Root

            Try
                ' Old General values are spread out: QdasIdFrom and IdSeparator go to QDAS, tray,
                ' command mode, comments and TP axis output go to PCDMIS, progress, axis letters,
                ' decimals and action limit go to Advanced, and the config files go to ASCII and
                ' EXCEL.
                newSettings = New VelviLin.Root With {
                    .VelviLin = New VelviLin.ApplicationSettings With {
                        .General = New VelviLin.General With {
                            .AppWindow = New VelviLin.Window With {
                                .Height = oldSettings.General.AppWindow.Height,
                                .Width = oldSettings.General.AppWindow.Width,
                                .LocX = oldSettings.General.AppWindow.LocX,
                                .LocY = oldSettings.General.AppWindow.LocY
                            },
                             .ThemeLight = oldSettings.General.ThemeLight,
                             .Language = oldSettings.General.Language,
                             .DateFormat = oldSettings.General.DateFormat,
                             .HeaderType = oldSettings.General.HeaderType,
                             .QuantityIndex = oldSettings.General.QuantityIndex,
                             .AlwaysAllCharacteristics = oldSettings.General.AlwaysAllCharacteristics
                        },
                    .QDAS = New UcQDAS() With {
                            .QdasIdFrom = oldSettings.General.QdasIdFrom,
                            .IdSeparator = oldSettings.General.IdSeparator
                        },
                    .PCDMIS = New UcPCDMIS With {
                            .OutputTPAxisOnly = oldSettings.General.OutputTPAxisOnly,
                            .MultiLineComments = oldSettings.General.MultiLineComments,
                            .MinimizeToTray = oldSettings.General.MinimizeToTray,
                            .PcdCmdMode = oldSettings.General.PcdCmdMode
                        },
                    .Advanced = New Advanced() With {
                            .ShowProgress = oldSettings.General.ShowProgress,
                            .UseAxisLetter = oldSettings.General.UseAxisLetter,
                            .AxLetterExtended = oldSettings.General.AxLetterExtended,
                            .DecimalPlaces = oldSettings.General.DecimalPlaces,
                            .ActionLimit = oldSettings.General.ActionLimit
                        },
                    .ASCII = New UcASCII() With {.AsciiConfigFile = oldSettings.ASCII.AsciiConfigFile},
                    .EXCEL = New UcEXCEL With {
                            .ExcelColumnFormat = oldSettings.ExcelReportSetup.ExcelColumnFormat,
                            .ExcelConfigFile = oldSettings.ExcelReportSetup.ExcelConfigFile
                        }
                    }
                }


            Catch ex As Exception
                ' Any failure, such as a Nothing General, ASCII, ExcelReportSetup or AppWindow
                ' raising NullReferenceException while the initializer reads it, goes to
                ' WriteErrorMessage without rethrowing.
                ex.WriteErrorMessage(False, "ConvertAppSettings", Windows.Forms.MessageBoxIcon.Error)
                ' The jump skips the Return of newSettings, which is never assigned when the
                ' initializer throws.
                GoTo NewRoot
            End Try

            Return newSettings
NewRoot:
            ' Fallback built only from parameterless constructors, so each new section carries its
            ' own defaults and nothing from the old settings survives, not even values read before
            ' the failure.
            Return New VelviLin.Root(New VelviLin.ApplicationSettings(New VelviLin.General(New VelviLin.Window), New UcQDAS, New UcPCDMIS, New Advanced, New UcASCII, New UcEXCEL))
        End Function


    End Class
End Namespace
