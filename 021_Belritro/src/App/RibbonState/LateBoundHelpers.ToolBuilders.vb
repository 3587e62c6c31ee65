' Turns ribbon description objects (menu items, MRU lists, dropdown lists, text boxes, toggle
' buttons and check boxes) into Infragistics toolbar tools. Each builder follows the same order:
' create the tool under a key, pass it to AddRootTool with _hostControl, add an instance of that
' key to the target collection (a popup menu, a tool collection or a ribbon group), then set
' per-instance properties on the instance looked up by key. Settings on SharedProps or on the root
' tool reach every instance of the key, while caption, group start and width are set on the one
' instance. BuildMenuItem hands nested items and the new popup tool to AddMenuItems, and
' BuildToggleButton raises _isToggleActive around setting its checked state.
#Region "Imports"

Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win

#End Region ' Imports

Namespace App.RibbonState

Partial Friend Class LateBoundHelpers

#Region "Constants and variables"

    ''' <summary> Set while the state of a toggle button is changed. </summary>
    Private _isToggleActive As Boolean

#End Region ' Constants and variables

#Region "Methods"

#Region "- Toolbar helpers"

    ''' <summary>
    ''' Chooses one of three shapes for a menu item: a popup menu when it has sub items, a label
    ''' when it is marked as one, otherwise a button. The sub-item test comes first, so an item with
    ''' sub items is never built as a label. Popups and buttons are keyed by the control id built
    ''' from the add-in id and the item key, while labels get a fresh Guid key, so two labels with
    ''' the same caption never share a key.
    ''' </summary>
    Private Sub BuildMenuItem(ByVal aRibbonMenuItem As RibbonMenuItem,
                              ByVal aPopupMenuTool As UltraWinToolbars.PopupMenuTool,
                              ByVal aParentAddInId As Guid)

        Dim lLabelKey As String
        Dim lLabelTool As UltraWinToolbars.LabelTool
        Dim lButtonTool As UltraWinToolbars.ButtonTool
        Dim lTool As UltraWinToolbars.ToolBase
        Dim lNewPopupMenuTool As UltraWinToolbars.PopupMenuTool
        Dim lControlId As String
        Dim lToolId As Guid
        Dim lInstanceProps As UltraWinToolbars.InstanceProps

        ' Get control id
        lControlId = GetStringForId(aParentAddInId, GetRibbonItemKey(aRibbonMenuItem))

        If HasSubMenuItems(aRibbonMenuItem) Then

            ' Subitems
            lNewPopupMenuTool = CreatePopupMenuTool(ConvertMenuItemToButton(aRibbonMenuItem), GetPopupMenuTools(aPopupMenuTool), lControlId)
            Call ApplyToolTip(lNewPopupMenuTool, GetToolTipText(aRibbonMenuItem), GetToolCaption(aRibbonMenuItem))
            ' ShowToolTips is switched on in the new popup's own settings, which apply to the
            ' tools listed inside it.
            Call SetSettingsShowToolTips(GetPopupMenuSettings(lNewPopupMenuTool), DefaultableBoolean.True)

            ' Load subitems
            Call AddMenuItems(GetMenuSubItems(aRibbonMenuItem), lNewPopupMenuTool, aParentAddInId)

        ElseIf IsMenuItemLabel(aRibbonMenuItem) Then

            ' Label
            lToolId = CreateNewGuid()
            ' The same key string is used for the root label tool and for the menu reference, and
            ' the two must match for AddToolByKey to find the label.
            lLabelKey = lToolId.ToString
            lLabelTool = New UltraWinToolbars.LabelTool(lLabelKey)
            Call SetToolCaption(GetSharedProps(lLabelTool), GetToolCaption(aRibbonMenuItem))
            ' The label is added to the root tools before the menu adds it by key; reversing these
            ' calls would reference a key that is not yet registered.
            Call AddRootTool(_hostControl, lLabelTool)
            Call AddToolByKey(GetPopupMenuTools(aPopupMenuTool), lLabelKey)

        Else

            ' Button
            lButtonTool = CreateToolButton(lControlId, GetToolCaption(aRibbonMenuItem), Nothing, GetToolTipText(aRibbonMenuItem), GetMenuItemImage(aRibbonMenuItem))
            ' AddToolByKey returns this menu's own instance of the button, and the cast to
            ' ToolBase gives access to its InstanceProps, so the settings below affect only this
            ' menu entry.
            lTool = DirectCast(AddToolByKey(GetPopupMenuTools(aPopupMenuTool), GetToolKey(lButtonTool)), UltraWinToolbars.ToolBase)

            ' Bind properties
            lInstanceProps = DirectCast(GetToolInstanceProps(lTool), UltraWinToolbars.InstanceProps)
            ' The large image on the menu is aligned to the top of the entry.
            Call SetAppearanceImageVAlign(GetToolAppearanceOnMenu(GetLargeAppearances(lInstanceProps)), VAlign.Top)

            ' Begin group
            If GetBeginGroup(aRibbonMenuItem) Then
                ' Only a True begin-group flag is written; when it is False the instance keeps its
                ' default.
                Call SetIsFirstInGroup(lInstanceProps, True)
            End If

            lInstanceProps = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Builds an optional caption label followed by a text-only list tool whose items mirror the
    ''' MRU entries. The label is built only when the caption is not null or empty, and it is added
    ''' to the collection before the list tool. An empty Items collection still yields a list tool,
    ''' just with no items. The list tool is keyed by aToolName, the same key the final AddToolByKey
    ''' uses.
    ''' </summary>
    Private Function BuildMruList(ByVal aMruList As RibbonMruList,
                                  ByVal aToolCollection As UltraWinToolbars.ToolsCollection,
                                  ByVal aToolName As String) As UltraWinToolbars.ListTool

        Dim aToolId As Guid
        Dim aLabelKey As String
        Dim aLabelTool As UltraWinToolbars.LabelTool
        Dim aListTool As UltraWinToolbars.ListTool
        Dim aListToolItem As UltraWinToolbars.ListToolItem

#Region "Label"

        If Not IsNullOrEmptyString(GetToolCaption(aMruList)) Then

            ' Get LabelToolId
            aToolId = CreateNewGuid()
            aLabelKey = aToolId.ToString

            ' Create label
            aLabelTool = New UltraWinToolbars.LabelTool(aLabelKey)
            Call SetToolCaption(GetSharedProps(aLabelTool), GetToolCaption(aMruList))

            ' Add control
            Call AddRootTool(_hostControl, aLabelTool)
            Call AddToolByKey(aToolCollection, aLabelKey)

        End If

#End Region ' Label

#Region "ListTool"

        ' Create list tool
        aListTool = New UltraWinToolbars.ListTool(aToolName)
        ' Checkmarks are turned off, so no entry is shown as the current one.
        Call SetListToolDisplayCheckmark(aListTool, False)

        ' Set tool style
        Call SetToolDisplayStyle(GetSharedProps(aListTool), UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways)

        ' Add control
        Call AddRootTool(_hostControl, aListTool)

        ' Add items
        For Each aMRUItem As RibbonListItem In aMruList.Items

            ' Create item
            aToolId = CreateNewGuid()
            ' A new Guid per item keeps item keys distinct even when two entries have the same
            ' text.
            aListToolItem = DirectCast(AddListToolItem(GetListToolItems(aListTool), aToolId.ToString, GetListItemText(aMRUItem)), UltraWinToolbars.ListToolItem)
            ' The list item's value is what GetObjectValueOrSelf returns for the entry's data, not
            ' the display text.
            Call SetListToolItemValue(aListToolItem, GetObjectValueOrSelf(GetRibbonListItemData(aMRUItem)))

        Next

        ' Add to collection
        Call AddToolByKey(aToolCollection, aToolName)

#End Region ' ListTool

        ' Return tool
        Return aListTool

    End Function

    ''' <summary>
    ''' Builds a combo box whose value list mirrors the dropdown's items and whose selection matches
    ''' the dropdown's selected item. aSelectedItem starts as Nothing, so if no item compares equal
    ''' the combo is given Nothing as its selection; if several compare equal, the last match wins
    ''' because the loop keeps overwriting it. Example: items A, B, C with B selected leave
    ''' aSelectedItem pointing at the ValueListItem built for B.
    ''' </summary>
    Private Function BuildDropdownList(ByVal aRibbonDropdownList As RibbonDropdownList,
                                       ByVal aToolCollection As UltraWinToolbars.ToolsCollection,
                                       ByVal aToolName As String) As UltraWinToolbars.ComboBoxTool

        Dim aComboBoxTool As UltraWinToolbars.ComboBoxTool
        Dim aValueList As ValueList
        Dim aValueListItem As ValueListItem
        Dim aSelectedItem As ValueListItem
        Dim aInstanceProps As UltraWinToolbars.InstanceProps

        aSelectedItem = Nothing

        ' Create new control
        aComboBoxTool = New UltraWinToolbars.ComboBoxTool(aToolName)

        ' Set style
        Call SetComboBoxDropDownStyle(aComboBoxTool, DropDownStyle.DropDown)

        ' Create collection
        aValueList = New ValueList(GetListItemCount(aRibbonDropdownList.Items()))

        ' Create items
        For Each aRibbonListItem As RibbonListItem In aRibbonDropdownList.Items()

            ' Each ValueListItem pairs the item's data value with the text the user sees.
            aValueListItem = New ValueListItem(GetObjectValueOrSelf(GetRibbonListItemData(aRibbonListItem)), GetListItemText(aRibbonListItem))
            Call AddValueListItem(GetValueListItems(aValueList), aValueListItem)

            ' Determine whether the item is selected or not
            If IsListItemEqual(aRibbonListItem, GetDropdownSelectedItem(aRibbonDropdownList)) Then

                ' This item is selected
                aSelectedItem = aValueListItem

            End If

        Next

        ' Set characteristics
        Call SetComboBoxValueList(aComboBoxTool, aValueList)
        ' The selection is set only after the value list is attached, so the selected item belongs
        ' to the list the combo already holds.
        Call SetComboBoxSelectedItem(aComboBoxTool, aSelectedItem)

        ' Add tool
        Call AddRootTool(_hostControl, aComboBoxTool)
        ' The instance added here is looked up again by the same key below to reach its
        ' InstanceProps.
        Call AddToolByKey(aToolCollection, aToolName)

        ' Add text
        Call ApplyToolTip(aComboBoxTool, GetToolTipText(aRibbonDropdownList), GetToolCaption(aRibbonDropdownList))

        ' Bind properties
        aInstanceProps = DirectCast(GetToolInstanceProps(GetToolByKey(aToolCollection, aToolName)), UltraWinToolbars.InstanceProps)

        ' Caption
        Call SetToolCaption(aInstanceProps, GetResolvedCaption(aRibbonDropdownList))
        ' GetResolvedCaption sets the instance caption, while GetToolCaption was only passed to
        ' ApplyToolTip above; the width comes from the dropdown's initial width.
        Call SetIsFirstInGroup(aInstanceProps, GetBeginGroup(aRibbonDropdownList))
        Call SetToolWidth(aInstanceProps, GetDropdownInitialWidth(aRibbonDropdownList))

        aInstanceProps = Nothing

        Return aComboBoxTool

    End Function

    ''' <summary>
    ''' Follows the same order as the dropdown builder, without a value list: register, add by key,
    ''' tooltip, then the instance caption, group flag and width. Text and password character are
    ''' written on the root tool only after the instance exists.
    ''' </summary>
    Private Function BuildTextBox(ByVal aEditText As RibbonTextBox,
                                  ByVal aToolCollection As UltraWinToolbars.ToolsCollection,
                                  ByVal aToolName As String) As UltraWinToolbars.TextBoxTool

        Dim aTextBoxTool As UltraWinToolbars.TextBoxTool
        Dim aInstanceProps As UltraWinToolbars.InstanceProps

        ' Create new control
        aTextBoxTool = New UltraWinToolbars.TextBoxTool(aToolName)

        ' Add control
        Call AddRootTool(_hostControl, aTextBoxTool)
        Call AddToolByKey(aToolCollection, aToolName)

        ' Add text
        Call ApplyToolTip(aTextBoxTool, GetToolTipText(aEditText), GetToolCaption(aEditText))

        ' Bind properties
        aInstanceProps = DirectCast(GetToolInstanceProps(GetToolByKey(aToolCollection, aToolName)), UltraWinToolbars.InstanceProps)

        ' Caption
        Call SetToolCaption(aInstanceProps, GetResolvedCaption(aEditText))
        Call SetIsFirstInGroup(aInstanceProps, GetBeginGroup(aEditText))
        Call SetToolWidth(aInstanceProps, GetTextBoxInitialWidth(aEditText))

        aInstanceProps = Nothing

        ' Set values
        Call SetTextBoxToolText(aTextBoxTool, GetTextBoxText(aEditText))
        ' Both the text and the password character come straight from the ribbon text box and are
        ' set on the root tool, not on the instance.
        Call SetTextBoxToolPasswordChar(aTextBoxTool, GetTextBoxPasswordChar(aEditText))

        Return aTextBoxTool

    End Function

    ''' <summary>
    ''' Builds a state button shown as a push button on the ribbon and with a checkmark in menus.
    ''' Whether an image exists decides two things: image-and-text versus text-only display, and
    ''' whether a preferred ribbon size is set at all. With no image the instance keeps its default
    ''' size. The same bitmap serves both the large and small appearances, and the checked state is
    ''' applied only after the tool is placed in the group.
    ''' </summary>
    Private Function BuildToggleButton(ByVal aToggleButton As RibbonToggleButton,
                                       ByVal aRibbonGroup As UltraWinToolbars.RibbonGroup) As UltraWinToolbars.StateButtonTool

        Dim aImageLarge As Bitmap
        Dim aStateButtonTool As UltraWinToolbars.StateButtonTool
        Dim aInstanceProps As UltraWinToolbars.InstanceProps

