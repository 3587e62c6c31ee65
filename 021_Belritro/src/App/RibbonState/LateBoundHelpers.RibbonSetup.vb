' Builds the ribbon and its application menu from a configuration object, and can temporarily
' switch off menu tools and ribbon tabs and later put them back. CaptureState saves the enabled
' flag of every tool in the left, right and footer areas of the application menu, and the
' visibility of every ribbon tab, into two dictionaries before disabling or hiding them.
' RestoreState replays those dictionaries and then drops them, so it is meant to follow one
' CaptureState. Both methods hold _isRefreshing at True while they change tools. BuildRibbon fills
' the tool areas, the help menu and the tabs before it calls InitializeRibbon, and ConfigureButton
' sends each configured button to a creation routine chosen by its key.
Imports Infragistics.Win.UltraWinToolbars

Namespace App.RibbonState
    Partial Friend Class LateBoundHelpers

        Private _hostControl As Object
        Private _primaryTools As Object
        Private _captionSource As Object
        ''' <summary>
        ''' Tool returned by CreateButtonTool for one specific button key in ConfigureButton, kept
        ''' so it can be reached after the ribbon is built.
        ''' </summary>
        Private _resolvedItem As Object
        ''' <summary>
        ''' Original enabled flags keyed by tool. This is Nothing except between CaptureState and
        ''' RestoreState, and RestoreState uses Nothing to mean there is nothing to put back.
        ''' </summary>
        Private _toolStates As Dictionary(Of ToolBase, Boolean)
        Private _tabStates As Dictionary(Of RibbonTab, Boolean)

        Friend Sub CaptureState()
            _isRefreshing = True
            ' Fresh dictionaries replace any earlier capture. A second CaptureState before
            ' RestoreState would therefore record the already-disabled values, and RestoreState
            ' would leave those tools off.
            _toolStates = New Dictionary(Of ToolBase, Boolean)()
            _tabStates = New Dictionary(Of RibbonTab, Boolean)()
            For Each tool As ToolBase In GetApplicationMenuTools(GetToolAreaLeft(_primaryTools))
                ' The flag is read before it is cleared so that the original value is recorded.
                ' Dictionary.Add throws if the same tool appears in two of the three areas.
                _toolStates.Add(tool, GetSharedPropsEnabled(GetSharedProps(tool)))
                SetSharedPropsEnabled(GetSharedProps(tool), False)
            Next
            For Each tool As ToolBase In GetApplicationMenuTools(GetToolAreaRight(_primaryTools))
                _toolStates.Add(tool, GetSharedPropsEnabled(GetSharedProps(tool)))
                SetSharedPropsEnabled(GetSharedProps(tool), False)
            Next
            For Each tool As ToolBase In GetBaseTools(GetFooterToolbar(_primaryTools))
                _toolStates.Add(tool, GetSharedPropsEnabled(GetSharedProps(tool)))
                SetSharedPropsEnabled(GetSharedProps(tool), False)
            Next
            ' Tabs are handled the same way: their visibility is recorded and then hidden.
            For Each tab As RibbonTab In GetRibbonTabs(_ribbon)
                _tabStates.Add(tab, GetRibbonTabVisible(tab))
                SetRibbonTabVisible(tab, False)
            Next
            _isRefreshing = False
        End Sub

        Friend Sub RestoreState()
            ' With no prior capture, only the two fields are reset. _tabStates is not checked
            ' separately because CaptureState creates both dictionaries together.
            If _toolStates IsNot Nothing Then
                _isRefreshing = True
                For Each toolState As KeyValuePair(Of ToolBase, Boolean) In _toolStates
                    SetSharedPropsEnabled(GetSharedProps(toolState.Key), toolState.Value)
                Next
                For Each tabState As KeyValuePair(Of RibbonTab, Boolean) In _tabStates
                    SetRibbonTabVisible(tabState.Key, tabState.Value)
                Next
                _isRefreshing = False
            End If
            ' Clearing both dictionaries makes a repeated RestoreState do nothing rather than
            ' reapply stale values.
            _toolStates = Nothing
            _tabStates = Nothing
        End Sub

        Private Sub BuildRibbon()
            Dim helpButton As ButtonTool
            Dim helpMenu As PopupMenuTool
            SetShowToolTips(GetToolbar(), True)
            ' A configuration that starts minimized only flags a pending refresh here. That flag
            ' is acted on elsewhere.
            If GetStartRibbonMinimized(GetRibbonConfiguration(_frameConfiguration)) Then
                SetPendingRefresh(True)
            End If
            PopulateRibbonTools(GetAppMenuToolAreaLeft(GetRibbonApplicationMenu(GetRibbonConfiguration(_frameConfiguration))), GetApplicationMenuTools(GetToolAreaLeft(_primaryTools)))
            PopulateRibbonTools(GetAppMenuToolAreaRight(GetRibbonApplicationMenu(GetRibbonConfiguration(_frameConfiguration))), GetApplicationMenuTools(GetToolAreaRight(_primaryTools)))
            PopulateRibbonTools(GetAppMenuFooterToolbar(GetRibbonApplicationMenu(GetRibbonConfiguration(_frameConfiguration))), GetBaseTools(GetFooterToolbar(_primaryTools)))
            SetLabelDisplayStyle(GetApplicationMenuSettings(GetToolAreaRight(_primaryTools)), LabelMenuDisplayStyle.Header)
            SetShowIconArea(GetApplicationMenuSettings(GetToolAreaRight(_primaryTools)), Infragistics.Win.DefaultableBoolean.False)
            ' The footer tool is found by key, so this has to come after the footer area has been
            ' populated on the line above.
            SetToolCaption(GetToolInstanceProps(GetToolByKey(GetBaseTools(GetFooterToolbar(_primaryTools)), ResourceStrings.StringTable.GetString(32898))), ConcatStrings(ResourceStrings.StringTable.GetString(32910), GetApplicationName()))
            PopulateRibbonTools(GetTabItemToolbar(GetRibbonConfiguration(_frameConfiguration)), GetBaseTools(_captionSource))
            helpMenu = New PopupMenuTool(ResourceStrings.StringTable.GetString(32924))
            ' Each new tool is added to _hostControl as a root tool before the later keyed adds
            ' and lookups that refer to it.
            AddRootTool(_hostControl, helpMenu)
            SetToolDisplayStyle(GetSharedProps(helpMenu), ToolDisplayStyle.ImageAndText)
            ' A help image from the ribbon override, reached through _mruControl's frame
            ' configuration, takes priority. Otherwise the built-in help resource is used.
            If GetHelpMenuImage(GetRibbonOverride(GetRibbonConfiguration(GetFrameConfiguration(_mruControl)))) IsNot Nothing Then
                SetAppearanceImage(GetToolAppearance(GetSmallAppearances(GetSharedProps(helpMenu))), GetHelpMenuImage(GetRibbonOverride(GetRibbonConfiguration(GetFrameConfiguration(_mruControl)))))
            Else
                SetAppearanceImage(GetToolAppearance(GetSmallAppearances(GetSharedProps(helpMenu))), GetHelpResource())
            End If
            AddToolByKey(GetBaseTools(_captionSource), ResourceStrings.StringTable.GetString(32936))
            PopulateRibbonTools(GetHelpMenu(GetRibbonConfiguration(_frameConfiguration)), GetPopupMenuTools(helpMenu))
            helpButton = New ButtonTool(ResourceStrings.StringTable.GetString(32948))
            AddRootTool(_hostControl, helpButton)
            SetToolCaption(GetSharedProps(helpButton), ResourceStrings.StringTable.GetString(32962))
            AddToolByKey(GetPopupMenuTools(helpMenu), ResourceStrings.StringTable.GetString(32976))
            SetIsFirstInGroup(GetToolInstanceProps(GetToolByKey(GetPopupMenuTools(helpMenu), ResourceStrings.StringTable.GetString(32990))), True)
            ' When the home tab is used, its configuration is linked to the existing ribbon tab
            ' and its caption is replaced only if the configured caption is non-empty. Otherwise
            ' that tab is hidden.
            If GetUseHomeTab(GetRibbonConfiguration(_frameConfiguration)) Then
                RegisterRibbonTab(GetHomeTab(GetRibbonConfiguration(_frameConfiguration)), GetRibbonTabByKey(GetRibbonTabs(_ribbon), ResourceStrings.StringTable.GetString(33024)))
                If Not IsNullOrEmptyString(GetRibbonTabCaption(GetHomeTab(GetRibbonConfiguration(_frameConfiguration)))) Then
                    SetRibbonTabCaption(GetRibbonTabByKey(GetRibbonTabs(_ribbon), ResourceStrings.StringTable.GetString(33044)), GetRibbonTabCaption(GetHomeTab(GetRibbonConfiguration(_frameConfiguration))))
                End If
            Else
                SetRibbonTabVisible(GetRibbonTabByKey(GetRibbonTabs(_ribbon), ResourceStrings.StringTable.GetString(33004)), False)
            End If
            ' DirectCast throws InvalidCastException if the application tabs are not this exact
            ' collection type. Each configured tab gets a new ribbon tab keyed by its item key,
            ' takes its caption, and is registered against the configuration tab.
            For Each appTab As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab In DirectCast(GetApplicationTabs(GetRibbonConfiguration(_frameConfiguration)), System.Collections.ObjectModel.Collection(Of Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab))
                Dim newTab As RibbonTab = DirectCast(AddRibbonTab(GetRibbonTabs(_ribbon), GetRibbonItemKey(appTab)), RibbonTab)
                SetRibbonTabCaption(newTab, GetRibbonTabCaption(appTab))
                RegisterRibbonTab(appTab, newTab)
            Next
            ' Runs last, once every tab has been added and registered.
            InitializeRibbon()
        End Sub

        ''' <summary>
        ''' The button key is compared against a fixed series of resource strings, and the first
        ''' match wins. A button that matches none becomes a popup menu if it has menu items, and a
        ''' plain button otherwise. Only the popup path uses ownerId, and the specialised builders
        ''' receive neither toolKey nor ownerId.
        ''' </summary>
        Private Sub ConfigureButton(button As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonButton, tools As ToolsCollection, toolKey As String, ownerId As Guid)
            Dim buttonKey As String = GetRibbonItemKey(button)
            If CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33064), False) = 0 Then
                CreateButtonTool(button, tools, toolKey)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33086), False) = 0 Then
                ' This branch and a few others keep the created tool in a field for later use. The
                ' other CreateButtonTool branches discard the result.
                _resolvedPanel = CreateButtonTool(button, tools, toolKey)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33110), False) = 0 Then
                _resolvedGroup = CreateButtonTool(button, tools, toolKey)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33132), False) = 0 Then
                _footerHandle = CreateButtonTool(button, tools, toolKey)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33160), False) = 0 Then
                CreateButtonTool(button, tools, toolKey)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33182), False) = 0 Then
                ' The remaining named keys hand the button and the tools collection to dedicated
                ' builders instead of making a single button tool.
                BuildSequenceTool(button, tools)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33210), False) = 0 Then
                AddDecubifierTools(button, tools)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33252), False) = 0 Then
                AddModuleTools(button, tools)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33294), False) = 0 Then
                AddWorkspaceTools(button, tools)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33324), False) = 0 Then
                AddPaletteTools(button, tools)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33350), False) = 0 Then
                CreateButtonTool(button, tools, toolKey)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33382), False) = 0 Then
                AddTemplateTools(button, tools)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33410), False) = 0 Then
                _resolvedItem = CreateButtonTool(button, tools, toolKey)
            ElseIf CompareStrings(buttonKey, ResourceStrings.StringTable.GetString(33434), False) = 0 Then
                AddLayoutTools(button, tools)
            ElseIf HasButtonMenuItems(button) Then
                ConfigurePopupMenu(button, tools, toolKey, ownerId)
            Else
                CreateButtonTool(button, tools, toolKey)
            End If
        End Sub
    End Class
End Namespace
