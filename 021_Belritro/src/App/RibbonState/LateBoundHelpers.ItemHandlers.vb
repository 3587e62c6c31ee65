' Event handlers that copy changes from ribbon model objects onto Infragistics UltraWinToolbars
' tools, and that show, hide or select ribbon tabs in response to palette and workspace events.
' Each control handler takes the sender's key from GetRibbonToolKey and looks up the matching tool
' in a per-kind dictionary: check boxes, toggle buttons, list tools, combo boxes, text boxes or
' popup menus. It then writes the new state onto that tool. Several handlers set a shared Boolean
' flag while they write and clear it afterwards. ToggleCheckBoxState and SyncToggleButton return
' at once while their own flag is set, so a write that raises the same event again is not
' processed twice.
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports PaletteDocking
Imports PaletteEvents
Imports RibbonTabs

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers

    ''' <summary>
    ''' True only while UpdateComboValue assigns the combo's selected item, and False at every other
    ''' time.
    ''' </summary>
    Private _isUpdatingComboSelection As Boolean

    ''' <summary>
    ''' Inverts the toolbar state button's current checked state instead of copying the sender's
    ''' value, so the two agree only if they already agreed before the event. A sender with no
    ''' registered check-box tool is ignored.
    ''' </summary>
    Private Sub ToggleCheckBoxState(sender As RibbonCheckBox, e As EventArgs)
        Dim tool As Infragistics.Win.UltraWinToolbars.StateButtonTool

        If _isUpdatingCheckBox Then
            Return
        End If

        If _checkBoxTools.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _checkBoxTools(GetRibbonToolKey(sender))
            _isUpdatingCheckBox = True
            ' toggle toolbar state button if existing
            SetStateButtonChecked(tool, Not IsStateButtonChecked(tool))
            _isUpdatingCheckBox = False
        End If

    End Sub

    ''' <summary>
    ''' Copies the image, caption, size and checked state from the ribbon toggle onto its toolbar
    ''' tool. The guard flag makes a nested call return early. Membership is tested in
    ''' _toggleButtons but the tool is read from _buttonsByName, so any key in the first dictionary
    ''' must also exist in the second, or the indexer throws.
    ''' </summary>
    Private Sub SyncToggleButton(sender As RibbonToggleButton, e As EventArgs)
        Dim image As Bitmap
        Dim tool As Infragistics.Win.UltraWinToolbars.StateButtonTool

        If _isToggleActive Then
            Exit Sub
        End If

        _isToggleActive = True

        If _toggleButtons.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _buttonsByName(GetRibbonToolKey(sender))
            image = CType(GetToggleButtonImage(sender), Bitmap)

            ' With no image the tool shows text only, and any image already stored in its
            ' appearances is left in place.
            If image Is Nothing Then
                SetToolDisplayStyle(GetSharedProps(tool), Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways)
            Else
                SetToolDisplayStyle(GetSharedProps(tool), Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText)

                ' The image goes to the small or large appearance set that matches the sender's
                ' size. Any other size value leaves both sets untouched.
                Select Case GetToggleButtonSize(sender)
                    Case RibbonButtonSize.Small
                        SetAppearanceImage(GetToolAppearance(GetSmallAppearances(GetSharedProps(tool))), image)
                    Case RibbonButtonSize.Large
                        SetAppearanceImage(GetToolAppearance(GetLargeAppearances(GetSharedProps(tool))), image)
                End Select
            End If

            SetToolCaption(GetToolInstanceProps(tool), GetToggleButtonCaption(sender))

            ' A preferred ribbon size is applied only when there is an image. Small maps to Normal
            ' and Large maps to Large.
            If image IsNot Nothing Then
                Select Case GetToggleButtonSize(sender)
                    Case RibbonButtonSize.Small
                        SetPreferredRibbonSize(GetToolInstanceProps(tool), Infragistics.Win.UltraWinToolbars.RibbonToolSize.Normal)
                    Case RibbonButtonSize.Large
                        SetPreferredRibbonSize(GetToolInstanceProps(tool), Infragistics.Win.UltraWinToolbars.RibbonToolSize.Large)
                End Select
            End If

            SetStateButtonChecked(tool, IsToggleOn(sender))
        End If

        _isToggleActive = False

    End Sub

    ''' <summary>
    ''' Rebuilds the whole list on each call rather than patching it. Every item gets a new GUID
    ''' key, so keys from earlier builds never collide. The sender must have a registered list tool,
    ''' because the indexer throws otherwise.
    ''' </summary>
    Private Sub RebuildMruList(sender As RibbonMruList, e As EventArgs)
        Dim listTool As Infragistics.Win.UltraWinToolbars.ListTool

        listTool = _listTools(GetRibbonToolKey(sender))

        ClearListToolItems(GetListToolItems(listTool))

        For Each item As RibbonListItem In sender.Items
            Dim listItem As Infragistics.Win.UltraWinToolbars.ListToolItem = CType(AddListToolItem(GetListToolItems(listTool), CreateNewGuid().ToString(), GetItemText(item)), Infragistics.Win.UltraWinToolbars.ListToolItem)
            SetListToolItemValue(listItem, GetObjectValueOrSelf(GetRibbonListItemData(item)))
        Next

    End Sub

    ''' <summary>
    ''' Appends one value-list item built from the event item's data value and text. The combo is
    ''' then enabled, since it now holds at least one entry.
    ''' </summary>
    Private Sub AddComboItem(sender As RibbonDropdownList, e As RibbonListEventArgs)
        Dim comboBox As Infragistics.Win.UltraWinToolbars.ComboBoxTool

        comboBox = _comboBoxTools(GetRibbonToolKey(sender))

        AddValueListItem(GetValueListItems(GetComboBoxValueList(comboBox)), New Infragistics.Win.ValueListItem(GetObjectValueOrSelf(GetRibbonListItemData(GetListEventItem(e))), GetItemText(GetListEventItem(e))))
        SetSharedPropsEnabled(GetSharedProps(comboBox), True)

    End Sub

    ''' <summary>
    ''' Despite its name, this removes the event's item from the combo. When the last entry goes,
    ''' the count drops to 0 and the combo is disabled. Example: a combo with one item, after
    ''' removal, has 0 items and is disabled. If the item is not found, nothing changes.
    ''' </summary>
    Private Sub SyncComboSelection(sender As RibbonDropdownList, e As RibbonListEventArgs)
        Dim comboBox As Infragistics.Win.UltraWinToolbars.ComboBoxTool
        Dim valueItem As Infragistics.Win.ValueListItem

        valueItem = Nothing
        comboBox = _comboBoxTools(GetRibbonToolKey(sender))
        valueItem = FindValueListItem(GetComboBoxValueList(comboBox), GetListEventItem(e))

        If valueItem IsNot Nothing Then
            RemoveValueListItem(GetValueListItems(GetComboBoxValueList(comboBox)), valueItem)

            If GetCollectionCount(GetValueListItems(GetComboBoxValueList(comboBox))) = 0 Then
                SetSharedPropsEnabled(GetSharedProps(comboBox), False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Selects the value-list item that matches the event item. An item with no match leaves the
    ''' current selection as it is.
    ''' </summary>
    Private Sub UpdateComboValue(sender As RibbonDropdownList, e As RibbonListEventArgs)
        Dim comboBox As Infragistics.Win.UltraWinToolbars.ComboBoxTool
        Dim valueItem As Infragistics.Win.ValueListItem

        valueItem = Nothing
        comboBox = _comboBoxTools(GetRibbonToolKey(sender))
        valueItem = FindValueListItem(GetComboBoxValueList(comboBox), GetListEventItem(e))

        If valueItem IsNot Nothing Then
            _isUpdatingComboSelection = True
            SetComboBoxSelectedItem(comboBox, valueItem)
            _isUpdatingComboSelection = False
        End If

    End Sub

    ''' <summary>
    ''' Empties the value list but does not change the enabled state, unlike the single-item removal
    ''' above.
    ''' </summary>
    Private Sub ClearComboItems(sender As RibbonDropdownList, e As EventArgs)
        Dim comboBox As Infragistics.Win.UltraWinToolbars.ComboBoxTool

        comboBox = _comboBoxTools(GetRibbonToolKey(sender))

        ClearValueListItems(GetValueListItems(GetComboBoxValueList(comboBox)))

    End Sub

    Private Sub SyncTextBox(sender As RibbonTextBox, e As EventArgs)
        Dim textBox As Infragistics.Win.UltraWinToolbars.TextBoxTool

        textBox = _textBoxTools(GetRibbonToolKey(sender))

        ' Writes only when the texts differ. This skips a redundant assignment and the change
        ' events it could raise, and _isDropDownEditing stays set only during that write.
        If CompareStrings(GetTextBoxToolText(textBox), GetTextBoxText(sender), False) <> 0 Then
            _isDropDownEditing = True
            SetTextBoxToolText(textBox, GetTextBoxText(sender))
            _isDropDownEditing = False
        End If

    End Sub

    Private Sub AddMenuItem(sender As RibbonButton, e As RibbonMenuItemAddedEventArgs)
        Dim popupMenu As Infragistics.Win.UltraWinToolbars.PopupMenuTool

        ' Senders without a registered popup menu are ignored. The new entry is built with the
        ' sender's owner GUID.
        If _popupMenuTools.ContainsKey(GetRibbonToolKey(sender)) Then
            popupMenu = _popupMenuTools(GetRibbonToolKey(sender))
            BuildMenuItem(GetAddedMenuItem(e), popupMenu, GetButtonOwnerGuid(sender))
        End If

    End Sub

    ''' <summary>
    ''' Finds the menu tool by a linear scan, matching any tool whose key ends with the removed
    ''' item's key. Only the first match is removed. Every tool in the menu must be a ButtonTool for
    ''' the cast to succeed.
    ''' </summary>
    Private Sub RemoveMenuItem(sender As RibbonButton, e As RibbonMenuItemRemovedEventArgs)
        Dim popupMenu As Infragistics.Win.UltraWinToolbars.PopupMenuTool
        Dim foundTool As Infragistics.Win.UltraWinToolbars.ButtonTool
        Dim currentTool As Infragistics.Win.UltraWinToolbars.ButtonTool
        Dim toolEnumerator As Infragistics.Win.UltraWinToolbars.ToolEnumerator

        foundTool = Nothing

        If _popupMenuTools.ContainsKey(GetRibbonToolKey(sender)) Then
            popupMenu = _popupMenuTools(GetRibbonToolKey(sender))
            toolEnumerator = CType(GetToolsEnumerator(GetPopupMenuTools(popupMenu)), Infragistics.Win.UltraWinToolbars.ToolEnumerator)

            While MoveNextItem(toolEnumerator)
                currentTool = CType(GetCurrentTool(toolEnumerator), Infragistics.Win.UltraWinToolbars.ButtonTool)
                If EndsWithText(GetToolKey(currentTool), GetRibbonItemKey(GetRemovedMenuItem(e))) Then
                    foundTool = currentTool
                    Exit While
                End If
            End While

            If foundTool IsNot Nothing Then
                RemoveTool(GetPopupMenuTools(popupMenu), foundTool)
            End If
        End If

    End Sub

    Private Sub ApplyTabVisibility(sender As PaletteInstanceBroker, e As PaletteModuleEventArgs)
        ' Activation ensures the palette's tab exists. Deactivation hides the contextual tab found
        ' by the palette instance GUID, and any other state is ignored.
        Select Case GetActivationState(e)
            Case PaletteActivationState.Activated
                EnsurePaletteTab(GetWrappedValue(e))
            Case PaletteActivationState.Deactivated
                HideContextualTab(GetPaletteInstanceGuid(GetWrappedValue(e)))
        End Select

    End Sub

    Private Sub ProcessPanelUpdate(sender As PaletteInstanceBroker, e As PaletteModuleEventArgs)
        ' On activation it syncs the tab and records the instance GUID, then sends a notice built
        ' from a resource string and the module name.
        If GetActivationState(e) = PaletteActivationState.Activated Then
            SyncActiveTab(GetPaletteInstanceGuid(GetWrappedValue(e)))
            SetIdentifier(GetPaletteInstanceGuid(GetWrappedValue(e)))
            NotifyIfEnabled(ConcatStrings(ResourceStrings.StringTable.GetString(35196), GetModuleName(GetWrappedValue(e))))
        ElseIf GetActivationState(e) = PaletteActivationState.Deactivated Then
            ' On deactivation it falls back to the tab stored for _activeId if one exists.
            ' Otherwise, when the home tab is enabled, it uses the tab whose key comes from a
            ' resource string. Either tab is selected only when auto-select is on.
            If _tabsById.ContainsKey(_activeId) Then
                If GetAutoselectContextTab(GetRibbonConfiguration(_frameConfiguration)) Then
                    SetSelectedRibbonTab(_ribbon, GetWrappedObject(_tabsById(_activeId)))
                End If
            ElseIf GetUseHomeTab(GetRibbonConfiguration(_frameConfiguration)) Then
                If GetAutoselectContextTab(GetRibbonConfiguration(_frameConfiguration)) Then
                    SetSelectedRibbonTab(_ribbon, GetRibbonTabByKey(GetRibbonTabs(_ribbon), ResourceStrings.StringTable.GetString(35240)))
                    SetIdentifier(GetIdentifier())
                End If
            End If
        End If

    End Sub

    Private Sub RemoveTab(sender As PaletteInstanceBroker, e As PaletteModuleEventArgs)
        ' Hides the contextual tab that belongs to the closed palette instance.
        HideContextualTab(GetPaletteInstanceGuid(GetWrappedValue(e)))
    End Sub

    Private Sub OnWorkspaceOpened(sender As PaletteInstanceBroker, e As WorkspaceOpenedEventArgs)
        ' The module's tab is shown only when TryEnsureWorkspaceTab reports success.
        If TryEnsureWorkspaceTab(GetOpenedWorkspace(e)) Then
            ShowRibbonTab(GetModuleGuid(GetOpenedWorkspace(e)), True)
        End If

    End Sub

    Private Sub OnWorkspaceOpening(sender As PaletteInstanceBroker, e As WorkspaceOpeningInternalEventArgs)
        ' Clears the pending-refresh state and sets visibility before RefreshLayout runs, so the
        ' layout pass sees both values.
        SetPendingRefresh(False)
        SetVisibilityState(True)
        RefreshLayout()

    End Sub

End Class
End Namespace
