' Fills the license and about-box settings object with what the license dialog needs: the license
' file name and key numbers, the program and settings folders, the version, fixed English
' messages, captions in the current UI culture, and the logo and layout options. The function
' changes the object passed by reference and also returns that same object, so a caller can use
' either one. Captions come from LangString, so the UI culture must be chosen before this runs, or
' the texts come out in the previous language.
Imports Engine_PCDLRN.License

Module Mdl_Informations

#Region "Load Common Info"
    ''' <summary>Write Information to a class that sets properties for the Informations (TheQ MSGBox With Logo or Additional Infos)</summary>
    Public Function AllLicenseInformations(ByRef infos As MSGBoxComments_ApplicationInformations) As MSGBoxComments_ApplicationInformations
        Const C_True As Boolean = True
        Try
            Dim rufCode As String = Nothing
            infos.LicenseOrLicenseRequestFile = "VelviLin_License.dat"
            infos.CodeKeyForReadLicenseOrLicenseRequest = 200
            infos.ApplicationPath = Application.StartupPath
            infos.FolderAlleUserSettings = WorkingPath
            ' Both folders are made to end in a backslash so a file name can be appended directly;
            ' for example a startup path of C:\Tools becomes C:\Tools\, while C:\Tools\ is left as
            ' it is.
            If Not infos.ApplicationPath.EndsWith("\") Then
                infos.ApplicationPath += "\"
            End If

            If Not infos.FolderAlleUserSettings.EndsWith("\") Then
                infos.FolderAlleUserSettings += "\"
            End If

            'map debug mode to license infos
            infos.DebugMode = DebugMode

            'standard code key
            infos.SoftwareCodeKey = 140509

            infos.ApplicationMajorVersion = LicenseVersion

            infos.CommentApplicationMajorVersionIsHigherThanInLicense = "The license you are using is not matching to the product"
            infos.CommentExpiryDateExceeded = "Expiry Date Exceeded"
            ' These two strings read as a prefix and a suffix around a day count, for example "The
            ' license will expire in " then 5 then " day(s).".
            infos.CommentExpiryDateWillBeExceeded1 = "The license will expire in "

            infos.CommentExpiryDateIsExceeded = "The license is expire since "
            infos.CommentExpiryDateWillBeExceeded2 = " day(s)."

            infos.CommentFalsePortlockID = "Portlock ID doesn't match to the license"

            infos.CommentFalseSoftwareCodeKey = "Wrong Software Code Key"

            ' The dialog title is the assembly name, not the localized form caption that FormTitle
            ' builds.
            infos.CommentTitle = My.Application.Info.AssemblyName

            infos.CommentItIsNotALicenseFile = "It is not a license file"

            ' The messages above are fixed English and do not follow UICulture, unlike the
            ' LanguageStrings captions below.
            infos.MSGBOXInfoPCDMISHasToBeStarted = "PC-DMIS has to be started!"

            ''' <Language Strings>
            '! ACTIVATE THE USING LANGUAGE SETTINGS !
            '! InfoHelp'Page in Option at Forms !

            With infos.LanguageStrings
                'License
                .Lizenz1 = LangString("License_InfoFor")
                ' Each caption goes through LangString in the culture held by UICulture, so a
                ' missing resource key leaves that property Nothing instead of raising an error.
                .Lizenz2 = LangString("License_OK")
                .Lizenz3 = LangString("License_CreateRequest")

                'LicenseRequest
                .LicenseRequest1 = LangString("License_Request")
                .LicenseRequest2 = LangString("License_Customer")
                .LicenseRequest3 = LangString("License_Company")
                .LicenseRequest4 = LangString("License_City")
                .LicenseRequest5 = LangString("License_Type")
                .LicenseRequest6 = LangString("License_Demo")
                .LicenseRequest7 = LangString("License_Permanent")
                .LicenseRequest8 = LangString("License_Order")
                .LicenseRequest9 = LangString("License_Send")
                .LicenseRequest10 = LangString("License_Create")
                .LicenseRequest11 = LangString("License_Exit")
                .LicenseRequest12 = LangString("License_Options")
                .LicenseRequest13 = LangString("License_Single")
                .LicenseRequest14 = LangString("License_Floating")
                .LicenseRequest15 = LangString("License_Subscription")
                .LicenseRequest16 = LangString("License_Street")
                .LicenseRequest17 = LangString("License_Zip")

                ' The order of this list matters: XlsDesignTypeList uses each license option
                ' number as an index into it. For example option 2 selects "{XlDesign1}", and the
                ' braces are stripped there.
                .AdditionalOptions = New List(Of String)({"PC-DMIS", "QUINDOS", "{XlDesign1}"})

                'InfoHelpPage
                .InfoUeber0 = LangString("Info_About")
                .InfoUeber1 = LangString("Info_Ok")
                .InfoUeber2 = LangString("Info_General")
                .InfoUeber3 = LangString("Info_LicenseInfo")
                .InfoUeber4 = LangString("Info_LicenseFor")
                .InfoUeber5 = LangString("Info_City")
                .InfoUeber6 = LangString("Info_LicenseType")
                .InfoUeber7 = LangString("Info_ExpireDate")
                .InfoUeber8 = LangString("Info_License")
                .InfoUeber9 = LangString("Info_Order")
                .InfoUeber10 = LangString("Info_LicenseVersion")
                .InfoUeber11 = LangString("Info_LicenseExtent")
                .InfoUeber12 = LangString("Info_Single")
                .InfoUeber13 = LangString("Info_Factory")
                .InfoUeber14 = LangString("Info_Enterprise")
                .InfoUeber15 = LangString("Info_Demo")
                .InfoUeber16 = LangString("Info_Permanent")
                .InfoUeber17 = LangString("Info_Unlimited")
                .InfoUeber18 = LangString("Info_DevelopedBy")
                .InfoUeber19 = LangString("Info_Hxg")
                .InfoUeber20 = LangString("Info_HxgAddress")
                .InfoUeber21 = LangString("Info_PcdVersion")
                .InfoUeber22 = LangString("Info_PcdNext")
                .InfoUeber23 = LangString("Info_Claim")
                .InfoUeber24 = LangString("Info_Created")
                .InfoUeber25 = LangString("Info_Subscription")

                ' True when the main form's current caption contains BETA, which FormTitle appends
                ' when asked, so the caption must be set before this call.
                .InfoUeberIsBETAVersion = FormFirst.Text.Contains("BETA")

                ' Reports the bitness of the running process, not of the operating system, so a
                ' 32-bit process on 64-bit Windows shows x86.
                If Not Environment.Is64BitProcess Then
                    .InfoUeberUsedCPU = "x86"
                Else
                    .InfoUeberUsedCPU = "x64"
                End If
            End With
            ''' </Language Strings>

            infos.MainForm = FormFirst

            infos.LayoutOptionLight = False
            ' Only the logo image is set; the additional picture stays empty, and both use zoom
            ' layout.
            infos.PictureLogo = My.Resources.LogoWhite
            infos.PictureAdditional = Nothing
            infos.LogoImageLayout = ImageLayout.Zoom
            infos.AdditionalImageLayout = ImageLayout.Zoom
            infos.Window.Top = 0
            infos.Window.Left = 0
            ' This is the same object the caller passed in by reference.
            Return infos

        Catch ex As Exception
            ' On any exception, including infos being Nothing at the first assignment, the error
            ' goes to WriteErrorMessage and the function returns Nothing, while infos may still
            ' hold the values set before the failure.
            Call WriteErrorMessage(ex, True, Nothing)
        End Try

        Return Nothing
    End Function

#End Region

End Module
