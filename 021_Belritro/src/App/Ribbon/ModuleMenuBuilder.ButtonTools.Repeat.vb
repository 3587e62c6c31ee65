' Builds toolbar tools from ribbon model objects: plain buttons, popup menus with nested items and
' labels, and lists of recent items. Each new tool is first added to the shared root tools
' collection and then placed by key into a target ToolsCollection, where the caption, group start
' and ribbon size are set for that instance. Buttons and popup menus are kept in dictionaries
' keyed by tool key, next to the ribbon buttons they came from, and EnabledChanged handlers are
' attached to those sources. AddMenuItems walks nested menu items recursively and builds every
' child key from the same parent key.
#Region " Imports "

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.simplebim.Developer.Desktop.Ribbon

#End Region

Namespace App.Ribbon
Partial Friend Class ModuleMenuBuilder

#Region "Fields"

  ''' <summary>
  ''' Every tool built here is added to this collection before its key is added to any target
  ''' ToolsCollection.
  ''' </summary>
  Private _rootTools As RootToolsCollection
  Private _buttonTools As Dictionary(Of String, ButtonTool)
  Private _ribbonButtons As Dictionary(Of String, RibbonButton)
  Private _menuRibbonButtons As Dictionary(Of String, RibbonButton)
  Private _popupMenuTools As Dictionary(Of String, PopupMenuTool)

#End Region

