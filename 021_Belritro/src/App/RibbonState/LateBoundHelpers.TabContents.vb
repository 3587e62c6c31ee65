' Keeps the Infragistics ribbon in step with the application's own ribbon model. BuildRibbonTab
' walks each model group and tool and creates the matching UltraWinToolbars group and tool. It
' stores the model object and the UI tool in paired dictionaries under the same key, and
' subscribes to model events so later changes reach the UI through the handler methods.
' ShowRibbonTab and HideContextualTab look up a tab by Guid in _tabsById, switch its visibility
' and its contextual group's visibility, and post a notification built from a resource string plus
' the tab caption.
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Belritro.simplebim.Developer.Desktop.Resources
Imports RibbonTabs

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers

#Region "Member Variables"

    'Application ribbon objects
    Private _buttonsByName As System.Collections.Generic.Dictionary(Of String, StateButtonTool)
    ''' <summary>
    ''' State buttons created for model check boxes, keyed by the same tool key as the _checkBoxes
    ''' entry for that check box.
    ''' </summary>
    Private _checkBoxTools As System.Collections.Generic.Dictionary(Of String, StateButtonTool)
    ''' <summary>
    ''' Combo box tools for dropdown lists, paired by key with _dropDownLists.
    ''' </summary>
    Private _comboBoxTools As Dictionary(Of String, ComboBoxTool)
    ''' <summary>
    ''' Text box tools, paired by key with _textBoxes.
    ''' </summary>
    Private _textBoxTools As Dictionary(Of String, TextBoxTool)
    ''' <summary>
    ''' Model options from every option set, keyed by their tab-derived tool key.
    ''' </summary>
    Private _options As Dictionary(Of String, RibbonOption)
    ''' <summary>
    ''' State button tools for those options, keyed like _options.
    ''' </summary>
    Private _checkButtonTools As Dictionary(Of String, StateButtonTool)

#End Region 'member variables

#Region "Pulic Methods"

    ''' <summary>
    ''' Both branches end by showing the tab with selectTab False, so whether it also becomes
    ''' selected is left to the autoselect setting read in ShowRibbonTab.
    ''' </summary>
    Private Sub SyncActiveTab(ByVal tabId As Guid)
        Dim currentGuid As Guid = Me.GetIdentifier()
        If Not currentGuid.Equals(Guid.Empty) Then
            currentGuid = Me.GetIdentifier()
            If Not currentGuid.Equals(tabId) Then
                Me.SetIdentifier(Me.GetIdentifier())
            End If
            Me.ShowRibbonTab(tabId, False)
        Else
            Me.ShowRibbonTab(tabId, False)
        End If
    End Sub

    ''' <summary>
    ''' Shows ribbon tab with specified key.
    ''' </summary>
    ''' <param name="tabId">Key of the ribbon tab to be shown.</param>
    ''' <param name="selectTab">Indicates whether the ribbon tab is selected after it is shown.</param>
    ''' <remarks></remarks>
    Friend Sub ShowRibbonTab(ByVal tabId As Guid, ByVal selectTab As Boolean)
        Dim contextualGroup As ContextualTabGroup = Nothing

        ' An unknown id is ignored: nothing is shown and no notification is sent.
        If Me._tabsById.ContainsKey(tabId) Then
            ' The tab's contextual group is made visible together with the tab itself.
            contextualGroup = Me.GetContextualTabGroup(_tabsById(tabId).Context)
            contextualGroup.Visible = True

            GetWrappedObject(_tabsById(tabId)).Visible = True

            ' Uses Or rather than OrElse, so the configuration is read even when selectTab is
            ' True. The tab is selected when either the autoselect setting or the caller asks for
            ' it.
            If GetAutoselectContextTab(GetRibbonConfiguration(_frameConfiguration)) Or selectTab Then
                _ribbon.SelectedTab = GetWrappedObject(_tabsById(tabId))
            End If

            ' The notification text is the resource string with the tab caption appended.
            NotifyIfEnabled(ResourceIDs.ID00893 & GetWrappedObject(_tabsById(tabId)).Caption)
        End If
    End Sub

    Friend Sub HideContextualTab(ByVal tabId As Guid)
        Dim contextualGroup As ContextualTabGroup = Nothing

        ' An unknown id is ignored, mirroring ShowRibbonTab.
        If Me._tabsById.ContainsKey(tabId) Then
            GetWrappedObject(_tabsById(tabId)).Visible = False

            contextualGroup = Me.GetContextualTabGroup(_tabsById(tabId).Context)

            ' The group is hidden only when none of its tabs is still visible. With tabs A and B
            ' both shown, hiding A leaves the group visible because B is visible; hiding B
            ' afterwards finds no visible tab and hides the group.
            Dim hasVisibleTab As Boolean = False
            Dim contextTab As Infragistics.Win.UltraWinToolbars.RibbonTab
            For Each contextTab In contextualGroup.Tabs
                If contextTab.Visible Then
                    hasVisibleTab = True
                    Exit For
                End If
            Next

            If Not hasVisibleTab Then
                contextualGroup.Visible = False
            End If

            NotifyIfEnabled(ResourceIDs.ID00894 & GetWrappedObject(_tabsById(tabId)).Caption)
        End If
    End Sub

