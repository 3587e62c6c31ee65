' Copies state changes from ribbon model objects onto the matching Infragistics toolbar tools, and
' builds the palette list for the module menu. Each handler derives a key from the ribbon object
' with GetToolKey2 and uses it to find the tool in one of several per-kind dictionaries. Flags
' such as _isSyncing and _isHandlingClick are raised around writes to a tool and lowered
' afterwards. While they are raised, a nested call into the same handler returns early instead of
' writing again.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Loader
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Namespace App.Ribbon
Partial Friend Class ModuleMenuBuilder
  ''' <summary>
  ''' Supplies the fixed-frame setting and the configured order of top palettes.
  ''' </summary>
  Private _frameConfig As FrameConfiguration

  ''' <summary>
  ''' Supplies palette and template module info.
  ''' </summary>
  Private _moduleLoader As ModuleLoader

  ''' <summary>
  ''' True while OnToggleButtonChanged copies a toggle button onto its tool. A nested call made
  ''' during that time returns at once.
  ''' </summary>
  Private _isSyncing As Boolean

  ''' <summary>
  ''' Adds the module group only when the frame is not fixed. The list of palettes comes from
  ''' GetPaletteModules and the captions from resource strings.
  ''' </summary>
  Private Sub InitializeButtonTools(button As RibbonButton, tools As ToolsCollection)
    Dim modules As ReadOnlyCollection(Of ModuleInfo) = Nothing
    If Not GetFixedFrame(_frameConfig) Then
      modules = GetPaletteModules()
      BuildModuleGroup(button, tools, ResourceStrings.GetString(35028), modules, ResourceStrings.GetString(35054), ResourceStrings.GetString(35074))
    End If
  End Sub

  ''' <summary>
  ''' With no top palettes configured, returns every palette sorted. Otherwise it returns the
  ''' configured palettes in their configured order, skipping GUIDs the loader cannot resolve. If
  ''' some palettes are left over, a Nothing entry follows, and then the remaining palettes in
  ''' sorted order. For example, with 5 palettes and 2 resolvable top GUIDs, the result is 2 +
  ''' Nothing + 3 = 6 entries.
  ''' </summary>
  Private Function GetPaletteModules() As ReadOnlyCollection(Of ModuleInfo)
    Dim allPalettes As ReadOnlyCollection(Of ModuleInfo) = _moduleLoader.PaletteInfoCollection(False)
    Dim result As ReadOnlyCollection(Of ModuleInfo)
    If _frameConfig.Ribbon.TopPalettes.Count = 0 Then
      result = GetSortedDesktopModules(allPalettes)
    Else
      Dim ordered As New List(Of ModuleInfo)()
      For Each paletteGuid As Guid In _frameConfig.Ribbon.TopPalettes
        Dim info As ModuleInfo = _moduleLoader.GetPaletteInfo(paletteGuid)
        If info IsNot Nothing Then
          ordered.Add(info)
        End If
      Next
      ' When every palette is already listed at the top, neither the Nothing entry nor a remainder
      ' is added.
      If allPalettes.Count <> ordered.Count Then
        ordered.Add(Nothing)
        Dim remaining As New List(Of ModuleInfo)()
        For Each info As ModuleInfo In allPalettes
          ' The remainder is filtered by GUID membership in the configuration, not by which
          ' palettes were actually added above.
          If Not _frameConfig.Ribbon.TopPalettes.Contains(info.Guid) Then
            remaining.Add(info)
          End If
        Next
        Dim sortedRemaining As ReadOnlyCollection(Of ModuleInfo) = GetSortedDesktopModules(remaining.AsReadOnly())
        For Each info As ModuleInfo In sortedRemaining
          ordered.Add(info)
        Next
      End If
      result = ordered.AsReadOnly()
    End If
    Return result
  End Function

  Private Function GetTemplateModules() As ReadOnlyCollection(Of Belritro.simplebim.Developer.Core.Runtime.Loader.ModuleInfo)
    ' DirectCast throws InvalidCastException if the loader is not the Core runtime ModuleLoader.
    Dim templates As ReadOnlyCollection(Of Belritro.simplebim.Developer.Core.Runtime.Loader.ModuleInfo) = DirectCast(_moduleLoader, Belritro.simplebim.Developer.Core.Runtime.Loader.ModuleLoader).TemplateInfoCollection(False)
    Dim sorted As ReadOnlyCollection(Of Belritro.simplebim.Developer.Core.Runtime.Loader.ModuleInfo) = GetSortedCoreModules(templates)
    Return sorted
  End Function

  ''' <summary>
  ''' Searches the tool dictionaries in a fixed order, and the first one holding the key wins. It
  ''' copies the ribbon tool's enabled state onto the shared properties. An unknown key changes
  ''' nothing.
  ''' </summary>
  Private Sub SyncToolState(ribbonTool As RibbonToolBase, args As EventArgs)
    Dim tool As ToolBase = Nothing
    If _buttonTools.ContainsKey(CStr(GetToolKey2(ribbonTool))) Then
      tool = _buttonTools(CStr(GetToolKey2(ribbonTool)))
    ElseIf _stateButtonTools.ContainsKey(CStr(GetToolKey2(ribbonTool))) Then
      tool = _stateButtonTools(CStr(GetToolKey2(ribbonTool)))
    ElseIf _checkBoxTools.ContainsKey(CStr(GetToolKey2(ribbonTool))) Then
      tool = _checkBoxTools(CStr(GetToolKey2(ribbonTool)))
    ElseIf _listTools.ContainsKey(CStr(GetToolKey2(ribbonTool))) Then
      tool = _listTools(CStr(GetToolKey2(ribbonTool)))
    ElseIf _comboBoxTools.ContainsKey(CStr(GetToolKey2(ribbonTool))) Then
      tool = _comboBoxTools(CStr(GetToolKey2(ribbonTool)))
    ElseIf _popupMenuTools.ContainsKey(CStr(GetToolKey2(ribbonTool))) Then
      tool = _popupMenuTools(CStr(GetToolKey2(ribbonTool)))
    ElseIf _textBoxTools.ContainsKey(CStr(GetToolKey2(ribbonTool))) Then
      tool = _textBoxTools(CStr(GetToolKey2(ribbonTool)))
    ElseIf _optionTools.ContainsKey(CStr(GetToolKey2(ribbonTool))) Then
      tool = _optionTools(CStr(GetToolKey2(ribbonTool)))
    End If
    If tool IsNot Nothing Then
      SetSharedPropsEnabled(GetSharedProps(tool), IsToolEnabled(ribbonTool))
    End If
  End Sub

  ''' <summary>
  ''' Replaces the large-appearance image of the matching button tool with the ribbon button's
  ''' image. Keys without a button tool are ignored.
  ''' </summary>
  Private Sub OnButtonClick(button As RibbonButton, args As EventArgs)
    If _buttonTools.ContainsKey(CStr(GetToolKey2(button))) Then
      SetAppearanceImage(GetToolAppearance(GetLargeAppearances(GetSharedProps(_buttonTools(CStr(GetToolKey2(button)))))), GetButtonImage(button))
    End If
  End Sub

  ''' <summary>
  ''' Flips the tool's checked state instead of reading the check box's own value. This keeps the
  ''' two in step only if each change arrives exactly once.
  ''' </summary>
  Private Sub OnCheckBoxChanged(checkBox As RibbonCheckBox, args As EventArgs)
    Dim tool As StateButtonTool = Nothing
    If _isHandlingClick Then
      Return
    End If
    If _checkBoxTools.ContainsKey(CStr(GetToolKey2(checkBox))) Then
      tool = _checkBoxTools(CStr(GetToolKey2(checkBox)))
      ' Raised so that a change event caused by SetChecked returns early instead of flipping the
      ' tool back.
      _isHandlingClick = True
      SetChecked(tool, Not IsChecked(tool))
      _isHandlingClick = False
    End If
  End Sub

  Private Sub OnToggleButtonChanged(toggleButton As RibbonToggleButton, args As EventArgs)
    Dim image As Bitmap = Nothing
    Dim tool As StateButtonTool = Nothing
    If _isSyncing Then
      Return
    End If
    ' The key is checked in _toggleButtons, but the tool is read from _stateButtonTools, so the
    ' key must exist in both.
    If Not _toggleButtons.ContainsKey(CStr(GetToolKey2(toggleButton))) Then
      Return
    End If
    _isSyncing = True
    tool = _stateButtonTools(CStr(GetToolKey2(toggleButton)))
    image = DirectCast(GetImage(toggleButton), Bitmap)
    If image IsNot Nothing Then
      SetToolDisplayStyle(GetSharedProps(tool), ToolDisplayStyle.ImageAndText)
      ' The image goes into the small or large appearance to match the button size. Any other size
      ' leaves the appearances untouched.
      Select Case GetToggleButtonSize(toggleButton)
        Case RibbonButtonSize.Small
          SetAppearanceImage(GetToolAppearance(GetToolSmallAppearances(GetSharedProps(tool))), image)
        Case RibbonButtonSize.Large
          SetAppearanceImage(GetToolAppearance(GetLargeAppearances(GetSharedProps(tool))), image)
      End Select
    Else
      SetToolDisplayStyle(GetSharedProps(tool), ToolDisplayStyle.TextOnlyAlways)
    End If
    SetToolCaption(GetToolInstanceProps(tool), GetResolvedCaption(toggleButton))
    ' The preferred ribbon size is set only when there is an image. Text-only tools keep their
    ' current size.
    If image IsNot Nothing Then
      Select Case GetToggleButtonSize(toggleButton)
        Case RibbonButtonSize.Small
          SetPreferredSizeOnRibbon(GetToolInstanceProps(tool), RibbonToolSize.Normal)
        Case RibbonButtonSize.Large
          SetPreferredSizeOnRibbon(GetToolInstanceProps(tool), RibbonToolSize.Large)
      End Select
    End If
    ' The checked state is applied last, while _isSyncing is still raised.
    SetChecked(tool, IsToggleOn(toggleButton))
    _isSyncing = False
  End Sub

  ''' <summary>
  ''' Rebuilds the whole list on every change. Each item gets a new Guid string as its key, so keys
  ''' do not persist across rebuilds. The ribbon item's data is stored as the item's value.
  ''' </summary>
  Private Sub OnMruListChanged(mruList As RibbonMruList, args As EventArgs)
    Dim listTool As ListTool = _listTools(CStr(GetToolKey2(mruList)))
    ClearListToolItems(GetListToolItems(listTool))
    For Each item As RibbonListItem In mruList.Items
      Dim listItem As ListToolItem = DirectCast(AddListToolItem(GetListToolItems(listTool), CreateGuid().ToString(), GetDisplayText(item)), ListToolItem)
      SetValue(listItem, GetRibbonListItemData(item))
    Next
  End Sub

  ''' <summary>
  ''' Appends the item and enables the combo box, since it now has at least one entry.
  ''' </summary>
  Private Sub AddDropdownItem(dropdown As RibbonDropdownList, args As RibbonListEventArgs)
    Dim comboBox As ComboBoxTool = _comboBoxTools(CStr(GetToolKey2(dropdown)))
    AddValueListItem(GetValueListItems(GetValueList(comboBox)), New ValueListItem(GetRibbonListItemData(GetListItem(args)), CStr(GetDisplayText(GetListItem(args)))))
    SetSharedPropsEnabled(GetSharedProps(comboBox), True)
  End Sub

  ''' <summary>
  ''' Removes the value-list item that matches the ribbon item, if one is found. It disables the
  ''' combo box once no items remain.
  ''' </summary>
  Private Sub UpdateDropdownItem(dropdown As RibbonDropdownList, args As RibbonListEventArgs)
    Dim comboBox As ComboBoxTool = Nothing
    Dim item As ValueListItem = Nothing
    comboBox = _comboBoxTools(CStr(GetToolKey2(dropdown)))
    item = DirectCast(ResolveValueListItem(Me, GetValueList(comboBox), GetListItem(args)), ValueListItem)
    If item IsNot Nothing Then
      RemoveValueListItem(GetValueListItems(GetValueList(comboBox)), item)
      If GetCollectionCount(GetValueListItems(GetValueList(comboBox))) = 0 Then
        SetSharedPropsEnabled(GetSharedProps(comboBox), False)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Selects the matching item, with _isReadOnly raised during the selection. If no item matches,
  ''' the selection is left unchanged.
  ''' </summary>
  Private Sub RefreshDropdownSelection(dropdown As RibbonDropdownList, args As RibbonListEventArgs)
    Dim comboBox As ComboBoxTool = Nothing
    Dim item As ValueListItem = Nothing
    comboBox = _comboBoxTools(CStr(GetToolKey2(dropdown)))
    item = DirectCast(ResolveValueListItem(Me, GetValueList(comboBox), GetListItem(args)), ValueListItem)
    If item IsNot Nothing Then
      _isReadOnly = True
      SetSelectedItem(comboBox, item)
      _isReadOnly = False
    End If
  End Sub

  ''' <summary>
  ''' Empties the list but leaves the combo box's enabled state as it was.
  ''' </summary>
  Private Sub ClearDropdownItems(dropdown As RibbonDropdownList, args As EventArgs)
    Dim comboBox As ComboBoxTool = _comboBoxTools(CStr(GetToolKey2(dropdown)))
    ClearValueListItems(GetValueListItems(GetValueList(comboBox)))
  End Sub

  Private Sub OnTextBoxChanged(textBox As RibbonTextBox, args As EventArgs)
    Dim tool As TextBoxTool = _textBoxTools(CStr(GetToolKey2(textBox)))
    ' Writes only when the text differs, so an echo of the same text does not trigger another
    ' write.
    If GetTextBoxToolText(tool) <> GetText(textBox) Then
      _isDisabled = True
      SetText(tool, GetText(textBox))
      _isDisabled = False
    End If
  End Sub

End Class
End Namespace
