' Connects module tabs and tool values in the Infragistics ribbon to the ribbon model, and adds
' contextual tabs for palette, model view and workspace modules. The Add and Activate methods
' return early for modules without a ribbon tab and for ids already in _contextualGroups, so each
' id gets at most one tab. They then resolve a tab for their own ribbon context and set the lookup
' name. Value and tooltip handlers copy changes from Infragistics tools back to the model objects,
' using tool keys as the lookup. The _hasPendingChange flag pairs the tooltip shown for a list
' item with hiding it before a dropdown opens.
Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Ribbon

Namespace App.Ribbon

	Partial Friend Class ModuleMenuBuilder

#Region "Instance Members"

		''' <summary>
		''' List tools for recent items.
		''' </summary>
		Private _listTools As Dictionary(Of String, Infragistics.Win.UltraWinToolbars.ListTool)

		''' <summary>
		''' Dropdowns within ribbon groups.
		''' </summary>
		Private _dropdownLists As Dictionary(Of String, RibbonDropdownList)

		''' <summary>
		''' Textboxes located in ribbon groups.
		''' </summary>
		Private _textBoxes As Dictionary(Of String, RibbonTextBox)

		''' <summary>
		''' The ID of the currently active tab.
		''' </summary>
		Private _activeTabId As System.Guid

		''' <summary>
		''' Either of the next two flags makes OnToolValueChanged ignore every value change, so
		''' ribbon edits do not reach the model while it is set.
		''' </summary>
		Private _isReadOnly As Boolean
		Private _isDisabled As Boolean
		''' <summary>
		''' Set after a list item tooltip is shown and cleared when that tooltip is hidden, so
		''' HideActiveToolTip runs at most once per shown tooltip.
		''' </summary>
		Private _hasPendingChange As Boolean

#End Region