#Region "Create control"

        ' Control
        aStateButtonTool = New UltraWinToolbars.StateButtonTool(GetRibbonToolKey(aToggleButton))

        ' Set display style
        Call SetStateButtonMenuDisplayStyle(aStateButtonTool, UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayCheckmark)
        Call SetStateButtonToolbarDisplayStyle(aStateButtonTool, UltraWinToolbars.StateButtonToolbarDisplayStyle.Button)

        ' Add text
        Call ApplyToolTip(aStateButtonTool, GetToolTipText(aToggleButton), GetToolCaption(aToggleButton))

        ' Add control
        Call AddRootTool(_hostControl, aStateButtonTool)

#End Region ' Create control

#Region "Image"

        ' Get image
        aImageLarge = DirectCast(GetToggleButtonImage(aToggleButton), Bitmap)

        ' Check not nothing
        If aImageLarge IsNot Nothing Then

            ' Set characteristics
            Call SetToolDisplayStyle(GetSharedProps(aStateButtonTool), UltraWinToolbars.ToolDisplayStyle.ImageAndText)

            ' Set image
            Call SetAppearanceImage(GetToolAppearance(GetLargeAppearances(GetSharedProps(aStateButtonTool))), aImageLarge)
            ' The small appearance reuses the large bitmap.
            Call SetAppearanceImage(GetToolAppearance(GetSmallAppearances(GetSharedProps(aStateButtonTool))), aImageLarge)

        Else

            ' Set characteristics
            Call SetToolDisplayStyle(GetSharedProps(aStateButtonTool), UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways)

        End If

