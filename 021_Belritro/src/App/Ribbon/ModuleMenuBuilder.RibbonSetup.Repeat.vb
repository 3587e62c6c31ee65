' Builds the application ribbon from the frame's ribbon configuration and temporarily locks the
' ribbon during editing. BuildRibbonLayout copies the configured application menu areas, group
' tools, help menu and tabs into the Infragistics toolbar objects, then reinitializes the ribbon.
' CaptureToolStates and RestoreToolStates work as a pair. The first records each application-menu
' tool's enabled flag and each active-module tab's visibility in two dictionaries, then disables
' or hides them; the second writes those values back and clears the dictionaries.
' ApplyButtonAction picks how a configured ribbon button becomes a tool by matching its key.
Imports System.Collections.ObjectModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports DesktopRibbon = Belritro.simplebim.Developer.Desktop.Ribbon

Namespace App.Ribbon
    Partial Friend Class ModuleMenuBuilder

#Region "Variables"

        ''' <summary>
        ''' Held as Object and only passed to accessor helpers, which read the application menu left
        ''' area, right area and footer from it.
        ''' </summary>
        Private _toolsCollection As Object
        ''' <summary>
        ''' Receives the tools copied from the configured tab item toolbar, plus the help menu entry
        ''' added by BuildRibbonLayout.
        ''' </summary>
        Private _groupCollection As Object
        ''' <summary>
        ''' True only while CaptureToolStates or RestoreToolStates is changing tool and tab states;
        ''' both set it back to False when done.
        ''' </summary>
        Private _isRibbonInEditMode As Boolean
        ''' <summary>
        ''' Maps each application-menu tool to its enabled flag as read before capture disabled it;
        ''' Nothing when no capture is pending.
        ''' </summary>
        Private _toolVisibilityStates As Dictionary(Of ToolBase, Boolean)
        Private _tabVisibilityStates As Dictionary(Of RibbonTab, Boolean)