#Region "Event Handlers"

		''' <summary>
		''' A dropdown or textbox within a ribbon group has changed its value.
		''' </summary>
		Private Sub OnToolValueChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolEventArgs)
			Dim cb As Infragistics.Win.UltraWinToolbars.ComboBoxTool = Nothing
			Dim key As String = Nothing
			Dim tb As Infragistics.Win.UltraWinToolbars.TextBoxTool = Nothing

			' Both flags are checked with Or rather than OrElse, so both are evaluated; either
			' flag being True ends the handler.
			If (_isReadOnly Or _isDisabled) Then
				Return
			End If

			key = DirectCast(GetToolKey(GetEventTool(e)), String)

			' Dropdowns are checked before textboxes, so a key registered in both updates only the
			' dropdown. A key found in neither dictionary is ignored.
			If (_dropdownLists.ContainsKey(key)) Then
				cb = CType(GetEventTool(e), Infragistics.Win.UltraWinToolbars.ComboBoxTool)
				' The selected ValueListItem is wrapped as a model dropdown item before it becomes
				' the model's selection.
				SetDropdownSelectedItem(_dropdownLists(key), CreateDropdownItem(Me, _dropdownLists(key), CType(GetComboSelectedItem(cb), Infragistics.Win.ValueListItem)))
			ElseIf (_textBoxes.ContainsKey(key)) Then
				tb = CType(GetEventTool(e), Infragistics.Win.UltraWinToolbars.TextBoxTool)
				SetRibbonTextBoxText(_textBoxes(key), GetTextBoxToolText(tb))
			End If
		End Sub

		''' <summary>
		''' Shows the tooltip of a list item.
		''' </summary>
		Private Sub OnToolTipRequested(ByVal sender As Object, ByVal e As Infragistics.Win.UIElementEventArgs)
			' The element context gives the list item under the pointer; if there is none, the
			' pointer is not over a list item and no tooltip is shown.
			Dim li As Infragistics.Win.UltraWinToolbars.ListToolItem = CType(GetElementContext(GetEventElement(e), GetType(Infragistics.Win.UltraWinToolbars.ListToolItem)), Infragistics.Win.UltraWinToolbars.ListToolItem)

			If (li Is Nothing) Then
				Return
			End If

			Dim info As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = CType(GetToolTipInfo(GetDockFrameRibbon(_host), GetElementControl(GetEventElement(e))), Infragistics.Win.UltraWinToolTip.UltraToolTipInfo)
			' The tooltip text is the item's value converted with ToString, so a Nothing value
			' would fail here.
			SetToolTipText(info, GetListItemValue(li).ToString())
			ShowControlToolTip(GetDockFrameRibbon(_host), GetElementControl(GetEventElement(e)))
			' Lets OnBeforeToolDropdown know that a tooltip is showing and must be hidden before a
			' dropdown opens.
			_hasPendingChange = True
		End Sub

		''' <summary>
		''' Hides the pending tooltip before a dropdown opens.
		''' </summary>
		Private Sub OnBeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.CancelableToolEventArgs)
			If (_hasPendingChange) Then
				_hasPendingChange = False
				HideActiveToolTip(GetDockFrameRibbon(_host))
			End If
		End Sub

#End Region

#Region "Instance Methods"

		''' <summary>
		''' Adds a tab for a palette module.
		''' </summary>
		Friend Sub AddPaletteTab(ByVal paletteModule As IPaletteModule)
			' Modules without IWithRibbonTab have no model tab to show, so they are skipped.
			If (Not TypeOf paletteModule Is IWithRibbonTab) Then
				Return
			End If

			' The module's Guid keys _contextualGroups; an id already present means its tab
			' exists, so nothing is added twice.
			If (_contextualGroups.ContainsKey(GetPaletteModuleGuid(paletteModule))) Then
				Return
			End If

			Dim text As String = DirectCast(GetModuleName(paletteModule), String)
			Dim id As System.Guid = GetPaletteModuleGuid(paletteModule)
			Dim associatedTool As IWithRibbonTab = CType(paletteModule, IWithRibbonTab)
			Dim tab As Infragistics.Win.UltraWinToolbars.RibbonTab = CType(ResolveRibbonContext(Me, text, id, associatedTool, Frame.RibbonContext.Palette, True), Infragistics.Win.UltraWinToolbars.RibbonTab)

			If (tab Is Nothing) Then
				Return
			End If

			' The new palette tab is added hidden; showing it is left to other code.
			SetRibbonTabVisible(ResolveProviderValue(_contextualGroups(id)), False)
			SetLookupName(Me, ConcatStrings(ResourceStrings.GetString(34048), GetModuleName(paletteModule)))
		End Sub

		''' <summary>
		''' Deactivates the current tab and adds a canvas tab for a palette module.
		''' </summary>
		Friend Sub ActivatePaletteTab(ByVal paletteModule As IPaletteModule)
			' Guid.Empty marks that no tab is active. Any earlier active tab is passed to
			' ApplyIdentifier and the marker is cleared before the new module is checked, so this
			' happens even when the method later returns early.
			If (Not _activeTabId.Equals(System.Guid.Empty)) Then
				ApplyIdentifier(Me, _activeTabId)
				_activeTabId = System.Guid.Empty
			End If

			If (Not TypeOf paletteModule Is IWithRibbonTab) Then
				Return
			End If

			' Returns before recording an active id, so after this return _activeTabId stays
			' Guid.Empty.
			If (_contextualGroups.ContainsKey(GetPaletteModuleGuid(paletteModule))) Then
				Return
			End If

			Dim text As String = DirectCast(GetModuleName(paletteModule), String)
			Dim id As System.Guid = GetPaletteModuleGuid(paletteModule)
			Dim associatedTool As IWithRibbonTab = CType(paletteModule, IWithRibbonTab)
			Dim tab As Infragistics.Win.UltraWinToolbars.RibbonTab = CType(ResolveRibbonContext(Me, text, id, associatedTool, Frame.RibbonContext.Canvas, True), Infragistics.Win.UltraWinToolbars.RibbonTab)

			If (tab Is Nothing) Then
				Return
			End If

			' _activeTabId is recorded only once a canvas tab exists, so the next call can reset
			' it.
			_activeTabId = id
			SetLookupName(Me, ConcatStrings(ResourceStrings.GetString(34108), GetModuleName(paletteModule)))
			ApplyIdentifierFlag(Me, _activeTabId, False)
		End Sub

		''' <summary>
		''' Adds a tab for a model view.
		''' </summary>
		Friend Sub AddModelViewTab(ByVal text As String, ByVal id As System.Guid, ByVal associatedTool As IWithRibbonTab)
			' Unlike the palette and workspace methods, this one takes the tab source directly and
			' rejects Nothing instead of testing a type.
			If (associatedTool Is Nothing) Then
				Return
			End If

			If (_contextualGroups.ContainsKey(id)) Then
				Return
			End If

			Dim tab As Infragistics.Win.UltraWinToolbars.RibbonTab = CType(ResolveRibbonContext(Me, text, id, associatedTool, Frame.RibbonContext.ModelView, True), Infragistics.Win.UltraWinToolbars.RibbonTab)

			If (tab IsNot Nothing) Then
				SetLookupName(Me, ConcatStrings(ResourceStrings.GetString(34166), text))
			End If
		End Sub

		''' <summary>
		''' Adds a tab for a workspace module.
		''' </summary>
		Friend Function TryAddWorkspaceTab(ByVal workspaceModule As Workspace.IWorkspaceModule) As Boolean
			' Returns False in three cases: the module has no ribbon tab, its id is already
			' registered, or no tab is resolved. It returns True only after a tab is added and the
			' lookup name is set.
			If (Not TypeOf workspaceModule Is IWithRibbonTab) Then
				Return False
			End If

			If (_contextualGroups.ContainsKey(GetModuleGuid(workspaceModule))) Then
				Return False
			End If

			Dim text As String = DirectCast(GetModuleName(workspaceModule), String)
			Dim id As System.Guid = GetModuleGuid(workspaceModule)
			Dim associatedTool As IWithRibbonTab = CType(workspaceModule, IWithRibbonTab)
			Dim tab As Infragistics.Win.UltraWinToolbars.RibbonTab = CType(ResolveRibbonContext(Me, text, id, associatedTool, Frame.RibbonContext.Workspace, True), Infragistics.Win.UltraWinToolbars.RibbonTab)

			If (tab Is Nothing) Then
				Return False
			End If

			SetLookupName(Me, ConcatStrings(ResourceStrings.GetString(34230), GetModuleName(workspaceModule)))
			Return True
		End Function

		''' <summary>
		''' Adds the ribbon tools to the tools collection.
		''' </summary>
		Private Sub PopulateTools(ByVal ribbonTools As RibbonToolCollection, ByVal toolCollection As Infragistics.Win.UltraWinToolbars.ToolsCollection)
			Dim mru As RibbonMruList = Nothing
			Dim mruTool As Infragistics.Win.UltraWinToolbars.ListTool = Nothing
			Dim buttonId As System.Guid

			' Each tool first gets its own item key as its tool key. Buttons go straight into the
			' Infragistics collection; MRU lists also get list tool registration.
			For Each item As RibbonToolBase In CType(ribbonTools, System.Collections.ObjectModel.Collection(Of RibbonToolBase))

				SetToolKey(item, GetItemKey(item))

				If (TypeOf item Is RibbonButton) Then
					AddButtonToCollection(Me, CType(item, RibbonButton), toolCollection, GetItemKey(item), buttonId)

				ElseIf (TypeOf item Is RibbonMruList) Then
					mru = CType(item, RibbonMruList)

					' An MRU key that equals the resource string is formatted together with the
					' list's scope, so that shared key becomes distinct per scope; any other key
					' stays as it is.
					If (DirectCast(GetItemKey(mru), String) <> ResourceStrings.GetString(34294)) Then
						SetToolKey(mru, GetItemKey(item))
					Else
						SetToolKey(mru, FormatText(ResourceStrings.GetString(34322), GetItemKey(item), GetMruScope(mru)))
					End If

					' Register the list tool of the mru list
					mruTool = CType(AddMruList(Me, mru, toolCollection, GetToolKey2(mru)), Infragistics.Win.UltraWinToolbars.ListTool)
					' Both dictionaries use the final tool key, and Dictionary.Add throws on a
					' duplicate, so two MRU lists with the same key and scope cannot both be
					' populated.
					_mruLists.Add(DirectCast(GetToolKey2(mru), String), mru)
					_listTools.Add(DirectCast(GetToolKey2(mru), String), mruTool)
					SubscribeListChanged(mru, New RibbonMruList.ListChangedEventHandler(AddressOf OnMruListChanged))

				End If

			Next
		End Sub

		''' <summary>
		''' Creates a new tab.
		''' </summary>
		''' <param name="text">The label.</param>
		Private Function CreateRibbonTab(ByVal text As String, ByVal id As System.Guid, ByVal associatedTool As IWithRibbonTab, ByVal context As Frame.RibbonContext, ByVal addIdAsKey As Boolean) As Infragistics.Win.UltraWinToolbars.RibbonTab
			Dim groupInfo As RibbonModel.ContextualGroupInfo = Nothing
			Dim contextualGroup As Infragistics.Win.UltraWinToolbars.ContextualTabGroup = Nothing
			Dim result As Infragistics.Win.UltraWinToolbars.RibbonTab = Nothing
			Dim modelTab As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab = Nothing

			' Returns Nothing when the module provides no model tab or that tab has no groups, so
			' empty tabs are never created.
			modelTab = CType(GetRibbonTab2(associatedTool), Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab)

			If (modelTab Is Nothing) Then
				Return Nothing
			End If

			If (GetGroupCount(GetTabGroups(modelTab)) = 0) Then
				Return Nothing
			End If

			contextualGroup = CType(ResolveContextTab(Me, context), Infragistics.Win.UltraWinToolbars.ContextualTabGroup)

			' Create the actual RibbonTab
			result = CType(AddRibbonTab(GetRibbonTabs(_activeModule), id.ToString()), Infragistics.Win.UltraWinToolbars.RibbonTab)

			' When the contextual group caption is longer than the tab text, the text is padded to
			' the caption length plus two before the suffix is appended. For example, a
			' 10-character caption and the 5-character text "Walls" give a padded width of 12.
			If (GetStringLength(GetContextualGroupCaption(contextualGroup)) > GetStringLength(text)) Then
				SetRibbonTabCaption(result, ConcatStrings(PadText(text, GetStringLength(GetContextualGroupCaption(contextualGroup)) + 2, " "c), ResourceStrings.GetString(34338)))
			Else
				SetRibbonTabCaption(result, text)
			End If

			SetContextualTabGroup(result, contextualGroup)

			' The model tab is bound with the real id only when addIdAsKey is True.
			If (addIdAsKey) Then
				BindRibbonTab(Me, modelTab, result, id)
			End If

			groupInfo = New RibbonModel.ContextualGroupInfo(result, context, associatedTool)
			' Registers the tab under its id; this is the entry the Add methods check to skip
			' duplicates.
			_contextualGroups.Add(id, groupInfo)

			Return result
		End Function

		''' <summary>
		''' Attaches a ribbon tab of the model to an actual ribbon tab.
		''' </summary>
		Private Sub AttachTab(ByVal ribbonTab As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab, ByVal tab As Infragistics.Win.UltraWinToolbars.RibbonTab)
			' Binds with Guid.Empty instead of a module id, and adds no entry to
			' _contextualGroups.
			BindRibbonTab(Me, ribbonTab, tab, System.Guid.Empty)
		End Sub

#End Region

	End Class

End Namespace
