' Tears down one contextual ribbon group and keeps the builder's lookup tables consistent with
' what is left on the ribbon. RefreshToolGroup first gathers every tool reachable from the group's
' tab, including items inside nested popup menus, and only then clears the groups and removes the
' tab. It then drops those tools from the root collection, detaches the handlers on each tool's
' wrapper in the keyed dictionaries, and removes the option sets those tools used.
' _contextualGroups is the shared index: a group id is handled only while it is present there, and
' RemoveAllToolGroups walks a copy of its keys. Smaller helpers resolve localized or module-scoped
' text and find a value-list item matching a ribbon list item.
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Namespace App.Ribbon
    Partial Friend Class ModuleMenuBuilder

#Region "Contextual Group Removal "
        ''' <summary>
        ''' Returns without doing anything when the flag lookup is false or the id is not in
        ''' _contextualGroups. Because the id is removed from the dictionary partway through,
        ''' calling this twice with the same id does the work only once.
        ''' </summary>
        Friend Sub RefreshToolGroup(ByVal groupId As Guid)
            Dim groupInfo As RibbonModel.ContextualGroupInfo
            Dim group As RibbonGroup
            Dim tabGroup As ContextualTabGroup
            Dim tool As ToolBase
            Dim caption As String
            Dim currentOptionSet As OptionSet
            Dim optionSets As List(Of OptionSet)
            Dim stateButton As StateButtonTool
            Dim key As String
            Dim toolsToRemove As List(Of ToolBase)

            If Not ResourceStrings.GetFlag(308) Then Return
            If Not _contextualGroups.ContainsKey(groupId) Then Return

            groupInfo = _contextualGroups(groupId)
            ' The caption is read here, before the tab and groups are removed, because it is
            ' needed for the lookup name set at the very end.
            tabGroup = CType(ResolveContextTab(Me, GetRibbonContext(groupInfo)), ContextualTabGroup)
            caption = DirectCast(GetTabCaption(ResolveProviderValue(groupInfo)), String)
            ' Tools are gathered before anything is cleared, since a group's tool list is empty
            ' once ClearTools has run on it.
            toolsToRemove = New List(Of ToolBase)

            For Each group In GetTabGroupCollection(ResolveProviderValue(groupInfo))
                For Each tool In GetUltraGroupTools(group)
                    ' The Contains check means a tool placed in several groups is added once. For
                    ' a popup menu, its nested tools are added before the menu itself.
                    If Not toolsToRemove.Contains(tool) Then
                        If TypeOf tool Is PopupMenuTool Then
                            CollectNestedTools(CType(tool, PopupMenuTool), toolsToRemove)
                        End If
                        toolsToRemove.Add(tool)
                    End If
                Next
                ' Each group is cleared only after its tools have been copied into the list above.
                ClearTools(GetUltraGroupTools(group))
            Next

            ClearGroups(GetTabGroupCollection(ResolveProviderValue(groupInfo)))
            RemoveTabByKey(GetContextualTabs(tabGroup), GetRibbonTabKey(ResolveProviderValue(groupInfo)))

            ' Once the last contextual tab is gone, the tab group is hidden rather than left
            ' visible with no tabs.
            If GetCollectionCount(GetContextualTabs(tabGroup)) = 0 Then
                SetContextualTabGroupVisible(tabGroup, False)
            End If

            ' Option sets are collected without duplicates, so three state buttons sharing one set
            ' lead to a single removal later. They are only removed after every tool link has been
            ' released.
            optionSets = New List(Of OptionSet)

            For Each tool In toolsToRemove
                If TypeOf tool Is StateButtonTool Then
                    stateButton = CType(tool, StateButtonTool)
                    If GetStateButtonOptionSet(stateButton) IsNot Nothing Then
                        currentOptionSet = CType(GetStateButtonOptionSet(stateButton), OptionSet)
                        If Not optionSets.Contains(currentOptionSet) Then
                            optionSets.Add(currentOptionSet)
                        End If
                    End If
                End If
            Next

            ' The tools are removed from the root tool collection as well, not only from the
            ' groups that displayed them.
            For Each tool In toolsToRemove
                RemoveRootTool(_rootTools, tool)
            Next

            ' The module tab is keyed by the Guid's string form. Removing it and then the
            ' dictionary entry is what makes a repeat call stop at the ContainsKey check.
            RemoveTabByKey(GetRibbonTabs(_activeModule), groupId.ToString())
            _contextualGroups.Remove(groupId)

#Region "Release tool links"
            ' Each key is checked against every pair of dictionaries: the raw tool map and the
            ' wrapper map for that tool kind. A key that is absent from a map is skipped.
            For Each tool In toolsToRemove
                key = DirectCast(GetToolKey(tool), String)

                If _buttonTools.ContainsKey(key) Then
                    _buttonTools.Remove(key)
                End If

                If _ribbonButtons.ContainsKey(key) Then
                    ' A new delegate built from the same instance method compares equal to the one
                    ' subscribed earlier, so it can identify that handler for removal.
                    UnsubscribeEnabledChanged(_ribbonButtons(key), New RibbonToolBase.EnabledChangedEventHandler(AddressOf SyncToolState))
                    UnsubscribeImageChanged(_ribbonButtons(key), New RibbonButton.ImageChangedEventHandler(AddressOf OnButtonClick))
                    _ribbonButtons.Remove(key)
                End If

                If _stateButtonTools.ContainsKey(key) Then
                    _stateButtonTools.Remove(key)
                End If

                If _toggleButtons.ContainsKey(key) Then
                    UnsubscribeEnabledChanged(_toggleButtons(key), New RibbonToolBase.EnabledChangedEventHandler(AddressOf SyncToolState))
                    UnsubscribeToggleChanged(_toggleButtons(key), New RibbonToggleButton.ToggleChangedEventHandler(AddressOf OnToggleButtonChanged))
                    _toggleButtons.Remove(key)
                End If

                If _checkBoxTools.ContainsKey(key) Then
                    _checkBoxTools.Remove(key)
                End If

                If _checkBoxes.ContainsKey(key) Then
                    UnsubscribeEnabledChanged(_checkBoxes(key), New RibbonToolBase.EnabledChangedEventHandler(AddressOf SyncToolState))
                    UnsubscribeCheckedChanged(_checkBoxes(key), New RibbonCheckBox.CheckedChangedEventHandler(AddressOf OnCheckBoxChanged))
                    _checkBoxes.Remove(key)
                End If

                If _listTools.ContainsKey(key) Then
                    _listTools.Remove(key)
                End If

                If _mruLists.ContainsKey(key) Then
                    UnsubscribeEnabledChanged(_mruLists(key), New RibbonToolBase.EnabledChangedEventHandler(AddressOf SyncToolState))
                    UnsubscribeListChanged(_mruLists(key), New RibbonMruList.ListChangedEventHandler(AddressOf OnMruListChanged))
                    _mruLists.Remove(key)
                End If

                If _comboBoxTools.ContainsKey(key) Then
                    _comboBoxTools.Remove(key)
                End If

                If _dropdownLists.ContainsKey(key) Then
                    UnsubscribeEnabledChanged(_dropdownLists(key), New RibbonToolBase.EnabledChangedEventHandler(AddressOf SyncToolState))
                    UnsubscribeItemAdded(_dropdownLists(key), New RibbonDropdownList.ItemAddedEventHandler(AddressOf AddDropdownItem))
                    UnsubscribeItemRemoved(_dropdownLists(key), New RibbonDropdownList.ItemRemovedEventHandler(AddressOf UpdateDropdownItem))
                    UnsubscribeItemSelected(_dropdownLists(key), New RibbonDropdownList.ItemSelectedEventHandler(AddressOf RefreshDropdownSelection))
                    UnsubscribeItemsCleared(_dropdownLists(key), New RibbonDropdownList.ItemsClearedEventHandler(AddressOf ClearDropdownItems))
                    _dropdownLists.Remove(key)
                End If

                If _textBoxTools.ContainsKey(key) Then
                    _textBoxTools.Remove(key)
                End If

                If _textBoxes.ContainsKey(key) Then
                    UnsubscribeEnabledChanged(_textBoxes(key), New RibbonToolBase.EnabledChangedEventHandler(AddressOf SyncToolState))
                    UnsubscribeTextChanged(_textBoxes(key), New RibbonTextBox.TextChangedEventHandler(AddressOf OnTextBoxChanged))
                    _textBoxes.Remove(key)
                End If

                If _popupMenuTools.ContainsKey(key) Then
                    _popupMenuTools.Remove(key)
                End If

                If _menuRibbonButtons.ContainsKey(key) Then
                    UnsubscribeEnabledChanged(_menuRibbonButtons(key), New RibbonToolBase.EnabledChangedEventHandler(AddressOf SyncToolState))
                    _menuRibbonButtons.Remove(key)
                End If

                If _optionTools.ContainsKey(key) Then
                    _optionTools.Remove(key)
                End If

                If _options.ContainsKey(key) Then
                    UnsubscribeEnabledChanged(_options(key), New RibbonToolBase.EnabledChangedEventHandler(AddressOf SyncToolState))
                    _options.Remove(key)
                End If
            Next
#End Region

            ' Option sets are removed from the toolbar only after the tools that referenced them
            ' have been removed.
            For Each currentOptionSet In optionSets
                RemoveOptionSet(GetOptionSets(GetToolbar(Me)), currentOptionSet)
            Next

            ' The lookup name is built from a resource string followed by the caption captured at
            ' the start.
            SetLookupName(Me, ConcatStrings(ResourceStrings.GetString(34438), caption))
        End Sub

        ''' <summary>
        ''' Walks the menu depth-first, so a nested menu's contents are added to the list before the
        ''' nested menu itself. Tools already in the list are not added again.
        ''' </summary>
        Private Sub CollectNestedTools(ByVal menu As PopupMenuTool, ByVal toolsToRemove As List(Of ToolBase))
            Dim tool As ToolBase

            For Each tool In menu.Tools
                If TypeOf tool Is PopupMenuTool Then
                    CollectNestedTools(CType(tool, PopupMenuTool), toolsToRemove)
                End If
                If Not toolsToRemove.Contains(tool) Then
                    toolsToRemove.Add(tool)
                End If
            Next
        End Sub
#End Region

        ''' <summary>
        ''' The keys are copied into a separate list first. The per-id calls then run over a fixed
        ''' set, and _contextualGroups is not being enumerated while they run.
        ''' </summary>
        Friend Sub RemoveAllToolGroups()
            Dim pair As KeyValuePair(Of Guid, RibbonModel.ContextualGroupInfo)
            Dim groupId As Guid
            Dim toDelete As New List(Of Guid)

            For Each pair In _contextualGroups
                toDelete.Add(pair.Key)
            Next

            For Each groupId In toDelete
                ApplyIdentifier(Me, groupId)
            Next
        End Sub

#Region "Get Localized String"
        ''' <summary>
        ''' Looks up text by a resource key, the group id and the name, and casts the result to
        ''' String.
        ''' </summary>
        Private Function GetGroupText(ByVal groupId As Guid, ByVal name As String) As String
            Return DirectCast(LookupLocalizedString(Me, ResourceStrings.GetString(34486), groupId, name), String)
        End Function

        ''' <summary>
        ''' The palette check runs first, so a module implementing both interfaces uses its palette
        ''' Guid. Any other module type yields Nothing.
        ''' </summary>
        Private Function ResolveModuleText(ByVal targetModule As IModule, ByVal name As String) As String
            If TypeOf targetModule Is IPaletteModule Then
                Return DirectCast(FindByGuidAndName(Me, GetPaletteModuleGuid(CType(targetModule, IPaletteModule)), name), String)
            End If
            If TypeOf targetModule Is IModelViewModule Then
                Return DirectCast(FindByGuidAndName(Me, GetModuleGuid(targetModule), name), String)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Unlike ResolveModuleText, this returns an empty string instead of Nothing, both for an
        ''' unsupported module type and when the key does not parse.
        ''' </summary>
        Private Function ResolveModuleValue(ByVal targetModule As IModule, ByVal value As String) As String
            Dim moduleId As Guid
            Dim result As String

            result = ""
            If TypeOf targetModule Is IPaletteModule Then
                moduleId = GetPaletteModuleGuid(CType(targetModule, IPaletteModule))
            ElseIf TypeOf targetModule Is IModelViewModule Then
                moduleId = GetModuleGuid(targetModule)
            Else
                Return ""
            End If

            ' The module Guid chosen above scopes the parse. The result is returned only when the
            ' call reports success.
            If TryParseWorkspaceKey(value, ResourceStrings.GetString(34504), moduleId, result) Then
                Return result
            End If
            Return ""
        End Function
#End Region

        ''' <summary>
        ''' Scans the list linearly and returns the first item whose data equals the ribbon item's
        ''' data, or Nothing when no item matches.
        ''' </summary>
        Private Function FindMatchingValueListItem(ByVal list As ValueList, ByVal item As RibbonListItem) As ValueListItem
            Dim listItem As ValueListItem

            For Each listItem In GetValueListItems(list)
                If GetValueListItemData(listItem).Equals(GetRibbonListItemData(item)) Then
                    Return listItem
                End If
            Next
            Return Nothing
        End Function

    End Class
End Namespace