#End Region 'pulic methods

#Region "Private methods"

    ''' <summary>
    ''' Creates one UI group per model group, adds it to targetTab, then fills it with tools. Each
    ''' model tool is also stored in a dictionary and wired to its events, so every key may be added
    ''' only once; Dictionary.Add throws on a duplicate.
    ''' </summary>
    Private Sub BuildRibbonTab(ByVal sourceTab As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab, ByVal targetTab As Infragistics.Win.UltraWinToolbars.RibbonTab, ByVal tabGuid As Guid)
        Dim selectedButton As StateButtonTool = Nothing
        Dim currentOption As RibbonOption
        Dim stateButton As StateButtonTool

        For Each sourceGroup As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroup In sourceTab.Groups

            Dim targetGroup As New Infragistics.Win.UltraWinToolbars.RibbonGroup(sourceGroup.Key)
            targetGroup.Caption = sourceGroup.Caption

            ' Values other than Vertical and Horizontal leave the UI group's default direction.
            Select Case sourceGroup.LayoutDirection
                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutDirection.Vertical
                    targetGroup.LayoutDirection = Infragistics.Win.UltraWinToolbars.RibbonGroupToolLayoutDirection.Vertical
                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutDirection.Horizontal
                    targetGroup.LayoutDirection = Infragistics.Win.UltraWinToolbars.RibbonGroupToolLayoutDirection.Horizontal
            End Select

            ' Top maps to Near, Middle to Center and Bottom to Far; other values keep the default.
            Select Case sourceGroup.LayoutAlignment
                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutAlignment.Top
                    targetGroup.LayoutAlignment = Infragistics.Win.UltraWinToolbars.RibbonGroupLayoutAlignment.Near
                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutAlignment.Middle
                    targetGroup.LayoutAlignment = Infragistics.Win.UltraWinToolbars.RibbonGroupLayoutAlignment.Center
                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutAlignment.Bottom
                    targetGroup.LayoutAlignment = Infragistics.Win.UltraWinToolbars.RibbonGroupLayoutAlignment.Far
            End Select

            'Add targetGroup to targetTab
            targetTab.Groups.Add(targetGroup)

            'Add furher items to targetGroup
            For Each sourceTool As RibbonToolBase In sourceGroup.Tools
                Dim toolKey As String

                ' An empty Guid keeps the model key as is. Otherwise GetStringForId derives a key
                ' from the tab Guid, so the same model key used in two tabs yields different
                ' dictionary keys.
                If tabGuid.Equals(System.Guid.Empty) Then
                    toolKey = sourceTool.Key
                Else
                    toolKey = Me.GetStringForId(tabGuid, sourceTool.Key)
                End If

                ' Tools of a type matching none of the branches below are skipped without error.
                If TypeOf sourceTool Is RibbonCheckBox Then
                    'create checkbox - it represents state button control which is represented by child state button control in to ribbon's group level
                    Dim checkBoxItem = CType(sourceTool, RibbonCheckBox)
                    checkBoxItem.ToolKey = toolKey

                    'Create child state button control which corresponds to parent state button contol - it's added directly to CF button tool
                    stateButton = Me.BuildCheckBox(checkBoxItem, targetGroup)
                    ' The model check box and its state button are stored under the same key, so
                    ' handlers can find one from the other.
                    Me._checkBoxes.Add(toolKey, checkBoxItem)
                    Me._checkBoxTools.Add(toolKey, stateButton)
                    ' Only the initial enabled state is copied here; later changes arrive through
                    ' the EnabledChanged handler.
                    stateButton.SharedProps.Enabled = checkBoxItem.Enabled

                    'A INCAPSULATION:
                    'Register PropertyChanged event which is handle for disabling/enabling a child state button which is added directly to CF button tool
                    AddHandler DirectCast(checkBoxItem, RibbonToolBase).EnabledChanged, AddressOf SyncToolState
                    'Register PropertyChanged event which is handle for synchronizing states of child state button and parent control state
                    AddHandler checkBoxItem.CheckedChanged, AddressOf ToggleCheckBoxState

                ElseIf TypeOf sourceTool Is RibbonButton Then
                    Dim buttonItem = CType(sourceTool, RibbonButton)
                    buttonItem.ToolKey = toolKey

                    ' Buttons are handed to ConfigureButton with the group's tool collection and
                    ' the tab Guid; no dictionary entry or handler is added in this branch.
                    Me.ConfigureButton(buttonItem, targetGroup.Tools, toolKey, tabGuid)
                ElseIf TypeOf sourceTool Is RibbonToggleButton Then
                    Dim toggleItem = CType(sourceTool, RibbonToggleButton)
                    toggleItem.ToolKey = toolKey

                    stateButton = Me.BuildToggleButton(toggleItem, targetGroup)

                    'Add referencies and Global key tables
                    Me._toggleButtons.Add(toolKey, toggleItem)
                    ' Reads the tool back from the group by toolKey, which relies on
                    ' BuildToggleButton having added it under that key.
                    Me._buttonsByName.Add(toolKey, targetGroup.Tools(toolKey))
                    'A INCAPSULATION:
                    AddHandler DirectCast(toggleItem, RibbonToolBase).EnabledChanged, AddressOf SyncToolState
                    AddHandler toggleItem.ToggleChanged, AddressOf SyncToggleButton
                ElseIf TypeOf sourceTool Is RibbonOptionSet Then
                    Dim sourceOptionSet As RibbonOptionSet = CType(sourceTool, RibbonOptionSet)
                    ' Each model option set becomes a toolbar option set keyed by toolKey.
                    ' AllowAllUp False means one option in the set stays pressed.
                    Dim optionSetIndex As Integer = Me.GetToolbar().OptionSets.Add(True, toolKey)
                    Me.GetToolbar().OptionSets(optionSetIndex).AllowAllUp = False

                    selectedButton = Nothing
                    For Each currentOption In sourceOptionSet.Options
                        ' Option keys always go through GetStringForId, even when tabGuid is
                        ' empty. Overwriting toolKey here is harmless because the option set has
                        ' already been created with it.
                        toolKey = Me.GetStringForId(tabGuid, currentOption.Key)
                        currentOption.ToolKey = toolKey

                        'Add referencies and Global key tables
                        stateButton = Me.CreateStateButtonTool(currentOption, targetGroup)
                        stateButton.OptionSet = Me.GetToolbar().OptionSets(optionSetIndex)

                        ' The default is matched against the derived ToolKey, not the option's own
                        ' Key.
                        If currentOption.ToolKey = sourceOptionSet.DefaultOptionKey Then
                            selectedButton = stateButton
                        End If

                        Me._options.Add(toolKey, currentOption)
                        Me._checkButtonTools.Add(toolKey, targetGroup.Tools(toolKey))

                        'A INCAPSULATION:
                        AddHandler currentOption.EnabledChanged, AddressOf SyncToolState
                    Next

                    ' If no option matched DefaultOptionKey, the set starts with no selected tool.
                    If Not selectedButton Is Nothing Then
                        Me.GetToolbar().OptionSets(optionSetIndex).SelectedTool = selectedButton
                    End If

                ElseIf TypeOf sourceTool Is RibbonMruList Then
                    Dim mruItem As RibbonMruList = CType(sourceTool, RibbonMruList)
                    ' MRU lists are keyed by the model's own Key instead of the tab-derived
                    ' toolKey, and their ToolKey is not assigned here.
                    Dim mruTool As ListTool = Me.BuildMruList(mruItem, targetGroup.Tools, CType(sourceTool, RibbonMruList).Key)

                    Me._mruLists.Add(CType(sourceTool, RibbonMruList).Key, mruItem)
                    Me._listTools.Add(CType(sourceTool, RibbonMruList).Key, mruTool)
                    'A INCAPSULATION:
                    AddHandler mruItem.EnabledChanged, AddressOf SyncToolState
                    AddHandler mruItem.ListChanged, AddressOf RebuildMruList
                ElseIf TypeOf sourceTool Is RibbonDropdownList Then
                    Dim dropdownItem As RibbonDropdownList = CType(sourceTool, RibbonDropdownList)
                    dropdownItem.ToolKey = toolKey

                    Dim comboTool As ComboBoxTool = Me.BuildDropdownList(dropdownItem, targetGroup.Tools, toolKey)
                    ' Only the initial enabled state is copied; SyncToolState handles later
                    ' changes.
                    comboTool.SharedProps.Enabled = sourceTool.Enabled

                    ' ToolKey was set to toolKey above, so both dictionaries share that key.
                    Me._dropDownLists.Add(CType(sourceTool, RibbonDropdownList).ToolKey, dropdownItem)
                    Me._comboBoxTools.Add(CType(sourceTool, RibbonDropdownList).ToolKey, comboTool)
                    'A INCAPSULATION:
                    AddHandler dropdownItem.EnabledChanged, AddressOf SyncToolState
                    ' Each collection change on the model dropdown is forwarded to the combo tool
                    ' by its own handler: adding, removing, selecting and clearing items.
                    AddHandler dropdownItem.ItemAdded, AddressOf AddComboItem
                    AddHandler dropdownItem.ItemRemoved, AddressOf SyncComboSelection
                    AddHandler dropdownItem.ItemSelected, AddressOf UpdateComboValue
                    AddHandler dropdownItem.ItemsCleared, AddressOf ClearComboItems
                ElseIf TypeOf sourceTool Is RibbonTextBox Then
                    Dim textBoxItem = CType(sourceTool, RibbonTextBox)
                    textBoxItem.ToolKey = toolKey

                    Dim textTool As TextBoxTool = Me.BuildTextBox(textBoxItem, targetGroup.Tools, toolKey)
                    ' Only the initial enabled state is copied, as for dropdowns.
                    textTool.SharedProps.Enabled = sourceTool.Enabled

                    Me._textBoxes.Add(CType(sourceTool, RibbonTextBox).ToolKey, textBoxItem)
                    Me._textBoxTools.Add(CType(sourceTool, RibbonTextBox).ToolKey, textTool)
                    'A INCAPSULATION:
                    AddHandler textBoxItem.EnabledChanged, AddressOf SyncToolState
                    ' Text changes in the model are pushed to the text box tool through
                    ' SyncTextBox.
                    AddHandler textBoxItem.TextChanged, AddressOf SyncTextBox
                End If
            Next sourceTool
        Next sourceGroup

    End Sub

#End Region 'private methods

End Class
End Namespace
