Imports VelviLin.Mdl_Declarations
Imports VelviLin.Mdl_Language
Imports VelviLin.Mdl_Extensions
Imports System.Resources
Imports Engine_PCDLRN.License
Imports Engine

''' <summary>
''' Gathers everything the licence engine needs into one MSGBoxComments_ApplicationInformations
''' object: file location, code keys, paths, version, fixed English messages, localized dialog
''' labels, main form, logo and layout. AllLicenseInformations is the single entry point. It fills
''' the object the caller passes in and hands the same object back. Labels come from LangString by
''' key, so each key must exist in the language resources. Any exception is reported through
''' WriteErrorMessage, and the function then returns Nothing.
''' </summary>
Module Mdl_Informations

    ''' <summary>
    ''' Because infos is ByRef, the caller's object is changed in place as well as returned. If an
    ''' exception occurs partway through, the fields set before it stay set, yet the result is
    ''' Nothing, so callers must check for Nothing rather than rely on the argument.
    ''' </summary>
    Public Function AllLicenseInformations(ByRef infos As MSGBoxComments_ApplicationInformations) As MSGBoxComments_ApplicationInformations
        ' Holds a fixed True and is only used to pick the CPU label further down.
        Dim Is64bit As Boolean = True
        Try
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Zur Erinnerung --->
            ' Teile dem Engine agen, wo die Lizenz-/Lizenzanforderungsdatei liegt. <-------------------------------------------------------------------------
            ' Uebergebe nach Moeglichkeit immer den Namen der Anwendung <-------------------------------------------------------------------------------
            ' Dieser Name muss nicht zwangsweise mit dem Namen der Anwendung/assembly übereinstimmen
            ' Dieser Name darf dann aber bei der Lizezrerstellung nicht geändert werden, 
            ' weil er in der Lizenz/Lizenzanforderung gespeichert wird. und als eindeutiger Key benötigt wird
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            infos.LicenseOrLicenseRequestFile = LicFileName ' Lizenzdatei '
            ' A fixed numeric code passed to the engine together with the file name; it is set
            ' nowhere else in this module.
            infos.CodeKeyForReadLicenseOrLicenseRequest = 200 ' Codierungscode <--------------------- 
            ' Startup path of the running executable, for example "C:\Tools" without a trailing
            ' separator.
            infos.ApplicationPath = Application.StartupPath ' aktueller Pfad der ausführbaren Datei 
            infos.FolderAlleUserSettings = WorkingPath ' Einstellungsverzeichnis für alle Benutzer
            ' Die Pfade müssen immer mit einem "\"  enden
            If Not infos.ApplicationPath.EndsWith("\") Then infos.ApplicationPath &= "\"
            ' Each path gets a backslash appended only when it lacks one, so "C:\Tools" becomes
            ' "C:\Tools\" while "C:\Tools\" is left unchanged, never doubled.
            If Not infos.FolderAlleUserSettings.EndsWith("\") Then infos.FolderAlleUserSettings &= "\"
            ' Ist der DEBUG MODE aktiv ?
            infos.DebugMode = DebugMode
            ' A second hard-coded key handed to the engine; the text for a mismatch is
            ' CommentFalseSoftwareCodeKey below.
            infos.SoftwareCodeKey = 140509
            ' Ueberpruefe immer anhand der Major Version <---------------------
            infos.ApplicationMajorVersion = LicenseVersion
            ' Eigene Texte 
            infos.CommentApplicationMajorVersionIsHigherThanInLicense = "The license you are using is not matching to the product"
            ' These messages are plain English literals, unlike the dialog labels below, which go
            ' through LangString.
            infos.CommentExpiryDateExceeded = "Expiry Date Exceeded"
            ' Prefix of a sentence whose suffix is CommentExpiryDateWillBeExceeded2; joined around
            ' a count of 5 they read "The license will expire in 5 day(s).".
            infos.CommentExpiryDateWillBeExceeded1 = "The license will expire in "
            infos.CommentExpiryDateIsExceeded = "The license is expire since "
            infos.CommentExpiryDateWillBeExceeded2 = " day(s)."
            infos.CommentFalsePortlockID = "Portlock ID doesn't match to the license"
            infos.CommentFalseSoftwareCodeKey = "Wrong Software Code Key"
            ' The title follows the assembly name, so renaming the assembly changes every licence
            ' message title.
            infos.CommentTitle = My.Application.Info.AssemblyName
            infos.CommentItIsNotALicenseFile = "It is not a license file"
            ' MsgBox
            infos.MSGBOXInfoPCDMISHasToBeStarted = "PC-DMIS has to be started!"
            ' Sprachkomponenten
            With infos.LanguageStrings
                ' Every label is looked up by resource key with the same False argument. The
                ' trailing comments give the English wording, and a key missing from the resources
                ' affects only that one label.
                .Lizenz1 = LangString("License_InfoFor", False) '"License Information about "
                .Lizenz2 = LangString("License_OK", False) '"Ok"
                .Lizenz3 = LangString("License_CreateRequest", False) '"Create License Request"
                .LicenseRequest1 = LangString("License_Request", False) '"Licence Request"
                .LicenseRequest2 = LangString("License_Customer", False) '"Customer" 'Eigentuemer
                .LicenseRequest3 = LangString("License_Company", False) '"Company" 'Firma
                .LicenseRequest4 = LangString("License_City", False) '"City"
                .LicenseRequest5 = LangString("License_Type", False) '"Type" 'Lizenztyp 
                .LicenseRequest6 = LangString("License_Demo", False) '"Demo"
                .LicenseRequest7 = LangString("License_Permanent", False) '"Permanent"
                .LicenseRequest8 = LangString("License_Order", False) '"Order No." 'Bestellnummer 
                .LicenseRequest9 = LangString("License_Send", False) '"Send"
                .LicenseRequest10 = LangString("License_Create", False) '"Create"
                .LicenseRequest11 = LangString("License_Exit", False) '"Exit"
                .LicenseRequest12 = LangString("License_Options", False) '"Options"
                .LicenseRequest13 = LangString("License_Single", False) '"Single"
                .LicenseRequest14 = LangString("License_Floating", False) '"Floating"
                .LicenseRequest15 = LangString("License_Subscription", False) '"Subscription" 'Abo

                .LicenseRequest16 = LangString("License_Street", False) '"Street"
                .LicenseRequest17 = LangString("License_Zip", False) '"Zip"
                .LicenseRequest18 = LangString("License_PcdLicense", False) '"PCD-License"
                .LicenseRequest19 = LangString("License_Required", False) '"is required"
                .LicenseRequest20 = LangString("License_DataMissing", False) '"Data Missing"
                .LicenseRequest21 = LangString("License_RequestCreated", False) '"Request created"

                ' The option list is fixed and not localized; it always holds exactly these two
                ' entries in this order.
                .AdditionalOptions = New List(Of String) From {"PC-DMIS", "QUINDOS"}

                .InfoUeber0 = LangString("Info_About", False) '"About"
                .InfoUeber1 = LangString("Info_Ok", False) '"Ok"
                .InfoUeber2 = LangString("Info_General", False) '"General"
                .InfoUeber3 = LangString("Info_LicenseInfo", False) '"License Information"
                .InfoUeber4 = LangString("Info_LicenseFor", False) '"License for" 'Lizenznehmer
                .InfoUeber5 = LangString("Info_City", False) '"City"
                .InfoUeber6 = LangString("Info_LicenseType", False) '"License Type"
                .InfoUeber7 = LangString("Info_ExpireDate", False) '"Expire Date"
                .InfoUeber8 = LangString("Info_License", False) '"License"
                .InfoUeber9 = LangString("Info_Order", False) '"Order" 'Bestellnummer
                .InfoUeber10 = LangString("Info_LicenseVersion", False) '"License Version"
                .InfoUeber11 = LangString("Info_LicenseExtent", False) '"License Extend"
                .InfoUeber12 = LangString("Info_Single", False) '"Single"
                .InfoUeber13 = LangString("Info_Factory", False) '"Factory"
                .InfoUeber14 = LangString("Info_Enterprise", False) '"Enterprise"
                .InfoUeber15 = LangString("Info_Demo", False) '"Demo"
                .InfoUeber16 = LangString("Info_Permanent", False) '"Permanent"
                .InfoUeber17 = LangString("Info_Unlimited", False) '"Unlimited" 'Unlimitiert
                .InfoUeber18 = LangString("Info_DevelopedBy", False) '"Developed by"
                .InfoUeber19 = LangString("Info_Hxg", False)
                .InfoUeber20 = LangString("Info_HxgAddress", False)
                .InfoUeber21 = LangString("Info_PcdVersion", False) '"PC-DMIS Version: "
                .InfoUeber22 = LangString("Info_PcdNext", False) '"PC-DMIS is not started. Please start PC-DMIS and refresh application."
                .InfoUeber23 = LangString("Info_Claim", False)
                .InfoUeber24 = LangString("Info_Created", False)
                .InfoUeber25 = LangString("Info_Subscription", False) '"Subscription" 'Abo

                ' Boolean.ToString yields the text "True" or "False", not a localized word.
                .InfoUeberIsBETAVersion = IsBeta.ToString
                ' Is64bit is always True, so this reads as: a 64-bit process shows "x64",
                ' otherwise "x86".
                If Environment.Is64BitProcess = Is64bit Then .InfoUeberUsedCPU = "x64" Else .InfoUeberUsedCPU = "x86"
            End With
            ' Hands over the application's main form instance from the shared declarations.
            infos.MainForm = FormFirst
            ' False keeps the transparent background; True would switch the forms to a white one.
            infos.LayoutOptionLight = False ' Formulare in hellem Layout anzeigen True=weisser Hintergrund ; False=Hintergrund steht auf Transparent
            infos.PictureLogo = My.Resources.HexLogo
            ' No additional picture is supplied, so only the logo is set.
            infos.PictureAdditional = Nothing
            ' Zoom scales the image to fit while keeping its aspect ratio.
            infos.LogoImageLayout = ImageLayout.Zoom
            infos.AdditionalImageLayout = ImageLayout.Zoom
            ' Top and Left of 0 place the window at the top-left corner of the screen.
            infos.Window.Top = 0
            infos.Window.Left = 0

            ' --- alles fertig, Informationen inklusive der Sprachvariablen an Lizenz Informationen übergeben ---
            Return infos
        Catch ex As Exception
            ' Reports the exception with a Hand icon under the method's name; execution then
            ' continues to the Return below.
            WriteErrorMessage(ex, True, "AllLicenseInformations", MessageBoxIcon.Hand)
        End Try
        ' Reached only after an exception, since the success path returns from inside the Try.
        Return Nothing
    End Function


End Module