#End Region ' Image

#Region "Bind properties to state button"

        ' Add to group
        Call AddToolByKey(GetGroupToolCollection(aRibbonGroup), GetRibbonToolKey(aToggleButton))

        ' Bind properties
        aInstanceProps = DirectCast(GetToolInstanceProps(GetToolByKey(GetGroupToolCollection(aRibbonGroup), GetRibbonToolKey(aToggleButton))), UltraWinToolbars.InstanceProps)

        ' Caption
        Call SetToolCaption(aInstanceProps, GetToggleButtonCaption(aToggleButton))

        ' Size
        If aImageLarge IsNot Nothing Then

            ' Only Large and Small are mapped, Small becoming the toolbar's Normal size; any other
            ' value leaves the preference untouched.
            Select Case GetToggleButtonSize(aToggleButton)
                Case RibbonButtonSize.Large
                    Call SetPreferredRibbonSize(aInstanceProps, UltraWinToolbars.RibbonToolSize.Large)
                Case RibbonButtonSize.Small
                    Call SetPreferredRibbonSize(aInstanceProps, UltraWinToolbars.RibbonToolSize.Normal)
            End Select

        End If

        Call SetIsFirstInGroup(aInstanceProps, GetBeginGroup(aToggleButton))

        aInstanceProps = Nothing

