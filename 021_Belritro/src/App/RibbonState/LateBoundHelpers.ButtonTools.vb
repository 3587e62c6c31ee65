Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Ribbon

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers


#Region "Fields"

    Private _commandsDictionary As Dictionary(Of String, ButtonTool)
    Private _ribbonButtons As Dictionary(Of String, RibbonButton)
    Private _ribbonMenuButtons As Dictionary(Of String, RibbonButton)
    Private _popupMenuTools As Dictionary(Of String, PopupMenuTool)

#End Region


#Region "Methods"

    ''' <summary>
    ''' Palette modules are keyed by their instance GUID and model view modules by their module
    ''' GUID; any other module type has no key and gets an empty string.
    ''' </summary>
    Private Function GetModuleKey(module_ As IModule, path_ As String) As String
        Dim id_ As Guid
        Dim themeName_ As String
        themeName_ = ""
        If TypeOf (module_) Is IPaletteModule Then
            id_ = GetPaletteInstanceGuid(CType(module_, IPaletteModule))
        ElseIf TypeOf (module_) Is Belritro.simplebim.Developer.Desktop.IModelViewModule Then
            id_ = GetModuleGuid(module_)
        Else
            Return ""
        End If
        ' An empty string also means the path could not be parsed for that GUID, so callers cannot
        ' tell the two failures apart.
        If Not TryParseGuidPath(path_, "", id_, themeName_) Then
            Return ""
        End If
        Return themeName_
    End Function

    Private Function FindValueListItem(valueList_ As ValueList, ribbonItem_ As RibbonListItem) As ValueListItem
        Dim valueItem_ As ValueListItem
        valueItem_ = Nothing
        ' Returns the first entry whose data equals the ribbon item's data, or Nothing when none
        ' match.
        For Each valueItem In valueList_.ValueListItems
            If valueItem.DataValue.Equals(GetRibbonListItemData(ribbonItem_)) Then
                Return valueItem
            End If
        Next
        Return Nothing
    End Function

    Private Function FindRibbonListItem(dropDownList_ As RibbonDropdownList, valueItem_ As ValueListItem) As RibbonListItem
        Dim ribbonItem_ As RibbonListItem
        ribbonItem_ = Nothing
        For Each ribbonItem In dropDownList_.Items
            If GetRibbonListItemData(ribbonItem).Equals(GetValueListItemData(valueItem_)) Then
                Return ribbonItem
            End If
        Next
        Return Nothing
    End Function

    Private Function FindRibbonListItemForTool(dropDownList_ As RibbonDropdownList, valueItem_ As ListToolItem) As RibbonListItem
        Dim ribbonItem_ As RibbonListItem
        ribbonItem_ = Nothing
        For Each ribbonItem In dropDownList_.Items
            ' The tool item's value is compared in its string form, so ribbon item data only
            ' matches when it holds that same text.
            If GetRibbonListItemData(ribbonItem).Equals(GetListItemValue(valueItem_).ToString()) Then
                Return ribbonItem
            End If
        Next
        Return Nothing
    End Function

    Private Function CreateButtonTool(ribbonButton_ As RibbonButton, toolsCollection_ As ToolsCollection, id_ As String) As ButtonTool
        Dim buttonTool_ As ButtonTool
        Dim putProperties_ As InstanceProps
        buttonTool_ = New ButtonTool(id_)
        ' The root tool must exist before AddToolByKey below, which adds an instance of it by key.
        AddRootTool(_hostControl, buttonTool_)
        If (GetButtonImage(ribbonButton_) IsNot Nothing) Then
            ' The same image goes into both large and small appearances so either ribbon size
            ' shows it; buttons without an image are forced to text only.
            SetToolDisplayStyle(GetSharedProps(buttonTool_), ToolDisplayStyle.ImageAndText)
            SetAppearanceImage(GetToolAppearance(GetLargeAppearances(GetSharedProps(buttonTool_))), GetButtonImage(ribbonButton_))
            SetAppearanceImage(GetToolAppearance(GetSmallAppearances(GetSharedProps(buttonTool_))), GetButtonImage(ribbonButton_))
        Else
            SetToolDisplayStyle(GetSharedProps(buttonTool_), ToolDisplayStyle.TextOnlyAlways)
        End If
        ApplyToolText(buttonTool_, GetToolDescription(ribbonButton_))
        ApplyToolTip(buttonTool_, GetToolTipText(ribbonButton_), GetToolCaption(ribbonButton_))
        SetSharedPropsEnabled(GetSharedProps(buttonTool_), IsToolEnabled(ribbonButton_))
        AddToolByKey(toolsCollection_, id_)
        ' Caption, grouping and size are set on this instance's props, so they apply to this
        ' placement only, not to the shared tool.
        putProperties_ = CType(GetToolInstanceProps(GetToolByKey(toolsCollection_, id_)), InstanceProps)
        SetToolCaption(putProperties_, GetResolvedCaption(ribbonButton_))
        SetIsFirstInGroup(putProperties_, GetBeginGroup(ribbonButton_))
        ' Text-only buttons keep the default ribbon size; Small maps to Normal.
        If (GetButtonImage(ribbonButton_) IsNot Nothing) Then
            Select Case GetButtonSize(ribbonButton_)
                Case RibbonButtonSize.Large
                    SetPreferredRibbonSize(putProperties_, RibbonToolSize.Large)
                Case RibbonButtonSize.Small
                    SetPreferredRibbonSize(putProperties_, RibbonToolSize.Normal)
            End Select
        End If
        With ribbonButton_
            ' These handlers are never removed here, so the ribbon button keeps this object
            ' referenced.
            AddHandler .ImageChanged, AddressOf ShowToolMenu
            AddHandler .EnabledChanged, AddressOf SyncToolState
        End With
        ' id_ must be unique: Dictionary.Add throws on a duplicate key, and by then the tool has
        ' already been added.
        _ribbonButtons.Add(id_, ribbonButton_)
        _commandsDictionary.Add(id_, buttonTool_)
        Return buttonTool_
    End Function

    Private Function CreatePopupMenuTool(ribbonButton_ As RibbonButton, toolsCollection_ As ToolsCollection, id_ As String) As PopupMenuTool
        Dim popupMenuTool_ As PopupMenuTool
        Dim sharedProps_ As SharedProps
        Dim putProperties_ As InstanceProps
        popupMenuTool_ = New PopupMenuTool(id_)
        AddRootTool(_hostControl, popupMenuTool_)
        sharedProps_ = CType(GetSharedProps(popupMenuTool_), SharedProps)
        If (GetButtonImage(ribbonButton_) IsNot Nothing) Then
            SetToolDisplayStyle(sharedProps_, ToolDisplayStyle.ImageAndText)
            SetAppearanceImage(GetToolAppearance(GetLargeAppearances(sharedProps_)), GetButtonImage(ribbonButton_))
            SetAppearanceImage(GetToolAppearance(GetSmallAppearances(sharedProps_)), GetButtonImage(ribbonButton_))
        Else
            SetToolDisplayStyle(sharedProps_, ToolDisplayStyle.TextOnlyAlways)
        End If
        ' A split button gets a segmented arrow so the button face and the drop-down act
        ' separately.
        If IsSplitButton(ribbonButton_) Then
            SetDropDownArrowStyle(popupMenuTool_, DropDownArrowStyle.Segmented)
        End If
        ApplyToolText(popupMenuTool_, GetToolDescription(ribbonButton_))
        SetToolTipText(sharedProps_, GetToolTipText(ribbonButton_))
        SetSharedPropsEnabled(sharedProps_, IsToolEnabled(ribbonButton_))
        AddToolByKey(toolsCollection_, id_)
        putProperties_ = CType(GetToolInstanceProps(GetToolByKey(toolsCollection_, id_)), InstanceProps)
        SetToolCaption(putProperties_, GetResolvedCaption(ribbonButton_))
        SetIsFirstInGroup(putProperties_, GetBeginGroup(ribbonButton_))
        If (GetButtonImage(ribbonButton_) IsNot Nothing) Then
            Select Case GetButtonSize(ribbonButton_)
                Case RibbonButtonSize.Large
                    SetPreferredRibbonSize(putProperties_, RibbonToolSize.Large)
                Case RibbonButtonSize.Small
                    SetPreferredRibbonSize(putProperties_, RibbonToolSize.Normal)
            End Select
        End If
        _ribbonMenuButtons.Add(id_, ribbonButton_)
        _popupMenuTools.Add(id_, popupMenuTool_)
        With ribbonButton_
            AddHandler .EnabledChanged, AddressOf SyncToolState
            ' Menu item add and remove events keep the popup's items in step with the ribbon
            ' button's menu.
            AddHandler .MenuItemAdded, AddressOf AddMenuItem
            AddHandler .MenuItemRemoved, AddressOf RemoveMenuItem
            AddHandler .ImageChanged, AddressOf ShowToolMenu
        End With
        Return popupMenuTool_
    End Function

    Private Sub ConfigurePopupMenu(ribbonButton_ As RibbonButton, toolsCollection_ As ToolsCollection, id_ As String, ownerId_ As Guid)
        Dim popupMenuTool_ As PopupMenuTool
        ' The cast throws if the call returns anything other than a PopupMenuTool.
        popupMenuTool_ = CreatePopupMenuTool(ribbonButton_, toolsCollection_, id_)
        ' The owner GUID is set before the menu items are added, and each item is added with that
        ' same GUID.
        SetButtonOwnerGuid(ribbonButton_, ownerId_)
        SetMenuLabelDisplayStyle(GetPopupMenuSettings(popupMenuTool_), LabelMenuDisplayStyle.Header)
        SetMenuSideStripVisible(GetPopupMenuSettings(popupMenuTool_), DefaultableBoolean.False)
        ApplyToolTip(popupMenuTool_, GetToolTipText(ribbonButton_), GetToolCaption(ribbonButton_))
        SetSettingsShowToolTips(GetPopupMenuSettings(popupMenuTool_), DefaultableBoolean.True)
        AddMenuItems(GetButtonMenuItems(ribbonButton_), popupMenuTool_, ownerId_)
    End Sub

    Private Sub AddMenuItems(ribbonMenuItemCollection_ As RibbonMenuItemCollection, popupMenuTool_ As PopupMenuTool, id_ As Guid)
        Dim menuItem_ As RibbonMenuItem

        ' Items are added in collection order, each with the same owner id.
        For Each menuItem In ribbonMenuItemCollection_
            BuildMenuItem(menuItem, popupMenuTool_, id_)
        Next
    End Sub


#End Region
End Class
End Namespace