#End Region

        ''' <summary>
        ''' Stores the enabled state of the application menu tools
        ''' and the visibility of the ribbon tabs, then disables
        ''' the tools and hides the tabs.
        ''' </summary>
        Friend Sub CaptureToolStates()

            _isRibbonInEditMode = True

            ' New dictionaries are made on each call, so a second capture without a restore
            ' between replaces the first record and stores the already disabled states instead.
            _toolVisibilityStates = New Dictionary(Of ToolBase, Boolean)
            _tabVisibilityStates = New Dictionary(Of RibbonTab, Boolean)

            ' Dictionary.Add throws ArgumentException if the same tool appears more than once
            ' across the left area, right area and footer.
            For Each tool As ToolBase In GetAreaTools(GetApplicationMenuToolAreaLeft(_toolsCollection))
                ' The flag is read before the next line disables the tool; reversing the two would
                ' record False for every tool.
                _toolVisibilityStates.Add(tool, IsSharedPropsEnabled(GetSharedProps(tool)))
                SetSharedPropsEnabled(GetSharedProps(tool), False)
            Next

            For Each tool As ToolBase In GetAreaTools(GetApplicationMenuRightArea(_toolsCollection))
                _toolVisibilityStates.Add(tool, IsSharedPropsEnabled(GetSharedProps(tool)))
                SetSharedPropsEnabled(GetSharedProps(tool), False)
            Next

            For Each tool As ToolBase In GetToolbarTools2(GetApplicationMenuFooter(_toolsCollection))
                _toolVisibilityStates.Add(tool, IsSharedPropsEnabled(GetSharedProps(tool)))
                SetSharedPropsEnabled(GetSharedProps(tool), False)
            Next

            ' Only tabs of the active module are captured, and they are hidden rather than
            ' disabled.
            For Each rbTab As RibbonTab In GetRibbonTabs(_activeModule)
                _tabVisibilityStates.Add(rbTab, GetRibbonTabVisible(rbTab))
                SetRibbonTabVisible(rbTab, False)
            Next

            _isRibbonInEditMode = False
        End Sub

        ''' <summary>
        ''' Restores the states stored by CaptureToolStates.
        ''' </summary>
        Friend Sub RestoreToolStates()

            ' Without a prior capture this only clears the fields; the tab dictionary is not
            ' checked separately because capture always creates both dictionaries together.
            If _toolVisibilityStates IsNot Nothing Then

                _isRibbonInEditMode = True

                For Each toolState As KeyValuePair(Of ToolBase, Boolean) In _toolVisibilityStates
                    SetSharedPropsEnabled(GetSharedProps(toolState.Key), toolState.Value)
                Next

                For Each tabState As KeyValuePair(Of RibbonTab, Boolean) In _tabVisibilityStates
                    SetRibbonTabVisible(tabState.Key, tabState.Value)
                Next

                _isRibbonInEditMode = False
            End If

            ' Clearing both dictionaries makes a repeated restore do nothing until the next
            ' capture.
            _toolVisibilityStates = Nothing
            _tabVisibilityStates = Nothing
        End Sub

        Private Sub BuildRibbonLayout()

            Dim helpButton As ButtonTool
            Dim helpMenu As PopupMenuTool

            ' Tools are copied into the menu areas before the right area and footer tool are
            ' styled. The help menu and help button are added to the root tools before named tools
            ' are added to the group collection and menu.
            SetShowToolTips(GetToolbar(Me), True)

            ' The minimized state is applied only when the configuration asks for it; otherwise
            ' the ribbon state is left unchanged.
            If IsRibbonStartMinimized(GetFrameRibbonConfiguration(_frameConfig)) Then
                ApplyRibbonState(Me, True)
            End If

            CopyRibbonTools(Me, GetApplicationMenuLeftArea(GetConfigApplicationMenu(GetFrameRibbonConfiguration(_frameConfig))), GetAreaTools(GetApplicationMenuToolAreaLeft(_toolsCollection)))
            CopyRibbonTools(Me, GetRibbonMenuRightArea(GetConfigApplicationMenu(GetFrameRibbonConfiguration(_frameConfig))), GetAreaTools(GetApplicationMenuRightArea(_toolsCollection)))
            CopyRibbonTools(Me, GetRibbonMenuFooter(GetConfigApplicationMenu(GetFrameRibbonConfiguration(_frameConfig))), GetToolbarTools2(GetApplicationMenuFooter(_toolsCollection)))

            SetAreaLabelDisplayStyle(GetAreaSettings(GetApplicationMenuRightArea(_toolsCollection)), CType(2, LabelMenuDisplayStyle))
            SetAreaShowIconArea(GetAreaSettings(GetApplicationMenuRightArea(_toolsCollection)), DefaultableBoolean.False)

            ' The caption of one footer tool becomes a resource string followed by the name
            ' returned by GetApplicationName.
            SetToolCaption(GetToolInstanceProps(GetToolByKey(GetToolbarTools2(GetApplicationMenuFooter(_toolsCollection)), ResourceStrings.we(32898))),
                           ConcatStrings(ResourceStrings.we(32910), GetApplicationName()))

            CopyRibbonTools(Me, GetConfigTabItemToolbar(GetFrameRibbonConfiguration(_frameConfig)), GetToolbarTools2(_groupCollection))

            helpMenu = New PopupMenuTool(ResourceStrings.we(32924))
            AddRootTool(_rootTools, helpMenu)
            SetToolDisplayStyle(GetSharedProps(helpMenu), CType(5, ToolDisplayStyle))

            ' The override image is read from the host's frame configuration; when it is Nothing,
            ' the built-in help resource image is used instead.
            If GetOverrideHelpMenuImage(GetConfigOverride(GetFrameRibbonConfiguration(GetFrameConfiguration(_host)))) IsNot Nothing Then
                SetAppearanceImage(GetToolAppearance(GetToolSmallAppearances(GetSharedProps(helpMenu))),
                                   GetOverrideHelpMenuImage(GetConfigOverride(GetFrameRibbonConfiguration(GetFrameConfiguration(_host)))))
            Else
                SetAppearanceImage(GetToolAppearance(GetToolSmallAppearances(GetSharedProps(helpMenu))), GetHelpResource())
            End If

            AddNamedTool(GetToolbarTools2(_groupCollection), ResourceStrings.we(32936))
            CopyRibbonTools(Me, GetConfigHelpMenu(GetFrameRibbonConfiguration(_frameConfig)), GetPopupMenuTools(helpMenu))

            helpButton = New ButtonTool(ResourceStrings.we(32948))
            AddRootTool(_rootTools, helpButton)
            SetToolCaption(GetSharedProps(helpButton), ResourceStrings.we(32962))

            AddNamedTool(GetPopupMenuTools(helpMenu), ResourceStrings.we(32976))
            ' Looks up a tool in the help menu by key and makes it start a new group, so a
            ' separator is drawn before it.
            SetIsFirstInGroup(GetToolInstanceProps(GetToolByKey(GetPopupMenuTools(helpMenu), ResourceStrings.we(32990))), True)

            If GetUseHomeTab(GetFrameRibbonConfiguration(_frameConfig)) Then
                CopyRibbonTab(Me, GetConfigHomeTab(GetFrameRibbonConfiguration(_frameConfig)), GetRibbonTabByKey(GetRibbonTabs(_activeModule), ResourceStrings.we(33024)))

                ' The home tab caption is replaced only when the configured caption is non-empty;
                ' otherwise the existing caption is kept.
                If Not IsStringEmpty(GetRibbonTabCaption(GetConfigHomeTab(GetFrameRibbonConfiguration(_frameConfig)))) Then
                    SetRibbonTabCaption(GetRibbonTabByKey(GetRibbonTabs(_activeModule), ResourceStrings.we(33044)),
                                        GetRibbonTabCaption(GetConfigHomeTab(GetFrameRibbonConfiguration(_frameConfig))))
                End If
            Else
                ' Without a home tab, that tab is hidden rather than removed.
                SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(_activeModule), ResourceStrings.we(33004)), False)
            End If

            ' DirectCast throws InvalidCastException if the application tabs are not a
            ' Collection(Of RibbonTab). Each configured tab yields a new ribbon tab keyed by its
            ' item key, then gets its caption and contents.
            For Each configTab As DesktopRibbon.RibbonTab In DirectCast(GetApplicationTabs(GetFrameRibbonConfiguration(_frameConfig)), Collection(Of DesktopRibbon.RibbonTab))
                Dim rbTab As RibbonTab = DirectCast(AddRibbonTab(GetRibbonTabs(_activeModule), GetItemKey(configTab)), RibbonTab)
                SetRibbonTabCaption(rbTab, GetRibbonTabCaption(configTab))
                CopyRibbonTab(Me, configTab, rbTab)
            Next

            ' Called last so the ribbon picks up all tools, tabs and captions set above.
            ReinitializeRibbon(Me)
        End Sub

        Private Sub ApplyButtonAction(ByVal ribbonButton As DesktopRibbon.RibbonButton,
                                      ByVal tools As ToolsCollection,
                                      ByVal toolname As String,
                                      ByVal toolId As Guid)

            ' Dispatches on the button's key: the first matching Case wins, and keys not listed
            ' fall to Case Else.
            Select Case CStr(GetItemKey(ribbonButton))

                Case ResourceStrings.we(33064)
                    CreateNamedButtonTool(Me, ribbonButton, tools, toolname)

                Case ResourceStrings.we(33086)
                    ' The created tool is stored in a _cachedResult field only in this and three
                    ' other branches; the remaining branches discard the return value.
                    _cachedResult2 = CreateNamedButtonTool(Me, ribbonButton, tools, toolname)

                Case ResourceStrings.we(33110)
                    _cachedResult3 = CreateNamedButtonTool(Me, ribbonButton, tools, toolname)

                Case ResourceStrings.we(33132)
                    _cachedResult4 = CreateNamedButtonTool(Me, ribbonButton, tools, toolname)

                Case ResourceStrings.we(33160)
                    CreateNamedButtonTool(Me, ribbonButton, tools, toolname)

                Case ResourceStrings.we(33182)
                    CreateButtonTool(Me, ribbonButton, tools)

                Case ResourceStrings.we(33210)
                    PopulateButtonTool(Me, ribbonButton, tools)

                Case ResourceStrings.we(33252)
                    RegisterButtonTool(Me, ribbonButton, tools)

                Case ResourceStrings.we(33294)
                    ApplyButtonSettings(Me, ribbonButton, tools)

                Case ResourceStrings.we(33324)
                    LayoutButtonTool(Me, ribbonButton, tools)

                Case ResourceStrings.we(33350)
                    CreateNamedButtonTool(Me, ribbonButton, tools, toolname)

                Case ResourceStrings.we(33382)
                    StyleButtonTool(Me, ribbonButton, tools)

                Case ResourceStrings.we(33410)
                    _cachedResult1 = CreateNamedButtonTool(Me, ribbonButton, tools, toolname)

                Case ResourceStrings.we(33434)
                    UpdateButtonTool(Me, ribbonButton, tools)

                Case Else
                    ' toolId is used only here: buttons with menu items go through
                    ' AddButtonWithId, and all others get a named button tool.
                    If HasButtonMenuItems(ribbonButton) Then
                        AddButtonWithId(Me, ribbonButton, tools, toolname, toolId)
                    Else
                        CreateNamedButtonTool(Me, ribbonButton, tools, toolname)
                    End If

            End Select

        End Sub

    End Class
End Namespace
