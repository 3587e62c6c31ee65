' Builds the whole ribbon layout for the desktop frame by writing into the RibbonConfiguration it
' is given. The application menu's left area gets the built-in file tools, an optional add-ons
' button, a language menu and a help button. Its right area gets two recent-file lists filled from
' application settings. The tab toolbar gets title and about buttons, and the method ends with the
' ordered lists of top model views, workspaces and palettes. The order of the Add calls is the
' order in which items are placed, and several items depend on flags or on override URLs and help
' settings being non-empty.
Imports System.Globalization
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core.Settings
Imports App.Localization
Imports IO = System.IO
Namespace Launcher
Partial Friend Class DesktopApplication
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    ''' <summary>
    ''' When skipAddons is True, only the add-ons button is left out; every other item is configured
    ''' the same way.
    ''' </summary>
    Private Sub ConfigureRibbon(ByVal ribbonConfig As RibbonConfiguration, ByVal skipAddons As Boolean)

        ' Each stored path becomes a list item whose value is the full path and whose caption is
        ' built from FileInfo.Name, the file name without its directory. FileInfo does not require
        ' the file to exist, so stale paths still produce items, but an empty or malformed path
        ' string makes the constructor throw.
        Dim mrupathlist As New List(Of RibbonListItem)()
        For Each s As String In AppSettings.GetStringListValue(ResourceStrings.StringTable.GetString(6282), New List(Of String)).Value
            mrupathlist.Add(New RibbonListItem(s, GetFileNameWithoutExtension(New IO.FileInfo(s).Name)))
        Next

        Dim mrufList As New List(Of RibbonListItem)()
        ' This overload is given two setting keys plus a default. When nothing is stored, the
        ' default empty list leaves this recent list empty rather than failing.
        For Each s As String In AppSettings.GetStringListValue(ResourceStrings.StringTable.GetString(9118), ResourceStrings.StringTable.GetString(6282), New List(Of String)).Value
            mrufList.Add(New RibbonListItem(s, GetFileNameWithoutExtension(New IO.FileInfo(s).Name)))
        Next

        ribbonConfig.StartRibbonMinimized = True
        ' AppName is placed into the {0} slot of the tooltip format string.
        ribbonConfig.AddBuiltInTool(BuiltInRibbonTool.OpenCube, ribbonConfig.ApplicationMenu.ToolAreaLeft).ToolTipText = String.Format(CStr(GetBrokerTertiaryItem()), AppName)

        ' The returned tool is kept so that its tooltip can be set on the next line.
        Dim saveTool As RibbonToolBase = ribbonConfig.AddBuiltInTool(BuiltInRibbonTool.SaveCube, CType(GetToolAreaLeft(GetApplicationMenu(ribbonConfig)), RibbonToolCollection))
        saveTool.ToolTipText = String.Format(LocalizedResources.StringResource35(), AppName)

        ribbonConfig.AddBuiltInTool(BuiltInRibbonTool.RunScript, ribbonConfig.ApplicationMenu.ToolAreaLeft)
        ribbonConfig.AddBuiltInTool(BuiltInRibbonTool.ModelFileInfo, CType(GetToolAreaLeft(ribbonConfig.ApplicationMenu), RibbonToolCollection)).Caption = LocalizedResources.StringResource06()

        ' BeginGroup draws a separator before the New Model tool. The same variable is reused
        ' below for the add-ons button.
        Dim tgmToolGroup As RibbonToolBase = ribbonConfig.AddBuiltInTool(BuiltInRibbonTool.NewModel, ribbonConfig.ApplicationMenu.ToolAreaLeft)
        tgmToolGroup.BeginGroup = True
        SetRibbonToolCaption(tgmToolGroup, GetBrokerQuaternaryItem())
        tgmToolGroup.Description = LocalizedResources.StringResource13()

        If Not skipAddons Then
            ' BuildAddonsMenuButton can return Nothing. In that case no add-ons entry or separator
            ' is added.
            tgmToolGroup = BuildAddonsMenuButton()
            If tgmToolGroup IsNot Nothing Then
                tgmToolGroup.BeginGroup = True
                ribbonConfig.ApplicationMenu.ToolAreaLeft.Add(tgmToolGroup)
            End If
        End If

        Dim cultures As List(Of CultureInfo) = GetAvailableCultures()
        ' The language menu is shown only when there is a real choice; with zero or one culture it
        ' is omitted.
        If cultures.Count > 1 Then
            ' "Language" Menu on the Application Menu
            Dim languageButton As New RibbonButton("AppLanguage", LocalizedResources.StringResource36(), RibbonButtonSize.Standard, False, LocalizedResources.BitmapResource14())
            languageButton.BeginGroup = True
            CType(GetApplicationMenu(ribbonConfig), RibbonApplicationMenu).ToolAreaLeft.Add(languageButton)

            ' Cultures are grouped by language code. A language with a single culture gets one
            ' entry captioned with the neutral language, while a language with several regional
            ' cultures gets one entry per region.
            Dim cultureIsoCodesByLangCode As New Dictionary(Of String, List(Of CultureInfo))
            For Each singleCulture As CultureInfo In cultures
                If Not cultureIsoCodesByLangCode.ContainsKey(singleCulture.TwoLetterISOLanguageName) Then
                    cultureIsoCodesByLangCode.Add(CStr(GetLanguageCode(singleCulture)), New List(Of CultureInfo))
                End If
                cultureIsoCodesByLangCode(singleCulture.TwoLetterISOLanguageName).Add(singleCulture)
            Next
            For Each kvp As KeyValuePair(Of String, List(Of CultureInfo)) In cultureIsoCodesByLangCode
                ' A single culture is captioned by its neutral language. A specific culture such
                ' as de-DE uses its Parent, which is the neutral de, so both cultures would show
                ' the same native and English name.
                If kvp.Value.Count = 1 Then
                    Dim localisingCulture As CultureInfo = kvp.Value(0)
                    Dim localisingIsoCode As String = CStr(GetCultureName(localisingCulture))

                    Dim localisingCultureName As String
                    Dim localisingCultureEnglishName As String
                    If localisingCulture.IsNeutralCulture Then
                        localisingCultureName = localisingCulture.NativeName
                        localisingCultureEnglishName = localisingCulture.EnglishName
                    Else
                        localisingCultureName = localisingCulture.Parent.NativeName
                        localisingCultureEnglishName = localisingCulture.Parent.EnglishName
                    End If
                    ' The entry for the default culture has its caption wrapped by the
                    ' StringResource10 format string, which marks it in the menu.
                    If localisingIsoCode = DefaultCultureName Then
                        localisingCultureName = String.Format(LocalizedResources.StringResource10(), localisingCultureName)
                    End If
                    ' The item name carries the culture code after "AppLanguage_"; the English
                    ' name is passed as the last argument next to the native caption.
                    Dim cultureMenuItem As New RibbonMenuItem(
                        String.Format("AppLanguage_{0}", localisingIsoCode),
                        localisingCultureName,
                        False,
                        localisingCultureEnglishName
                    )

                    languageButton.MenuItems.Add(cultureMenuItem)

                Else

                    ' When a language has several regional variants, each one gets its own entry.
                    ' Its name is "AppLanguage_" plus the full culture name, such as
                    ' "AppLanguage_en-GB", and its caption is the native name.
                    For Each localisingCulture As CultureInfo In kvp.Value
                        Dim localisingIsoCode As String = localisingCulture.Name

                        Dim localisingCultureName As String = localisingCulture.NativeName
                        Dim localisingCultureEnglishName As String = localisingCulture.EnglishName
                        If localisingIsoCode = DefaultCultureName Then
                            localisingCultureName = String.Format(LocalizedResources.StringResource10(), localisingCultureName)
                        End If
                        Dim cultureMenuItem As New RibbonMenuItem(
                            String.Format("AppLanguage_{0}", localisingCulture.Name),
                            localisingCultureName,
                            False,
                            localisingCultureEnglishName
                        )

                        AddRibbonMenuItem(languageButton.MenuItems, cultureMenuItem)
                    Next
                End If
            Next
        End If

        ' Both recent lists are created in the right-hand area, in this order. The direct cast
        ' assumes the built-in MRU tool is a RibbonMruList; any other type would raise
        ' InvalidCastException.
        Dim mrutoolgroup As RibbonToolBase = ribbonConfig.AddBuiltInTool(BuiltInRibbonTool.MruCube, ribbonConfig.ApplicationMenu.ToolAreaRight)
        CType(mrutoolgroup, RibbonMruList).SetInitialItems(mrupathlist)

        mrutoolgroup = CType(AddBuiltInRibbonTool(ribbonConfig, BuiltInRibbonTool.MruCubifier, ribbonConfig.ApplicationMenu.ToolAreaRight), RibbonToolBase)
        Dim mrufListtoolgroup As RibbonMruList = CType(mrutoolgroup, RibbonMruList)

        mrufListtoolgroup.SetInitialItems(mrufList)
        mrufListtoolgroup.Caption = LocalizedResources.StringResource20()
        ' Scope and Name give the second list an identity of its own, separate from the first list
        ' created just above.
        mrufListtoolgroup.Scope = "modelfile"
        mrufListtoolgroup.Name = "RecentModelFileList"

        ' The home tab is switched off here, whatever the value of UseRibbonTab.
        ribbonConfig.UseHomeTab = False
        If UseRibbonTab Then
            If Not String.IsNullOrEmpty(TitleTemplate) Then
                ' The "#version#" placeholder is replaced by BuildNumber. For example, a template
                ' of "Pro #version#" with build 512 gives "Pro 512", and the tooltip then reads
                ' "Version Pro 512".
                Dim titleVersion As String = TitleTemplate.Replace("#version#", BuildNumber.ToString)
                Dim titleButton As New RibbonButton(ResourceStrings.StringTable.GetString(9208), LocalizedResources.StringResource17(), RibbonButtonSize.Large)
                titleButton.ToolTipText = String.Format("Version {0}", titleVersion)
                ribbonConfig.TabItemToolbar.Add(titleButton)
            End If

            ' The about button can only appear when UseRibbonTab is also set, because this check
            ' is nested inside it.
            If ShowExtraTools Then
                ' About button 1: Item in Tab
                Dim versionText As String = DescriptionTemplate.Replace("#version#", BuildNumber.ToString)
                Dim aboutButton As New RibbonButton("TabAboutButton", LocalizedResources.StringResource16(), RibbonButtonSize.Large)
                aboutButton.ToolTipText = String.Format("Version {0}", versionText)
                ribbonConfig.TabItemToolbar.Add(aboutButton)
            End If
        End If

        ' About Button 2: Item in Application Menu
        GetMainFrame().Configuration.Ribbon.Override.ShowAboutInApplicationMenu = True

        ' The button is stored in ApplicationMenuButton rather than a local variable, so other
        ' code in the class can reach it after configuration.
        ApplicationMenuButton = New RibbonButton("AppMenuNew", LocalizedResources.StringResource37(), RibbonButtonSize.Standard, False, LocalizedResources.BitmapResource06())
        ribbonConfig.ApplicationMenu.ToolAreaLeft.Add(ApplicationMenuButton)

        ' This button acts as the parent of the support, update, tutorial and help items that
        ' follow. Its menu therefore grows or shrinks with the override settings.
        Dim menuButton As New RibbonButton("AppMenuExit", LocalizedResources.StringResource26(), RibbonButtonSize.Standard, False, LocalizedResources.BitmapResource16())
        CType(GetApplicationMenu(ribbonConfig), RibbonApplicationMenu).ToolAreaLeft.Add(menuButton)

        ' The support link entry appears only when the override supplies a non-blank URL.
        If Not String.IsNullOrWhiteSpace(Belritro.Simplebim.Editor.Desktop.Common.Override.SupportUrl) Then
            Dim supportUrlItem As New RibbonMenuItem("AppSupportUrl", LocalizedResources.StringResource28(), False, LocalizedResources.BitmapResource16())
            supportUrlItem.ToolTipText = LocalizedResources.xHPEceMABW()
            menuButton.MenuItems.Add(supportUrlItem)

        End If

        ' Unlike the surrounding entries, check-for-updates has no condition and is always added.
        Dim checkUpdatesItem As New RibbonMenuItem("AppCheckUpdates", LocalizedResources.StringResource29(), False, LocalizedResources.BitmapResource18())
        checkUpdatesItem.ToolTipText = LocalizedResources.StringResource33()
        menuButton.MenuItems.Add(checkUpdatesItem)

        ' Tutorial videos
        If Not String.IsNullOrWhiteSpace(Belritro.Simplebim.Editor.Desktop.Common.Override.TutorialVideosUrl) Then
            Dim tutorialVideosItem As New RibbonMenuItem("HelpTutorialVideos", LocalizedResources.pFOE2g9obj(), False, LocalizedResources.BitmapResource20())
            tutorialVideosItem.ToolTipText = LocalizedResources.StringResource34()
            AddRibbonMenuItem(menuButton.MenuItems, tutorialVideosItem)

        End If

        ' The e-mail entry depends on a non-blank support address from the same override object as
        ' the URL entries.
        If Not String.IsNullOrWhiteSpace(Belritro.Simplebim.Editor.Desktop.Common.Override.SupportEmail) Then
            Dim supportEmailItem As New RibbonMenuItem(ResourceStrings.StringTable.GetString(9418), LocalizedResources.Ginx9EyQXp(), False, LocalizedResources.BitmapResource04())
            SetToolTipText(supportEmailItem, LocalizedResources.StringResource31())
            CType(GetMenuItems(menuButton), RibbonMenuItemCollection).Add(supportEmailItem)
        End If

        ' Both help entries are added only when HelpUrl is non-empty. The first one starts a new
        ' group, so the pair is separated from the support entries above.
        If Not String.IsNullOrEmpty(HelpUrl) Then
            Dim helpItem As New RibbonMenuItem(CStr(GetResourceString(9432)), LocalizedResources.StringResource39(), False)
            helpItem.BeginGroup = True
            menuButton.MenuItems.Add(helpItem)
            helpItem = New RibbonMenuItem(ResourceStrings.StringTable.GetString(9462), LocalizedResources.StringResource40(), False)
            menuButton.MenuItems.Add(helpItem)
        End If

        ' Each identifier string is parsed with New Guid, which throws FormatException if a stored
        ' or literal value is malformed. The lists receive entries in exactly the order of these
        ' calls.
        ribbonConfig.TopModelViews.Add(New Guid(ResourceStrings.StringTable.GetString(5274)))
        ribbonConfig.TopWorkspaces.Add(New Guid(ResourceStrings.StringTable.GetString(9500)))

        ribbonConfig.TopWorkspaces.Add(New Guid("4C35AD54-783B-4e19-A72A-3D31FBCA03C7"))
        ribbonConfig.TopWorkspaces.Add(New Guid("47AC3BDF-FBCC-41ce-974A-D8DBED556A09"))
        ribbonConfig.TopWorkspaces.Add(New Guid("2ED17012-C23B-4077-B99D-D473D80F06D1"))
        ribbonConfig.TopWorkspaces.Add(New Guid("4B79FA27-5CD7-41df-998D-E6C60D35A151"))
        ribbonConfig.TopWorkspaces.Add(New Guid("92798844-ADD4-4A78-A98B-7BAFD57EEC3A"))
        ribbonConfig.TopWorkspaces.Add(New Guid("9CA77D50-0D74-44A9-AFA8-F9D661A5FA5C"))

        ribbonConfig.TopWorkspaces.Add(New Guid(ResourceStrings.StringTable.GetString(10032)))
        ribbonConfig.TopWorkspaces.Add(New Guid(CStr(GetResourceString(10108))))
        ribbonConfig.TopWorkspaces.Add(New Guid(CStr(GetResourceString(10184))))
        ribbonConfig.TopWorkspaces.Add(New Guid(ResourceStrings.StringTable.GetString(10260)))
        ' Palette identifiers come from shared constants, from the resource table and from
        ' literals. All of them are parsed the same way and appended in sequence.
        ribbonConfig.TopPalettes.Add(New Guid(Belritro.Simplebim.Editor.Desktop.Common.Constants.Palette3D))
        ribbonConfig.TopPalettes.Add(New Guid(Belritro.Simplebim.Editor.Desktop.Common.Constants.Palette3DBuckets))
        ribbonConfig.TopPalettes.Add(New Guid(Belritro.Simplebim.Editor.Desktop.Common.Constants.Palette3DObjectTrimmer))
        ribbonConfig.TopPalettes.Add(New Guid(CStr(GetResourceString(10336))))
        ribbonConfig.TopPalettes.Add(New Guid(ResourceStrings.StringTable.GetString(10412)))
        ribbonConfig.TopPalettes.Add(New Guid(ResourceStrings.StringTable.GetString(10488)))

        ribbonConfig.TopPalettes.Add(New Guid("1b43c71c-09d0-4d0c-8ffa-f1dea8d4d2fb"))
        ribbonConfig.TopPalettes.Add(New Guid("DD6FF575-8E5D-488A-B66A-503C4F7A3A6C"))
        ribbonConfig.TopPalettes.Add(New Guid("bb90c4a6-3b84-4976-babb-dd9441c35e10"))
        ribbonConfig.TopPalettes.Add(New Guid("ed3b8ab4-9fb6-4efb-baf3-51679552d13d"))
        ribbonConfig.TopPalettes.Add(New Guid("eef918cf-9774-4206-95c3-30f96fe8e473"))
        ribbonConfig.TopPalettes.Add(New Guid("2c4bb982-40c1-4bbf-922f-6acf8c51a0af"))

    End Sub
End Class
End Namespace