#Region "Methods"

  ''' <summary>
  ''' Scans the items in order and returns the first one whose data equals the DataValue of the
  ''' active item, or Nothing if none matches.
  ''' </summary>
  Private Function FindListItemForValue(e As RibbonDropdownList, active As ValueListItem) As RibbonListItem
    For Each item As RibbonListItem In e.Items
      If GetRibbonListItemData(item).Equals(active.DataValue) Then
        Return (item)
      End If
    Next
    Return (Nothing)
  End Function

  ''' <summary>
  ''' You have to compare items with Value instead of Code, 
  ''' because not all ListToolItems will have Code value!
  ''' Items of RibbonDropdownList are set Code=Value always.
  ''' </summary>
  Private Function FindListItemForToolItem(e As RibbonDropdownList, active As ListToolItem) As RibbonListItem
    For Each item As RibbonListItem In e.Items
      ' The match is on the string form of the tool item's value, so an Integer value 5 matches
      ' item data "5" but not data stored as the Integer 5.
      If GetRibbonListItemData(item).Equals(GetListItemValue(active).ToString()) Then
        Return (item)
      End If
    Next
    Return (Nothing)
  End Function

  Private Function CreateButtonTool(e As RibbonButton, o As ToolsCollection, key As String) As ButtonTool
    Dim tool As ButtonTool = New ButtonTool(key)
    _rootTools.Add(tool)

    ' An image selects image-and-text display; without one the tool is text only and gets no
    ' ribbon size preference below.
    If e.Image IsNot Nothing Then
      tool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText
      tool.SharedProps.AppearancesLarge.Appearance.Image = e.Image
      tool.SharedProps.AppearancesSmall.Appearance.Image = e.Image
    Else
      tool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways
    End If

    ApplyToolName(Me, tool, GetToolDescription(e))
    ApplyToolSettings(tool, e.ToolTipText)
    tool.SharedProps.Enabled = e.Enabled

    ' SharedProps apply to every instance of this key, while InstanceProps below apply only to the
    ' instance just added to o.
    o.AddTool(key)
    With o(key).InstanceProps
      .Caption = e.Caption
      .IsFirstInGroup = e.BeginGroup
      If e.Image IsNot Nothing Then
        Select Case GetButtonSize(e)
          Case RibbonButtonSize.Normal
            .PreferredSizeOnRibbon = RibbonToolSize.Normal
          Case RibbonButtonSize.Large
            .PreferredSizeOnRibbon = RibbonToolSize.Large
        End Select
      End If
    End With

    AddHandler e.ImageChanged, AddressOf OnButtonClick
    AddHandler e.EnabledChanged, AddressOf SyncToolState
    ' Dictionary.Add throws on a repeated key, so each key can be built only once per builder, and
    ' both dictionaries share that key.
    _ribbonButtons.Add(key, e)
    _buttonTools.Add(key, tool)

    Return (tool)
  End Function

  Private Function CreatePopupMenuTool(e As RibbonButton, o As ToolsCollection, key As String) As PopupMenuTool
    Dim tool As PopupMenuTool = New PopupMenuTool(key)
    _rootTools.Add(tool)

    With tool.SharedProps
      If e.Image IsNot Nothing Then
        .DisplayStyle = ToolDisplayStyle.ImageAndText
        .AppearancesLarge.Appearance.Image = e.Image
        .AppearancesSmall.Appearance.Image = e.Image
      Else
        .DisplayStyle = ToolDisplayStyle.TextOnlyAlways
      End If

      ' A split button gets a segmented arrow, so its arrow part is drawn apart from the rest of
      ' the button.
      If GetSplitButton(e) Then
        tool.DropDownArrowStyle = DropDownArrowStyle.Segmented
      End If

      ApplyToolName(Me, tool, GetToolDescription(e))
      .ToolTipText = e.ToolTipText
      .Enabled = e.Enabled
    End With

    o.AddTool(key)
    With o(key).InstanceProps
      .Caption = e.Caption
      .IsFirstInGroup = e.BeginGroup
      If e.Image IsNot Nothing Then
        Select Case GetButtonSize(e)
          Case RibbonButtonSize.Normal
            .PreferredSizeOnRibbon = RibbonToolSize.Normal
          Case RibbonButtonSize.Large
            .PreferredSizeOnRibbon = RibbonToolSize.Large
        End Select
      End If
    End With

    ' Popup menus are tracked in their own dictionaries, apart from plain buttons.
    _menuRibbonButtons.Add(key, e)
    _popupMenuTools.Add(key, tool)
    AddHandler e.EnabledChanged, AddressOf SyncToolState

    Return (tool)
  End Function

  Private Sub AddPopupMenu(e As RibbonButton, o As ToolsCollection, key As String, parentKey As Guid)
    Dim menu As PopupMenuTool = CreatePopupMenuTool(e, o, key)
    ' Top-level menus show labels as headers, hide the side strip and show tooltips before their
    ' items are filled in.
    SetLabelDisplayStyle(menu.Settings, LabelMenuDisplayStyle.Header)
    SetSideStripVisible(menu.Settings, DefaultableBoolean.False)
    ApplyToolSettings(menu, e.ToolTipText)
    menu.Settings.ShowToolTips = DefaultableBoolean.True

    AddMenuItems(e.MenuItems, menu, parentKey)
  End Sub

  Private Sub AddMenuItems(items As List(Of RibbonMenuItem), tool As PopupMenuTool, parentKey As Guid)
    For Each item As RibbonMenuItem In items
      ' Nested calls pass the same parentKey, so item keys must differ across the whole menu tree;
      ' a repeated submenu key makes the dictionary Add throw.
      Dim key As String = GetGroupText(parentKey, item.Key)

      If item.HasMenuItems Then
        Dim subMenu As PopupMenuTool = CreatePopupMenuTool(item.GetAsRibbonButton(), tool.Tools, key)
        ApplyToolSettings(subMenu, item.ToolTipText)
        subMenu.Settings.ShowToolTips = DefaultableBoolean.True
        AddMenuItems(item.MenuItems, subMenu, parentKey)
      ElseIf item.IsLabel Then
        ' Each label gets a fresh Guid key, so labels never collide and are not stored in any
        ' dictionary.
        Dim labelKey As String = Guid.NewGuid().ToString()
        Dim label As LabelTool = New LabelTool(labelKey)
        label.SharedProps.Caption = item.Caption
        _rootTools.Add(label)
        tool.Tools.AddTool(labelKey)
      Else
        Dim button As ButtonTool = CreateButtonTool(key, item.Caption, Nothing, item.ToolTipText, item.Image)
        Dim menuTool As ToolBase = tool.Tools.AddTool(button.Key)
        With menuTool.InstanceProps
          ' Menu entry images are aligned to the top of the entry.
          .AppearancesLarge.AppearanceOnMenu.ImageVAlign = VAlign.Top
          If item.BeginGroup Then
            .IsFirstInGroup = True
          End If
        End With
      End If
    Next
  End Sub

  Private Function CreateMruListTool(e As RibbonMruList, o As ToolsCollection, key As String) As ListTool
    Dim mruLabel As LabelTool
    Dim labelKey As String
    Dim itemKey As Guid

    ' A label is added only for a non-empty caption, and it comes before the list in o.
    If (Not String.IsNullOrEmpty(e.Caption)) Then
      itemKey = Guid.NewGuid()
      labelKey = itemKey.ToString()
      mruLabel = New LabelTool(labelKey)
      mruLabel.SharedProps.Caption = e.Caption
      _rootTools.Add(mruLabel)
      o.AddTool(labelKey)
    End If

    Dim mruList As ListTool = New ListTool(key)
    mruList.DisplayCheckmark = False
    mruList.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyAlways
    _rootTools.Add(mruList)

    For Each mruitm As RibbonListItem In e.Items
      itemKey = Guid.NewGuid()
      ' Item keys are random, so the value is stored separately with SetValue, and lookups by
      ' value such as FindListItemForToolItem rely on it.
      Dim listItem As ListToolItem = mruList.Items.Add(itemKey.ToString(), GetDisplayText(mruitm))
      SetValue(listItem, GetRibbonListItemData(mruitm))
    Next
    o.AddTool(key)

    Return (mruList)
  End Function

#End Region

End Class
End Namespace
