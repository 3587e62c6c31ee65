' Builds Infragistics ribbon content from the application's ribbon definition objects, and shows
' or hides contextual tab groups for each frame. BuildRibbonTab walks each definition group,
' creates a RibbonGroup with mapped layout settings, then sends each item to a type-specific Add
' helper. It files the definition and the created tool under the same key in paired dictionaries,
' and subscribes to the definition's events so later changes reach the tool. The contextual-tab
' methods share _contextualGroups, keyed by frame Guid. UpdateTabSelection hides the previous
' frame's tab before showing the new one, and RefreshContextualTabGroup hides a whole group only
' when none of its tabs is still visible.
Namespace App.Ribbon
Partial Friend Class ModuleMenuBuilder
    ''' <summary>
    ''' Tool dictionaries keyed by tool key, filled by BuildRibbonTab next to the matching
    ''' definition dictionaries. BuildRibbonTab calls Add on them, so they must be created before it
    ''' runs.
    ''' </summary>
    Private _stateButtonTools As Dictionary(Of String, Infragistics.Win.UltraWinToolbars.StateButtonTool)
    Private _checkBoxTools As Dictionary(Of String, Infragistics.Win.UltraWinToolbars.StateButtonTool)
    Private _comboBoxTools As Dictionary(Of String, Infragistics.Win.UltraWinToolbars.ComboBoxTool)
    Private _textBoxTools As Dictionary(Of String, Infragistics.Win.UltraWinToolbars.TextBoxTool)
    ''' <summary>
    ''' Option definitions and their StateButtonTools share keys: every option added to _options
    ''' also gets an entry in _optionTools under the same key.
    ''' </summary>
    Private _options As Dictionary(Of String, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonOption)
    Private _optionTools As Dictionary(Of String, Infragistics.Win.UltraWinToolbars.StateButtonTool)


#Region "Ribbon Tabs:"

    ''' <summary>
    ''' Add the groups and tools of a ribbon tab based on a definition of base properties.
    ''' </summary>
    ''' <param name="ribTab"><see cref="Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab"/>.</param>
    Private Sub BuildRibbonTab(ByVal ribTab As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTab, ByVal UltraTab As Infragistics.Win.UltraWinToolbars.RibbonTab, ByVal tabID As Guid)

        ''Selected option:
        Dim sbSeperator As Infragistics.Win.UltraWinToolbars.StateButtonTool = Nothing
        Dim [Option] As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonOption
        Dim stateTool As Infragistics.Win.UltraWinToolbars.StateButtonTool = Nothing

        ' Holds the default option's tool while one option set is processed; it is cleared again
        ' before each set.
        sbSeperator = Nothing

        For Each ribCntxtTabGr In ribTab.TabGroups

            Dim ultraTabGroup As New Infragistics.Win.UltraWinToolbars.RibbonGroup(ribCntxtTabGr.Name)
            ultraTabGroup.Caption = ribCntxtTabGr.Caption


            ' No Case Else here or in the alignment mapping below, so any other enum value leaves
            ' the RibbonGroup's own default in place.
            Select Case ribCntxtTabGr.LayoutDirection
                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutDirection.Horizontally

                    ultraTabGroup.LayoutDirection = Infragistics.Win.UltraWinToolbars.RibbonGroupToolLayoutDirection.Horizontal

                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutDirection.Vertically

                    ultraTabGroup.LayoutDirection = Infragistics.Win.UltraWinToolbars.RibbonGroupToolLayoutDirection.Vertical

            End Select

            ' Maps Left to Near, Center to Center and Right to Far.
            Select Case ribCntxtTabGr.LayoutAlignment
                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutAlignment.Left

                    ultraTabGroup.LayoutAlignment = Infragistics.Win.UltraWinToolbars.RibbonGroupLayoutAlignment.Near

                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutAlignment.Center

                    ultraTabGroup.LayoutAlignment = Infragistics.Win.UltraWinToolbars.RibbonGroupLayoutAlignment.Center

                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonGroupLayoutAlignment.Right

                    ultraTabGroup.LayoutAlignment = Infragistics.Win.UltraWinToolbars.RibbonGroupLayoutAlignment.Far

            End Select

            ' The group joins the tab before any tools are added, and the helpers below then add
            ' tools to ultraTabGroup.Tools.
            UltraTab.Groups.Add(ultraTabGroup)

            For Each Item As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToolBase In ribCntxtTabGr.Items

                Dim toolName As String

                ' With an empty tab Guid the definition name is used as the key. Otherwise the key
                ' comes from FindByGuidAndName for this tab's Guid and the item name.
                If tabID.Equals(Guid.Empty) Then
                    toolName = Item.Name

                Else
                    toolName = Me.FindByGuidAndName(tabID, Item.Name)

                End If

                ' The first Case whose TypeOf test holds handles the item. An item of none of
                ' these types gets no tool, no dictionary entry and no handlers.
                Select Case True
                    Case TypeOf Item Is Belritro.simplebim.Developer.Desktop.Ribbon.RibbonCheckBox
                        Dim checkButton As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonCheckBox = CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonCheckBox)


                        ' The resolved key is written back to the definition before the tool is
                        ' created and the definition is stored.
                        checkButton.ToolKey = toolName


                        stateTool = CType(Me.AddCheckBoxToGroup(checkButton, ultraTabGroup), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                        ' Dictionary.Add throws ArgumentException on a duplicate key, so a
                        ' repeated tool key ends the build at this point.
                        Me._checkBoxes.Add(toolName, checkButton)
                        Me._checkBoxTools.Add(toolName, stateTool)

                        ' EnabledChanged from every item kind goes to SyncToolState; state changes
                        ' go to a handler for that kind.
                        AddHandler checkButton.EnabledChanged, AddressOf Me.SyncToolState
                        AddHandler checkButton.CheckedChanged, AddressOf Me.OnCheckBoxChanged


                    Case TypeOf Item Is Belritro.simplebim.Developer.Desktop.Ribbon.RibbonButton

                        Dim pushButton As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonButton = CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonButton)

                        pushButton.ToolKey = toolName

                        Me.AddButtonToCollection(pushButton, ultraTabGroup.Tools, toolName, tabID)

                    Case TypeOf Item Is Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToggleButton

                        ''Create a StateButtonTool for the current tab:
                        Dim selectButton As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToggleButton = CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToggleButton)


                        selectButton.ToolKey = toolName


                        stateTool = CType(Me.AddToggleButtonToGroup(selectButton, ultraTabGroup), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                        Me._toggleButtons.Add(toolName, selectButton)
                        ' Stores the tool looked up from the group's Tools by toolName rather than
                        ' the returned stateTool, which relies on the helper adding it under that
                        ' key.
                        Me._stateButtonTools.Add(toolName, CType(ultraTabGroup.Tools(toolName), Infragistics.Win.UltraWinToolbars.StateButtonTool))


                        AddHandler selectButton.EnabledChanged, AddressOf Me.SyncToolState
                        AddHandler selectButton.ToggleChanged, AddressOf Me.OnToggleButtonChanged


                    Case TypeOf Item Is Belritro.simplebim.Developer.Desktop.Ribbon.RibbonOptionSet

                        Dim optionSet As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonOptionSet = CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonOptionSet)

                        ' Creates an option set named by the set's key and keeps its index for the
                        ' options below. AllowAllUp = False stops the user from leaving every
                        ' option in the set unselected.
                        Dim optionIndex As Integer = Me.ToolbarsManager.OptionSets.Add(True, toolName)
                        Me.ToolbarsManager.OptionSets(optionIndex).AllowAllUp = False

                        sbSeperator = Nothing

                        ' Each option gets its key from FindByGuidAndName, even when tabID is
                        ' Guid.Empty, where other items use their plain name.
                        For Each [Option] In optionSet.Options

                            ''Get the ID of the current tool:
                            toolName = Me.FindByGuidAndName(tabID, [Option].Name)

                            [Option].ToolKey = toolName

                            ''Create a StateButtonTool for the current tab:
                            stateTool = CType(Me.AddOptionToGroup([Option], ultraTabGroup), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                            ' Tying each option's tool to the shared option set makes the options
                            ' mutually exclusive.
                            stateTool.OptionSet = Me.ToolbarsManager.OptionSets(optionIndex)

                            ' Matched by Name. If several options match, the last one wins; if
                            ' none match, no SelectedTool is set.
                            If [Option].Name = optionSet.DefaultOption Then

                                sbSeperator = stateTool

                            End If

                            Me._options.Add(toolName, [Option])
                            Me._optionTools.Add(toolName, CType(ultraTabGroup.Tools(toolName), Infragistics.Win.UltraWinToolbars.StateButtonTool))

                            AddHandler CType([Option], Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToolBase).EnabledChanged, AddressOf Me.SyncToolState

                        Next

                        ' Selection is applied only after all options have joined the set, so the
                        ' chosen tool is already a member.
                        If Not sbSeperator Is Nothing Then
                            Me.ToolbarsManager.OptionSets(optionIndex).SelectedTool = sbSeperator

                        End If

                    Case TypeOf Item Is Belritro.simplebim.Developer.Desktop.Ribbon.RibbonMruList


                        Dim list As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonMruList = CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonMruList)


                        ' MRU lists are keyed by the item's Name rather than toolName, and their
                        ' ToolKey is not set here.
                        Dim ultraList As Infragistics.Win.UltraWinToolbars.ListTool = CType(Me.AddMruList(list, ultraTabGroup.Tools, CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToolBase).Name), Infragistics.Win.UltraWinToolbars.ListTool)
                        ''For automatic events:
                        Me._mruLists.Add(CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToolBase).Name, list)
                        Me._listTools.Add(CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToolBase).Name, ultraList)

                        AddHandler list.EnabledChanged, AddressOf Me.SyncToolState

                        AddHandler list.ListChanged, AddressOf Me.OnMruListChanged

                    Case TypeOf Item Is Belritro.simplebim.Developer.Desktop.Ribbon.RibbonDropdownList

                        ''Create a ComboBoxTool for the current tab:
                        Dim textBox As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonDropdownList = CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonDropdownList)


                        textBox.ToolKey = toolName

                        ' The key used below is the ToolKey set just above, so it equals toolName.
                        Dim ultraTextBox As Infragistics.Win.UltraWinToolbars.ComboBoxTool = CType(Me.AddDropdownList(textBox, ultraTabGroup.Tools, toolName), Infragistics.Win.UltraWinToolbars.ComboBoxTool)
                        ''For automatic events:
                        Me._dropdownLists.Add(CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToolBase).ToolKey, textBox)
                        Me._comboBoxTools.Add(CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToolBase).ToolKey, ultraTextBox)

                        AddHandler textBox.EnabledChanged, AddressOf Me.SyncToolState

                        ' Item add, remove, select and clear events keep the ComboBoxTool's list
                        ' in step with the definition.
                        AddHandler textBox.ItemAdded, AddressOf Me.AddDropdownItem
                        AddHandler textBox.ItemRemoved, AddressOf Me.UpdateDropdownItem
                        AddHandler textBox.ItemSelected, AddressOf Me.RefreshDropdownSelection
                        AddHandler textBox.ItemsCleared, AddressOf Me.ClearDropdownItems

                    Case TypeOf Item Is Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTextBox

                        Dim textBox As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTextBox = CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTextBox)


                        textBox.ToolKey = toolName

                        Dim ultraTextBox As Infragistics.Win.UltraWinToolbars.TextBoxTool = CType(Me.AddTextBox(textBox, ultraTabGroup.Tools, toolName), Infragistics.Win.UltraWinToolbars.TextBoxTool)
                        ''For automatic events:
                        Me._textBoxes.Add(CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToolBase).ToolKey, textBox)
                        Me._textBoxTools.Add(CType(Item, Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToolBase).ToolKey, ultraTextBox)

                        AddHandler textBox.EnabledChanged, AddressOf Me.SyncToolState

                        ' Text edits in the definition are forwarded through OnTextBoxChanged.
                        AddHandler textBox.TextChanged, AddressOf Me.OnTextBoxChanged


                End Select

            Next

        Next

    End Sub

#End Region

#Region "Contextual Tabs:"
    ''' <summary>
    ''' Select the contextual ribbon tab of the given frame.
    ''' </summary>
    ''' <param name="Frame"><see cref="Guid"/>.</param>
    Private Sub UpdateTabSelection(ByVal Frame As Guid)

        ' With no current instance there is nothing to hide, so the frame's tab is only shown.
        If Me.InstanceGuid.Equals(Guid.Empty) Then
            Me.ShowContextualTabGroup(Frame, False)

        Else
            ''Hide the ribbon tab of the previous frame:
            If Not Me.InstanceGuid.Equals(Frame) Then
                ' Hides the previous frame's tab first. For example, moving from frame A to frame
                ' B hides A's tab, then shows B's; the same frame again skips the hide.
                Me.RefreshContextualTabGroup(Me.InstanceGuid)
            End If

            ' selectTab False means the tab is selected only when AutoselectContextTab is set.
            Me.ShowContextualTabGroup(Frame, False)

        End If
    End Sub

    ''' <summary>
    ''' Show a ribbon tab of the given frame.
    ''' </summary>
    ''' <param name="Frame"><see cref="Guid"/>.</param>
    Friend Sub ShowContextualTabGroup(ByVal Frame As Guid, ByVal selectTab As Boolean)
        ''Show a ribbon tab:
        Dim ultraContextTab As Infragistics.Win.UltraWinToolbars.ContextualTabGroup = Nothing

        ' A frame with no registered contextual group is a no-op.
        If Me._contextualGroups.ContainsKey(Frame) Then

            ' Maps the stored context to its Infragistics ContextualTabGroup through
            ' ResolveContextTab.
            ultraContextTab = CType(Me.ResolveContextTab(Me._contextualGroups(Frame).Context), Infragistics.Win.UltraWinToolbars.ContextualTabGroup)

            ' The group and the frame's own tab are both made visible, because a tab can stay
            ' hidden inside a visible group.
            ultraContextTab.Visible = True
            Me._contextualGroups(Frame).Tab.Visible = True

            ''Select the new tab:
            If Me._frameConfig.RibbonConfiguration.AutoselectContextTab Or selectTab Then
                Me._activeModule.SelectedTab = Me._contextualGroups(Frame).Tab
            End If

            ' Sets the lookup name to a resource string followed by the tab's caption.
            Me.SetLookupName(ResourceStrings.GetString(34344) & Me._contextualGroups(Frame).Tab.Caption)

        End If
    End Sub


    ''' <summary>
    ''' Hide ribbon tab of the given frame.
    ''' </summary>
    ''' <param name="Frame"><see cref="Guid"/>.</param>
    Friend Sub RefreshContextualTabGroup(ByVal Frame As Guid)

        Dim ultraContextTab As Infragistics.Win.UltraWinToolbars.ContextualTabGroup = Nothing

        Dim bTabFound As Boolean

        ' Unknown frames are ignored, as in ShowContextualTabGroup.
        If Me._contextualGroups.ContainsKey(Frame) Then

            Me._contextualGroups(Frame).Tab.Visible = False

            ultraContextTab = CType(Me.ResolveContextTab(Me._contextualGroups(Frame).Context), Infragistics.Win.UltraWinToolbars.ContextualTabGroup)

            ''Check whether another tab of the group is still visible:
            bTabFound = False

            ' The frame's tab was hidden above, so it no longer counts. With tabs A and B, hiding
            ' A while B is visible keeps the group shown.
            For Each ultraTab As Infragistics.Win.UltraWinToolbars.RibbonTab In ultraContextTab.Tabs

                If ultraTab.Visible Then
                    bTabFound = True
                    Exit For
                End If
            Next

            If Not bTabFound Then
                ' The group is hidden only once none of its tabs is visible.
                ultraContextTab.Visible = False
            End If

            ' Sets the lookup name to a different resource string followed by the caption of the
            ' tab just hidden.
            Me.SetLookupName(ResourceStrings.GetString(34392) & Me._contextualGroups(Frame).Tab.Caption)

        End If
    End Sub


#End Region

End Class
End Namespace
