' Builds Infragistics toolbar tools that mirror ribbon buttons. Plain buttons become a ButtonTool
' and menu buttons become a PopupMenuTool, and each tool is added to the host control's root tools
' and then, by the same key, to a given ToolsCollection. Each source button and its tool are
' stored under one shared id, so later event handlers can find one from the other. The Find
' helpers match list items between a ValueList, a RibbonDropdownList and list tool items by
' comparing their data values.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Ribbon

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers


#Region "Fields"

    ''' <summary>
    ''' Created ButtonTool per id, paired with _ribbonButtons under the same key.
    ''' </summary>
    Private _commandsDictionary As Dictionary(Of String, ButtonTool)
    Private _ribbonButtons As Dictionary(Of String, RibbonButton)
    ''' <summary>
    ''' Source buttons that were turned into popup menus, keyed like _popupMenuTools.
    ''' </summary>
    Private _ribbonMenuButtons As Dictionary(Of String, RibbonButton)
    Private _popupMenuTools As Dictionary(Of String, PopupMenuTool)

#End Region


#Region "Methods"

    ''' <summary>
    ''' Only palette and model view modules yield a key, and each kind gets its id by a different
    ''' helper. Any other module, or a path that TryParseGuidPath rejects, gives an empty string.
    ''' Otherwise the value that TryParseGuidPath writes into themeName is returned.
    ''' </summary>
    Private Function GetModuleKey(moduleItem As IModule, path As String) As String
        Dim id As Guid
        Dim themeName As String
        themeName = ""
        If TypeOf (moduleItem) Is IPaletteModule Then
            id = GetPaletteInstanceGuid(CType(moduleItem, IPaletteModule))
        ElseIf TypeOf (moduleItem) Is Belritro.simplebim.Developer.Desktop.IModelViewModule Then
            id = GetModuleGuid(moduleItem)
        Else
            Return ""
        End If
        If Not TryParseGuidPath(path, "", id, themeName) Then
            Return ""
        End If
        Return themeName
    End Function

    ''' <summary>
    ''' Linear search that returns the first value item whose DataValue equals the ribbon item's
    ''' data, or Nothing if no item matches.
    ''' </summary>
    Private Function FindValueListItem(sourceList As ValueList, ribbonItem As RibbonListItem) As ValueListItem
        For Each valueItem In sourceList.ValueListItems
            If valueItem.DataValue.Equals(GetRibbonListItemData(ribbonItem)) Then
                Return valueItem
            End If
        Next
        Return Nothing
    End Function

    Private Function FindRibbonListItem(dropDownList As RibbonDropdownList, valueItem As ValueListItem) As RibbonListItem
        For Each ribbonItem In dropDownList.Items
            ' The comparison runs from the ribbon side, so the ribbon item's data Equals method
            ' decides the match.
            If GetRibbonListItemData(ribbonItem).Equals(GetValueListItemData(valueItem)) Then
                Return ribbonItem
            End If
        Next
        Return Nothing
    End Function

    Private Function FindRibbonListItemForTool(dropDownList As RibbonDropdownList, toolItem As ListToolItem) As RibbonListItem
        For Each ribbonItem In dropDownList.Items
            ' Matching is done on text: the tool item's value goes through ToString before it is
            ' compared.
            If GetRibbonListItemData(ribbonItem).Equals(GetListItemValue(toolItem).ToString()) Then
                Return ribbonItem
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The tool is registered as a root tool first, then added by id to tools, and its instance
    ''' props are read back from that collection entry. Shared props apply to every instance, and
    ''' instance props apply to this placement only.
    ''' </summary>
    Private Function CreateButtonTool(sourceButton As RibbonButton, tools As ToolsCollection, id As String) As ButtonTool
        Dim tool As ButtonTool
        Dim properties As InstanceProps
        tool = New ButtonTool(id)
        AddRootTool(_hostControl, tool)
        ' Whether the button has an image decides the display style. The same image goes into both
        ' the large and the small appearance.
        If (GetButtonImage(sourceButton) IsNot Nothing) Then
            SetToolDisplayStyle(GetSharedProps(tool), ToolDisplayStyle.ImageAndText)
            SetAppearanceImage(GetToolAppearance(GetLargeAppearances(GetSharedProps(tool))), GetButtonImage(sourceButton))
            SetAppearanceImage(GetToolAppearance(GetSmallAppearances(GetSharedProps(tool))), GetButtonImage(sourceButton))
        Else
            SetToolDisplayStyle(GetSharedProps(tool), ToolDisplayStyle.TextOnlyAlways)
        End If
        ApplyToolText(tool, GetToolDescription(sourceButton))
        ApplyToolTip(tool, GetToolTipText(sourceButton), GetToolCaption(sourceButton))
        ' The enabled state is copied once here and kept in step afterwards through the
        ' EnabledChanged handler.
        SetSharedPropsEnabled(GetSharedProps(tool), IsToolEnabled(sourceButton))
        AddToolByKey(tools, id)
        properties = CType(GetToolInstanceProps(GetToolByKey(tools, id)), InstanceProps)
        SetToolCaption(properties, GetResolvedCaption(sourceButton))
        SetIsFirstInGroup(properties, GetBeginGroup(sourceButton))
        ' A preferred ribbon size is set only for buttons with an image, so text-only tools keep
        ' the default size.
        If (GetButtonImage(sourceButton) IsNot Nothing) Then
            Select Case GetButtonSize(sourceButton)
                Case RibbonButtonSize.Large
                    SetPreferredRibbonSize(properties, RibbonToolSize.Large)
                Case RibbonButtonSize.Small
                    SetPreferredRibbonSize(properties, RibbonToolSize.Normal)
            End Select
        End If
        With sourceButton
            AddHandler .ImageChanged, AddressOf ShowToolMenu
            AddHandler .EnabledChanged, AddressOf SyncToolState
        End With
        ' id must be unique: Dictionary.Add throws on a duplicate key, and by then the tool has
        ' already been added.
        _ribbonButtons.Add(id, sourceButton)
        _commandsDictionary.Add(id, tool)
        Return tool
    End Function

    ''' <summary>
    ''' Follows the same steps as CreateButtonTool, but the tooltip text is set directly instead of
    ''' through ApplyToolTip. Menu item events are also subscribed so that the popup tracks the
    ''' button's items.
    ''' </summary>
    Private Function CreatePopupMenuTool(sourceButton As RibbonButton, tools As ToolsCollection, id As String) As PopupMenuTool
        Dim menuTool As PopupMenuTool
        Dim props As SharedProps
        Dim properties As InstanceProps
        menuTool = New PopupMenuTool(id)
        AddRootTool(_hostControl, menuTool)
        props = CType(GetSharedProps(menuTool), SharedProps)
        If (GetButtonImage(sourceButton) IsNot Nothing) Then
            SetToolDisplayStyle(props, ToolDisplayStyle.ImageAndText)
            SetAppearanceImage(GetToolAppearance(GetLargeAppearances(props)), GetButtonImage(sourceButton))
            SetAppearanceImage(GetToolAppearance(GetSmallAppearances(props)), GetButtonImage(sourceButton))
        Else
            SetToolDisplayStyle(props, ToolDisplayStyle.TextOnlyAlways)
        End If
        ' A split button gets a segmented drop-down arrow, which separates the button face from
        ' the arrow that opens the menu.
        If IsSplitButton(sourceButton) Then
            SetDropDownArrowStyle(menuTool, DropDownArrowStyle.Segmented)
        End If
        ApplyToolText(menuTool, GetToolDescription(sourceButton))
        SetToolTipText(props, GetToolTipText(sourceButton))
        SetSharedPropsEnabled(props, IsToolEnabled(sourceButton))
        AddToolByKey(tools, id)
        properties = CType(GetToolInstanceProps(GetToolByKey(tools, id)), InstanceProps)
        SetToolCaption(properties, GetResolvedCaption(sourceButton))
        SetIsFirstInGroup(properties, GetBeginGroup(sourceButton))
        If (GetButtonImage(sourceButton) IsNot Nothing) Then
            Select Case GetButtonSize(sourceButton)
                Case RibbonButtonSize.Large
                    SetPreferredRibbonSize(properties, RibbonToolSize.Large)
                Case RibbonButtonSize.Small
                    SetPreferredRibbonSize(properties, RibbonToolSize.Normal)
            End Select
        End If
        ' Unlike CreateButtonTool, the dictionaries are filled before the handlers are attached,
        ' and a duplicate id throws here after the tool has already been added.
        _ribbonMenuButtons.Add(id, sourceButton)
        _popupMenuTools.Add(id, menuTool)
        With sourceButton
            AddHandler .EnabledChanged, AddressOf SyncToolState
            AddHandler .MenuItemAdded, AddressOf AddMenuItem
            AddHandler .MenuItemRemoved, AddressOf RemoveMenuItem
            AddHandler .ImageChanged, AddressOf ShowToolMenu
        End With
        Return menuTool
    End Function

    ''' <summary>
    ''' Creates the menu tool, records ownerId on the source button, applies the popup settings and
    ''' tooltip, and only then builds the existing menu items, passing ownerId to each one.
    ''' </summary>
    Private Sub ConfigurePopupMenu(sourceButton As RibbonButton, tools As ToolsCollection, id As String, ownerId As Guid)
        Dim menuTool As PopupMenuTool
        menuTool = CreatePopupMenuTool(sourceButton, tools, id)
        SetButtonOwnerGuid(sourceButton, ownerId)
        SetMenuLabelDisplayStyle(GetPopupMenuSettings(menuTool), LabelMenuDisplayStyle.Header)
        SetMenuSideStripVisible(GetPopupMenuSettings(menuTool), DefaultableBoolean.False)
        ApplyToolTip(menuTool, GetToolTipText(sourceButton), GetToolCaption(sourceButton))
        SetSettingsShowToolTips(GetPopupMenuSettings(menuTool), DefaultableBoolean.True)
        AddMenuItems(GetButtonMenuItems(sourceButton), menuTool, ownerId)
    End Sub

    ''' <summary>
    ''' Each item is handed to BuildMenuItem in collection order. An empty collection leaves the
    ''' popup with no items.
    ''' </summary>
    Private Sub AddMenuItems(menuItems As RibbonMenuItemCollection, menuTool As PopupMenuTool, id As Guid)
        For Each menuItem In menuItems
            BuildMenuItem(menuItem, menuTool, id)
        Next
    End Sub


#End Region
End Class
End Namespace
