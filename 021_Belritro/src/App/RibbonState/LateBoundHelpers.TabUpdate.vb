' Tears down the ribbon tab built for one model view and clears that tab's tools from the helper's
' shared state. UpdateRibbonTab looks the tab host up in _tabsById and gathers each tool from the
' tab's groups, walking into popup menus through CollectToolsRecursively. It then detaches the tab
' from its contextual group and removes the tools from _hostControl. Next it unhooks event
' handlers and deletes the tool keys from the per-kind dictionaries, and it drops the option sets
' that the state buttons used last. RemoveAllPanelStates runs this teardown for each registered
' view, and the two string helpers build localized text for a module from its guid.
Imports System.Drawing.Design
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Belritro.Desktop.Forms
Imports Belritro.Desktop.Forms.FormDpi
Imports Belritro.simplebim.Developer.Administration
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Belritro.simplebim.Developer.Desktop.Windows.Tree
Imports Infragistics.Win.AppStyling
Imports Infragistics.Win.UltraWinToolbars
Imports RibbonTabs

Namespace App.RibbonState
    Partial Friend Class LateBoundHelpers



        ''' <summary>
        ''' Returns at once for an id with no registered tab, so a second call for the same view
        ''' does nothing.
        ''' </summary>
        Friend Sub UpdateRibbonTab(modelViewId As Guid)

            If Not _tabsById.ContainsKey(modelViewId) Then
                Return
            End If

            Dim host As RibbonTabHost = _tabsById(modelViewId)

            ' The contextual group is looked up from the host's context; the tab is detached from
            ' this group further down.
            Dim tab As ContextualTabGroup = GetContextualTabGroup(host.Context)

            ' Despite its name, this list gathers every tool found in the tab, not only menus. It
            ' keeps them in first-seen order and holds each one once, so the later loops visit
            ' each key a single time.
            Dim contextMenusToRemove As New List(Of ToolBase)

            For Each groupT As Infragistics.Win.UltraWinToolbars.RibbonGroup In host.Tab.Groups
                For Each toolT As ToolBase In groupT.Tools
                    If Not contextMenusToRemove.Contains(toolT) Then

                        ' Tools inside a popup are added before the popup itself. A tool that
                        ' appears both in a menu and directly in a group is still stored once.
                        If TypeOf toolT Is PopupMenuTool Then
                            CollectToolsRecursively(CType(toolT, PopupMenuTool), contextMenusToRemove)
                        End If

                        contextMenusToRemove.Add(toolT)

                    End If
                Next
                ' Each group is cleared only after its tools are held in the list, so the later
                ' cleanup still has references to them.
                groupT.Tools.Clear()
            Next

            ' Groups are emptied after the loop rather than inside it, because changing
            ' host.Tab.Groups while the For Each walks it would break the enumeration.
            host.Tab.Groups.Clear()

            tab.Tabs.Remove(host.Tab)

            ' The contextual group is hidden once its last tab has been removed.
            If tab.Tabs.Count = 0 Then
                tab.Visible = False
            End If

            ' Option sets are read while the tools still exist, but they are removed only at the
            ' end. Two state buttons that share one set give a single entry.
            Dim optionSetsToRemove As New List(Of OptionSet)

            For Each toolT As ToolBase In contextMenusToRemove
                If TypeOf toolT Is StateButtonTool Then
                    Dim stateButton As StateButtonTool = CType(toolT, StateButtonTool)
                    If stateButton.OptionSet IsNot Nothing Then
                        Dim os As OptionSet = stateButton.OptionSet
                        If Not optionSetsToRemove.Contains(os) Then
                            optionSetsToRemove.Add(os)
                        End If
                    End If
                End If
            Next

            ' The tools are removed from the host control as objects; the cleanup below works from
            ' their string keys.
            For Each toolToRemove As ToolBase In contextMenusToRemove
                _hostControl.Remove(toolToRemove)
            Next

            ' Ribbon tabs are keyed by the guid's default string form, which is its 36-character
            ' hyphenated text.
            _ribbon.Tabs.Remove(modelViewId.ToString())

            _tabsById.Remove(modelViewId)

            ' A single key can appear both in a tool map and in a wrapper map. Each lookup is
            ' guarded, so a key missing from one dictionary is skipped. Wrappers have their
            ' handlers detached so they stop calling back into this helper once the tool is gone.
            For Each toolPred As ToolBase In contextMenusToRemove
                Dim key As String = toolPred.Key

                If _commandsDictionary.ContainsKey(key) Then
                    _commandsDictionary.Remove(key)
                End If

                If _ribbonButtons.ContainsKey(key) Then
                    Dim ribbonButton As RibbonButton = _ribbonButtons(key)
                    RemoveHandler ribbonButton.EnabledChanged, AddressOf SyncToolState
                    RemoveHandler ribbonButton.ImageChanged, AddressOf ShowToolMenu
                    ribbonButton = Nothing
                    _ribbonButtons.Remove(key)
                End If

                If _buttonsByName.ContainsKey(key) Then
                    _buttonsByName.Remove(key)
                End If

                If _toggleButtons.ContainsKey(key) Then
                    Dim ribbonToggleButton As RibbonToggleButton = _toggleButtons(key)
                    RemoveHandler ribbonToggleButton.EnabledChanged, AddressOf SyncToolState
                    RemoveHandler ribbonToggleButton.ToggleChanged, AddressOf SyncToggleButton
                    ribbonToggleButton = Nothing
                    _toggleButtons.Remove(key)
                End If

                If _checkBoxTools.ContainsKey(key) Then
                    _checkBoxTools.Remove(key)
                End If

                If _checkBoxes.ContainsKey(key) Then
                    Dim ribbonCheckBox As RibbonCheckBox = _checkBoxes(key)
                    RemoveHandler ribbonCheckBox.EnabledChanged, AddressOf SyncToolState
                    RemoveHandler ribbonCheckBox.CheckedChanged, AddressOf ToggleCheckBoxState
                    ribbonCheckBox = Nothing
                    _checkBoxes.Remove(key)
                End If

                If _listTools.ContainsKey(key) Then
                    _listTools.Remove(key)
                End If

                If _mruLists.ContainsKey(key) Then
                    Dim ribbonMenuList As RibbonMruList = _mruLists(key)
                    RemoveHandler ribbonMenuList.EnabledChanged, AddressOf SyncToolState
                    RemoveHandler ribbonMenuList.ListChanged, AddressOf RebuildMruList
                    ribbonMenuList = Nothing
                    _mruLists.Remove(key)
                End If

                If _comboBoxTools.ContainsKey(key) Then
                    _comboBoxTools.Remove(key)
                End If

                If _dropDownLists.ContainsKey(key) Then
                    Dim ddlPalettes As RibbonDropdownList = _dropDownLists(key)
                    RemoveHandler ddlPalettes.EnabledChanged, AddressOf SyncToolState
                    RemoveHandler ddlPalettes.ItemAdded, AddressOf AddComboItem
                    RemoveHandler ddlPalettes.ItemRemoved, AddressOf SyncComboSelection
                    RemoveHandler ddlPalettes.ItemSelected, AddressOf UpdateComboValue
                    RemoveHandler ddlPalettes.ItemsCleared, AddressOf ClearComboItems
                    ddlPalettes = Nothing
                    _dropDownLists.Remove(key)
                End If

                If _textBoxTools.ContainsKey(key) Then
                    _textBoxTools.Remove(key)
                End If

                If _textBoxes.ContainsKey(key) Then
                    Dim comboFind As RibbonTextBox = _textBoxes(key)
                    RemoveHandler comboFind.EnabledChanged, AddressOf SyncToolState
                    RemoveHandler comboFind.TextChanged, AddressOf SyncTextBox
                    comboFind = Nothing
                    _textBoxes.Remove(key)
                End If

                If _popupMenuTools.ContainsKey(key) Then
                    _popupMenuTools.Remove(key)
                End If

                If _ribbonMenuButtons.ContainsKey(key) Then
                    Dim ribbonButtonComm As RibbonButton = _ribbonMenuButtons(key)
                    RemoveHandler ribbonButtonComm.EnabledChanged, AddressOf SyncToolState
                    RemoveHandler ribbonButtonComm.MenuItemAdded, AddressOf AddMenuItem
                    RemoveHandler ribbonButtonComm.MenuItemRemoved, AddressOf RemoveMenuItem
                    RemoveHandler ribbonButtonComm.ImageChanged, AddressOf ShowToolMenu
                    ribbonButtonComm = Nothing
                    _ribbonMenuButtons.Remove(key)
                End If

                If _checkButtonTools.ContainsKey(key) Then
                    _checkButtonTools.Remove(key)
                End If

                If _options.ContainsKey(key) Then
                    ' Entries in _options have only an EnabledChanged handler to detach.
                    RemoveHandler _options(key).EnabledChanged, AddressOf SyncToolState
                    _options.Remove(key)
                End If

            Next

            ' These sets are removed last, after the tools that pointed at them have left the host
            ' control.
            For Each opSet As OptionSet In optionSetsToRemove
                GetToolbar().OptionSets.Remove(opSet)
            Next

            ' The Text is reset to the application name constant every time a tab is torn down.
            Me.Text = STF_APP_NAME

        End Sub

        ''' <summary>
        ''' Walks the menu depth-first and appends a nested popup's contents before the popup
        ''' itself. The Contains check stores a tool once even when it appears in several menus.
        ''' </summary>
        Private Sub CollectToolsRecursively(menu As PopupMenuTool, toolsToRemove As List(Of ToolBase))
            For Each toolT As ToolBase In menu.Tools
                If TypeOf toolT Is PopupMenuTool Then
                    CollectToolsRecursively(CType(toolT, PopupMenuTool), toolsToRemove)
                End If
                If Not toolsToRemove.Contains(toolT) Then
                    toolsToRemove.Add(toolT)
                End If
            Next
        End Sub

        Friend Sub RemoveAllPanelStates()
            ' The keys are copied first because UpdateRibbonTab removes entries from _tabsById,
            ' and changing a Dictionary while enumerating it throws InvalidOperationException.
            Dim ids As New List(Of Guid)

            For Each pair As KeyValuePair(Of Guid, RibbonTabHost) In _tabsById
                ids.Add(pair.Key)
            Next

            For Each id As Guid In ids
                UpdateRibbonTab(id)
            Next
        End Sub

        ''' <summary>
        ''' Fills the localized template with the guid and the name; GetModuleString builds its text
        ''' through this.
        ''' </summary>
        Private Function GetStringForId(id As Guid, name As String) As String
            Return FormatLocalizedGuid("UNREADABLE", id, name)
        End Function

        ''' <summary>
        ''' Palette modules are identified by InstanceGuid and model view modules by Guid, and any
        ''' other module yields Nothing. A module that implements both interfaces takes the palette
        ''' branch, because that check runs first.
        ''' </summary>
        Private Function GetModuleString(moduleItem As IModule, name As String) As String
            If TypeOf moduleItem Is IPaletteModule Then
                Return GetStringForId(CType(moduleItem, IPaletteModule).InstanceGuid, name)
            End If
            If TypeOf moduleItem Is Belritro.simplebim.Developer.Desktop.IModelViewModule Then
                Return GetStringForId(moduleItem.Guid, name)
            End If
            Return Nothing
        End Function
    End Class
End Namespace