#End Region ' Bind properties to state button

        ' Set checked property
        _isToggleActive = True
        ' _isToggleActive is True only while Checked is assigned here, so anything reading it
        ' during this call sees a change made while building the button.
        Call SetStateButtonChecked(aStateButtonTool, IsToggleOn(aToggleButton))
        _isToggleActive = False

        ' Enabled
        Call SetSharedPropsEnabled(GetSharedProps(aStateButtonTool), IsToolEnabled(aToggleButton))

        ' Enabled was set on SharedProps, so it covers every instance of this key, not only the
        ' one in the group.
        Return aStateButtonTool

    End Function

    ''' <summary>
    ''' Builds a state button drawn as a check glyph on the toolbar. Unlike the toggle builder, it
    ''' sets Checked before the tool is registered and without raising _isToggleActive, and it sets
    ''' no image, display style, ribbon size or enabled state.
    ''' </summary>
    Private Function BuildCheckBox(ByVal aCheckBox As RibbonCheckBox,
                                   ByVal aRibbonGroup As UltraWinToolbars.RibbonGroup) As UltraWinToolbars.StateButtonTool

        Dim aStateButtonTool As UltraWinToolbars.StateButtonTool
        Dim aInstanceProps As UltraWinToolbars.InstanceProps

        ' Create new control
        aStateButtonTool = New UltraWinToolbars.StateButtonTool(GetRibbonToolKey(aCheckBox))

        ' Set display style
        Call SetStateButtonMenuDisplayStyle(aStateButtonTool, UltraWinToolbars.StateButtonMenuDisplayStyle.DisplayToolImage)
        ' Glyph style draws a check box beside the caption instead of a pressed button.
        Call SetStateButtonToolbarDisplayStyle(aStateButtonTool, UltraWinToolbars.StateButtonToolbarDisplayStyle.Glyph)

        ' Set checked property
        Call SetStateButtonChecked(aStateButtonTool, IsCheckBoxChecked(aCheckBox))

        ' Add text
        Call ApplyToolTip(aStateButtonTool, GetToolTipText(aCheckBox), GetToolCaption(aCheckBox))

        ' Add to collection
        Call AddRootTool(_hostControl, aStateButtonTool)
        ' The instance goes into the ribbon group's own tool collection under GetRibbonToolKey,
        ' the same key used to look it up on the next lines.
        Call AddToolByKey(GetGroupToolCollection(aRibbonGroup), GetRibbonToolKey(aCheckBox))

        ' Bind properties
        aInstanceProps = DirectCast(GetToolInstanceProps(GetToolByKey(GetGroupToolCollection(aRibbonGroup), GetRibbonToolKey(aCheckBox))), UltraWinToolbars.InstanceProps)

        ' Caption
        Call SetToolCaption(aInstanceProps, GetResolvedCaption(aCheckBox))
        Call SetIsFirstInGroup(aInstanceProps, GetBeginGroup(aCheckBox))

        aInstanceProps = Nothing

        ' Return
        Return aStateButtonTool

    End Function

#End Region ' Toolbar helpers

#End Region ' Methods

End Class ' LateBoundHelpers

End Namespace ' App.RibbonState
