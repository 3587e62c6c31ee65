' Wires the main frame's ribbon commands to their actions, opens desktop add-ons and runs the
' license checks. OnApplicationToolClick compares the clicked tool key with resource strings and
' fixed keys, then hands off to license activation, the event log, help, URLs or OpenDesktopAddon.
' BuildAddonsMenuButton creates the add-on menu items whose keys end in a module GUID.
' OpenDesktopAddon parses that GUID, merges the add-on's template and input values into one
' configuration, and starts an import. The license methods share the validator from
' GetLicenseValidator and write to _borrowType, _isSettingsLoaded and the main frame's
' LicenseInfo.
Imports App.Crypto.Core
Imports App.Localization
Imports App.Runtime.Flags
Imports CryptoSetup
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Developer.Desktop.Loader
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Editor.Core.Template
Imports Belritro.Simplebim.Editor.Desktop.Common
Imports PrimaryKeyProfiles

Namespace Launcher
Partial Friend Class DesktopApplication
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    ''' <summary>
    ''' The branches are tested in order and the first match wins. A key that matches none of them
    ''' is ignored.
    ''' </summary>
    Private Sub OnApplicationToolClick(ByVal sender As DockFrame, ByVal e As ApplicationToolClickEventArgs) Handles _mainFrame.RibbonToolClick
        Dim toolKey = e.ToolKey
        If toolKey = CStr(GetResourceString(9248)) Then
            ActivateLicense()
        ElseIf toolKey = CStr(GetResourceString(9208)) Then
            Process.Start(_websiteUrl)
        ElseIf toolKey = CStr(GetResourceString(9284)) Then
            ShowEventLog(_eventLogItems)
        ElseIf e.ToolKey.StartsWith(CStr(GetResourceString(11058))) Then
            ' Everything after the resource prefix becomes subKey, and the nested branches below
            ' test subKey alone.
            Dim subKey = e.ToolKey.Substring(CStr(GetResourceString(11058)).Length)
            If subKey.StartsWith("OpenFile-") Then
                Dim fileName = subKey.Substring("OpenFile-".Length)
                ' Picking the language that is already set does nothing. A different choice is
                ' only stored in _defaultLanguage, and the info message is shown to the user.
                If fileName <> _defaultLanguage Then
                    _defaultLanguage = fileName
                    Messages.ShowInfo(CStr(GetServiceUser()), LocalizedResources.StringResource15(), GetMainFrame())
                End If
            ElseIf subKey.StartsWith("Ribbon-BimPlayerButton-") Then
                ' What remains is the add-on GUID text written by BuildAddonsMenuButton. For
                ' example, "Ribbon-BimPlayerButton-" followed by a GUID leaves just the GUID.
                Dim key = subKey.Substring("Ribbon-BimPlayerButton-".Length)
                OpenDesktopAddon(key)
            ElseIf subKey = "Ribbon-Application-SwitchConfiguration-Graphisoft-ArchiCAD" Then
                OpenHelp("Ribbon-Application-ConfigurationButton-el.data.connector.archicad")
            ElseIf subKey = "Ribbon-Application-SwitchConfiguration-Autodesk-Revit" Then
                OpenHelp("Ribbon-Application-ConfigurationButton-el.data.connector.revit")
            ElseIf subKey = "SimplebimWebsiteButton" Then
                Process.Start("https://www.modelsuite.example")
            ElseIf subKey = "SimplebimSupportButton" Then
                Process.Start(Override.SupportUrl)
            ElseIf subKey = "SimplebimTutorialsButton" Then
                Process.Start(Override.TutorialVideosUrl)
            ElseIf subKey = "SimplebimAboutButton" Then
                Process.Start("https://www.modelsuite.example/#/about?buildNr=" & CStr(GetSupportEmail()))
            End If
        End If
    End Sub

    Private Sub OnRibbonTabClick(ByVal sender As DockFrame, ByVal e As RibbonTabClickEventArgs) Handles _mainFrame.RibbonTabClick

    End Sub

    Private Sub OpenDesktopAddon(ByVal key As String)
        Try
            ' A key that is not a valid GUID makes the Guid constructor throw. The catch below
            ' reports that as an error.
            Dim frameworkConfiguration = Broker.Frame.ModuleLoader.GetDesktopAddon(New Guid(key))

            If frameworkConfiguration IsNot Nothing Then

                ' An add-on that does not expose a module configuration is skipped without any
                ' message.
                Dim Module1 = TryCast(frameworkConfiguration, IWithModuleConfiguration)
                If Module1 Is Nothing Then
                    Return
                End If
                ' The "Module" entry holds the GUID of the module that runs the import, which is
                ' parsed again at the import call.
                Dim moduleGuid As String = Module1.Configuration.Item("Module").Value

                Dim config As Belritro.Simplebim.Developer.Core.ModuleConfiguration = Nothing
                ' The template key is reset on every call, so a template chosen by an earlier
                ' add-on does not carry over.
                TemplateEngine.ImportTemplateKey = "ifc2x3"
                If Module1.Configuration.Contains("ImportTemplate") Then
                    TemplateEngine.ImportTemplateKey = Module1.Configuration.Item("ImportTemplate").Value
                    ' A configuration is built from the template stack only when the add-on names
                    ' an ImportTemplate. Otherwise config stays Nothing.
                    config = TemplateEngine.GetIfcImportConfigurationFromExcelFileStack(TemplateEngine.ResolveTemplateStackFromExcelFile(CStr(GetTemplateFileName(TemplateEngine.ImportTemplate))))
                End If
                Dim additionalConfig As New Belritro.Simplebim.Developer.Core.ModuleConfiguration
                For Each configItem In Module1.Configuration
                    If configItem.Key.StartsWith("BimPlayerConfigurationInputValue.") Then
                        ' The prefix is removed before the value is added. For example,
                        ' "BimPlayerConfigurationInputValue.Units" is added under the key "Units".
                        AddModuleWithValue(additionalConfig, configItem.Key.Substring("BimPlayerConfigurationInputValue.".Length), configItem.Value)
                    End If
                Next
                ' An empty set of extra values is treated as absent, so the merge below only has
                ' to test for Nothing.
                If additionalConfig.Count = 0 Then
                    additionalConfig = Nothing
                End If
                ' A template with no extra values uses the template configuration. Extra values
                ' with no template keep the extras. With neither, an empty configuration is
                ' created. With both, the template entries are copied into the extras. In every
                ' case the import receives a configuration object, never Nothing.
                If config IsNot Nothing AndAlso additionalConfig Is Nothing Then
                    additionalConfig = config
                ElseIf (config IsNot Nothing AndAlso additionalConfig IsNot Nothing) = False Then
                    If additionalConfig Is Nothing Then
                        additionalConfig = New Belritro.Simplebim.Developer.Core.ModuleConfiguration
                    End If
                Else
                    CopyModuleConfiguration(config, additionalConfig)
                End If
                ' The import gets an empty file path and the module GUID from the "Module" entry.
                Broker.ModelPlayer.CubePlayer.ImportModelFromFile(String.Empty, New Guid(moduleGuid), additionalConfig)
            End If
        Catch ex As Exception
            Application.ReportError("The add-on could not be opened.", ex)
        End Try
    End Sub

    Private Function BuildAddonsMenuButton() As RibbonButton
        Dim nonLocalDesktopAddonModules As New List(Of ModuleInfo)()

        For Each addonInfo As ModuleInfo In CType(Broker.Frame.ModuleLoader, ModuleLoader).DesktopAddonInfoCollection(False)
            ' Only add-ons with a "Module" entry are listed, the same entry that OpenDesktopAddon
            ' reads to start the import.
            If addonInfo.Configuration.Contains("Module") Then
                nonLocalDesktopAddonModules.Add(addonInfo)
            End If
        Next addonInfo

        If nonLocalDesktopAddonModules.Count = 0 Then
            ' When no add-on qualifies, the method returns Nothing instead of an empty menu
            ' button.
            Return Nothing
        Else
            Dim retval As New RibbonButton("Ribbon-BimPlayerButton-", LocalizedResources.StringResource01(), RibbonButtonSize.Large, False, LocalizedResources.BitmapResource02())
            For Each addonInfo As ModuleInfo In nonLocalDesktopAddonModules
                Dim image As Bitmap = Nothing
                If addonInfo.Image IsNot Nothing Then
                    ' The add-on image is copied into a new Bitmap for the menu item. An add-on
                    ' without an image gets an item with no icon.
                    image = New Bitmap(addonInfo.Image)
                End If
                ' The item key is the ribbon prefix plus the add-on GUID. OpenDesktopAddon later
                ' removes the prefix and parses what is left.
                Dim subItem As New RibbonMenuItem(String.Format("Ribbon-BimPlayerButton-{0}", addonInfo.Guid), addonInfo.Name, False, image)
                subItem.ToolTipText = addonInfo.Description
                retval.MenuItems.Add(subItem)

            Next addonInfo
            Return retval
        End If
    End Function

    ''' <summary>
    ''' Returns True only when a validator exists, its result decrypts to flags with A not set, and
    ''' the case of F set with a zero counter does not apply. All messages are written inside one
    ''' report group.
    ''' </summary>
    Private Function ValidateLicense() As Boolean
        Dim result As Boolean = False

        Application.StartReportGroup("Network license check")

        Dim licenseValidator As ILicenseValidator = Nothing
        Dim licenseValidationResult As FeatureFlags

        licenseValidator = GetLicenseValidator()

        If licenseValidator IsNot Nothing Then
            ' The validation result is encrypted text, so it has to be decrypted before the flags
            ' can be read.
            Dim licenseValidationResultInformation As String = CStr(ValidateLicense(licenseValidator))
            Dim licenseDecryptor As CryptoTransformBase
            ' The decryptor is chosen by comparing the application name with a resource string.
            If AppName = CStr(GetResourceString(11536)) Then
                licenseDecryptor = New CryptoKeyHolder()
            Else
                licenseDecryptor = New PrimaryKeyProfile()
            End If
            Dim decryptedInformation As String = licenseDecryptor.DecryptString(licenseValidationResultInformation)
            licenseValidationResult = New FeatureFlags(decryptedInformation)

            ' With flag A set, an information message is reported, the license state is not
            ' loaded, and the result stays False.
            If licenseValidationResult.GetFlagA() Then
                Application.ReportInformation(CStr(GetResourceString(11558)))
            ElseIf licenseValidationResult.GetFlagF() And licenseValidationResult.GetCounter() = 0 Then
                Application.ReportInformation("License feature is not valid. There are most probably technical issues.")
            Else
                ' Only this branch loads the license state and returns True.
                LoadLicenseState(licenseValidator, licenseValidationResult)
                result = True
            End If
        End If

        Application.EndReportGroup()
        Return result
    End Function

    ''' <summary>
    ''' Unlike validation, the activation result is parsed as flags directly, without decryption.
    ''' The license state and configuration are applied only when flag A is clear.
    ''' </summary>
    Private Sub ActivateLicense()
        Dim licenseValidator As ILicenseValidator = Nothing
        Dim licenseValidationResult As FeatureFlags

        licenseValidator = GetLicenseValidator()
        If licenseValidator IsNot Nothing Then
            Dim licenseValidationResultInformation As String = licenseValidator.Activate()
            licenseValidationResult = New FeatureFlags(licenseValidationResultInformation)

            If licenseValidationResult.GetFlagA() = False Then
                LoadLicenseState(licenseValidator, licenseValidationResult)
                ApplyLicenseConfiguration()
            End If
        End If
    End Sub

    ''' <summary>
    ''' eventLogInfoMessage is set on every early return and on failure. When Release returns False,
    ''' the message is whatever Release itself wrote.
    ''' </summary>
    Private Function ReleaseLicense(ByRef eventLogInfoMessage As String) As Boolean
        ' When IsOtherInstanceRunning returns False, nothing is released and a formatted message
        ' is returned.
        If Not IsOtherInstanceRunning() Then
            eventLogInfoMessage = String.Format(LocalizedResources.StringResource23(), AppName)
            Return False
        End If

        Dim licenseValidator As ILicenseValidator = GetLicenseValidator()
        If licenseValidator Is Nothing Then
            eventLogInfoMessage = CStr(FormatStringWithOneArg(LocalizedResources.StringResource22(), AppName))
            Return False
        End If

        Try
            ' A successful release sets _isSettingsLoaded and marks the network license as no
            ' longer borrowed in the frame configuration.
            If licenseValidator.Release(eventLogInfoMessage) Then
                _isSettingsLoaded = True

                GetMainFrame().Configuration.LicenseInfo.NetworkLicenseIsBorrowed = False
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Application.ReportError(LocalizedResources.StringResource21(), ex)
            ' The caller receives the localized error text followed by the exception message.
            eventLogInfoMessage = LocalizedResources.StringResource21() & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as ReleaseLicense but calls ReleaseNetwork. On an exception, the
    ''' message returned is only the exception text.
    ''' </summary>
    Private Function ReleaseNetworkLicense(ByRef eventLogInfoMessage As String) As Boolean
        If Not IsOtherInstanceRunning() Then
            eventLogInfoMessage = String.Format(CStr(GetServiceInfo()), AppName)
            Return False
        End If

        Dim licenseValidator As ILicenseValidator = GetLicenseValidator()

        If licenseValidator Is Nothing Then
            eventLogInfoMessage = String.Format(LocalizedResources.StringResource41(), AppName)
            Return False
        Else
            Try
                If licenseValidator.ReleaseNetwork(eventLogInfoMessage) Then
                    _isSettingsLoaded = True

                    GetMainFrame().Configuration.LicenseInfo.NetworkLicenseIsBorrowed = False
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Application.ReportError(LocalizedResources.StringResource11(), ex)
                eventLogInfoMessage = ex.Message
                Return False
            End Try
        End If

    End Function

    ''' <summary>
    ''' On a successful borrow, the validator's borrow type is stored in _borrowType, the borrow
    ''' controls in the frame are updated, and its additional license info is copied.
    ''' </summary>
    Private Function BorrowNetworkLicense(ByRef label As String) As Boolean
        Dim licenseValidator As ILicenseValidator = GetLicenseValidator()
        If licenseValidator IsNot Nothing Then
            If licenseValidator.BorrowNetwork(label) Then

                _borrowType = licenseValidator.BorrowType
                Dim frameworkConfiguration As FrameConfiguration = GetMainFrame().Configuration
                ' None hides both borrow controls. Application shows only the checkbox, and
                ' Network shows only the button. Each of these two cases leaves the other
                ' control's visibility as it was.
                Select Case _borrowType
                    Case BorrowType.None
                        frameworkConfiguration.LicenseInfo.ShowBorrowLicenseCheckbox = False
                        frameworkConfiguration.LicenseInfo.ShowBorrowLicenseButton = False
                    Case BorrowType.Application
                        frameworkConfiguration.LicenseInfo.ShowBorrowLicenseCheckbox = True
                    Case BorrowType.Network
                        frameworkConfiguration.LicenseInfo.ShowBorrowLicenseButton = True
                End Select
                frameworkConfiguration.LicenseInfo.AdditionalLicenseInfo = licenseValidator.AdditionalLicenseInfo
                ' Setting this local to Nothing only drops the reference, and the changes stay on
                ' the main frame's configuration.
                frameworkConfiguration = Nothing

                Return True
            Else
                Return False
            End If
        Else
            ' With no validator, label is set to a fixed message and the method returns False.
            label = String.Format("No license is used in this session.", AppName)
            Return False
        End If
    End Function

End Class
End Namespace
