' Builds UltraWinToolbars tools from ribbon control descriptions: combo boxes, text boxes, toggle
' buttons, check boxes, option buttons and buttons. Each factory creates a tool, registers it in
' the shared _rootTools collection, then adds an instance by key to the target tools collection or
' ribbon group. It then reads that instance's InstanceProps back by the same key to set caption,
' group start and, for combo and text boxes, width. Buttons depend on how many exchange sequences
' the frame configuration holds and may become a popup menu with one entry per sequence.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange

Namespace App.Ribbon
Partial Friend Class ModuleMenuBuilder

#Region "Fields"

#End Region


#Region "Methods"

    'creates new combobox tool from a ribbonDropdownList
    Private Function CreateComboBoxTool(ByVal doComboBoxControl As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonDropdownList, ByVal uiControls As ToolsCollection, ByVal sName As String) As ComboBoxTool

        Dim ucCreatedTool As ComboBoxTool
        Dim iControlProperties As InstanceProps
        Dim veDefaultValue As ValueListItem
        Dim ulValues As ValueList

        ' Stays Nothing unless a list item matches the control's DefaultValue, so the combo can
        ' start with no selection.
        veDefaultValue = Nothing

        ucCreatedTool = New ComboBoxTool(sName)

        ucCreatedTool.DropDownStyle = DropDownStyle.DropDown

        ' The capacity is taken from the item count so the list does not grow while items are
        ' added one by one.
        ulValues = New ValueList(doComboBoxControl.Items.Count)

        Dim doListItem As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonListItem
        Dim iControl As ValueListItem

        For Each doListItem In doComboBoxControl.Items

            iControl = New ValueListItem( _
                doListItem.Key, _
                doListItem.Text _
            )

            ulValues.ValueListItems.Add(iControl)

            ' If several items compare equal to DefaultValue, the last one wins because each match
            ' overwrites the previous choice.
            If doListItem.Equals(doComboBoxControl.DefaultValue) Then veDefaultValue = iControl

        Next

        ucCreatedTool.ValueList = ulValues

        ucCreatedTool.SelectedItem = veDefaultValue

        ' The tool goes into _rootTools before AddTool, because AddTool receives only the name and
        ' the instance is tied to the root tool with that key.
        _rootTools.Add(ucCreatedTool)

        uiControls.AddTool(sName)

        ApplyToolKey(ucCreatedTool, doComboBoxControl.ToolTipText)

        ' Instance properties belong to this placement in uiControls and not to the shared root
        ' tool, so they are read back by the same name.
        iControlProperties = uiControls(sName).InstanceProps

        'set some basic properties 
        iControlProperties.Caption = doComboBoxControl.Caption
        iControlProperties.IsFirstInGroup = doComboBoxControl.BeginGroup
        iControlProperties.Width = doComboBoxControl.InitialWidth

        iControlProperties = Nothing

        Return ucCreatedTool

    End Function

    'provides a textbox tool
    Private Function CreateTextBoxTool(ByVal doTextBoxControl As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonTextBox, ByVal uiControls As ToolsCollection, ByVal sName As String) As TextBoxTool

        Dim ucCreatedTool As TextBoxTool
        Dim iControlProperties As InstanceProps

        ucCreatedTool = New TextBoxTool(sName)

        _rootTools.Add(ucCreatedTool)

        uiControls.AddTool(sName)

        ApplyToolKey(ucCreatedTool, doTextBoxControl.ToolTipText)

        iControlProperties = uiControls(sName).InstanceProps

        'set some basic properties 
        iControlProperties.Caption = doTextBoxControl.Caption
        iControlProperties.IsFirstInGroup = doTextBoxControl.BeginGroup
        iControlProperties.Width = doTextBoxControl.InitialWidth

        iControlProperties = Nothing

        ' Text and password character are set on the tool itself after the instance is placed, so
        ' they are shared by every instance of this key.
        ucCreatedTool.Text = doTextBoxControl.Value

        ucCreatedTool.PasswordChar = doTextBoxControl.PasswordChar

        Return ucCreatedTool

    End Function

    'provides a state button tool
    Private Function CreateToggleButtonTool(ByVal doButtonControl As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonToggleButton, ByVal doRibbonGroup As RibbonGroup) As StateButtonTool

        Dim bmImage As Bitmap
        Dim ucCreatedTool As StateButtonTool
        Dim iControlProperties As InstanceProps

        ' The button's Key is cast to String and used as the tool key, for AddTool and for the
        ' InstanceProps lookup below, so these keys must match exactly.
        ucCreatedTool = New StateButtonTool(CType(doButtonControl.Key, String))

        'sets the default display style
        ucCreatedTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark
        ucCreatedTool.ToolbarDisplayStyle = StateButtonToolbarDisplayStyle.Button

        ApplyToolKey(ucCreatedTool, doButtonControl.ToolTipText)

        _rootTools.Add(ucCreatedTool)

        ' Without an image, the tool shows as text only in menus and the preferred ribbon size
        ' further down is left unset.
        bmImage = CType(doButtonControl.Image, Bitmap)

        If bmImage IsNot Nothing Then
            ucCreatedTool.SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText
            ucCreatedTool.SharedProps.AppearancesLarge.Appearance.Image = bmImage
            ucCreatedTool.SharedProps.AppearancesSmall.Appearance.Image = bmImage
        Else
            ucCreatedTool.SharedProps.DisplayStyle = ToolDisplayStyle.TextOnlyInMenus
        End If

        doRibbonGroup.Tools.AddTool(CType(doButtonControl.Key, String))

        iControlProperties = doRibbonGroup.Tools(CType(doButtonControl.Key, String)).InstanceProps

        iControlProperties.Caption = doButtonControl.Caption

        If bmImage IsNot Nothing Then
            ' Sizes other than Normal and Large leave PreferredSizeOnRibbon at whatever value it
            ' already had.
            Select Case doButtonControl.Size
                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonButtonSize.Normal
                    iControlProperties.PreferredSizeOnRibbon = RibbonToolSize.Normal
                Case Belritro.simplebim.Developer.Desktop.Ribbon.RibbonButtonSize.Large
                    iControlProperties.PreferredSizeOnRibbon = RibbonToolSize.Large
            End Select
        End If

        iControlProperties.IsFirstInGroup = doButtonControl.BeginGroup

        iControlProperties = Nothing

        ' _isSyncing is True only while the initial Checked value is applied and is reset right
        ' after, so code that reads the flag sees True only for this setup change.
        _isSyncing = True

        ucCreatedTool.Checked = doButtonControl.Checked

        _isSyncing = False

        Return ucCreatedTool

    End Function

    'provides a check-button
    Private Function CreateCheckBoxTool(ByVal doButtonControl As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonCheckBox, ByVal doRibbonGroup As RibbonGroup) As StateButtonTool

        Dim ucCreatedTool As StateButtonTool
        Dim iControlProperties As InstanceProps

        ucCreatedTool = New StateButtonTool(CType(doButtonControl.Key, String))

        'sets the default display style
        ucCreatedTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage
        ucCreatedTool.ToolbarDisplayStyle = StateButtonToolbarDisplayStyle.Glyph

        ' Here Checked is applied before the tool is registered or placed, and _isSyncing is not
        ' raised.
        ucCreatedTool.Checked = doButtonControl.Checked

        ApplyToolKey(ucCreatedTool, doButtonControl.ToolTipText)

        _rootTools.Add(ucCreatedTool)

        doRibbonGroup.Tools.AddTool(CType(doButtonControl.Key, String))

        iControlProperties = doRibbonGroup.Tools(CType(doButtonControl.Key, String)).InstanceProps

        iControlProperties.Caption = doButtonControl.Caption
        iControlProperties.IsFirstInGroup = doButtonControl.BeginGroup

        iControlProperties = Nothing

        Return ucCreatedTool

    End Function

    'provides an option button instance
    Private Function CreateOptionTool(ByVal doButtonControl As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonOption, ByVal doRibbonGroup As RibbonGroup) As StateButtonTool

        Dim ucCreatedTool As StateButtonTool
        Dim iControlProperties As InstanceProps

        ucCreatedTool = New StateButtonTool(CType(doButtonControl.Key, String))

        'sets the default display style
        ucCreatedTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayToolImage
        ucCreatedTool.ToolbarDisplayStyle = StateButtonToolbarDisplayStyle.Glyph

        ApplyToolKey(ucCreatedTool, doButtonControl.ToolTipText)

        _rootTools.Add(ucCreatedTool)

        doRibbonGroup.Tools.AddTool(CType(doButtonControl.Key, String))

        iControlProperties = doRibbonGroup.Tools(CType(doButtonControl.Key, String)).InstanceProps

        iControlProperties.Caption = doButtonControl.Caption
        iControlProperties.IsFirstInGroup = doButtonControl.BeginGroup

        iControlProperties = Nothing

        Return ucCreatedTool

    End Function


    'creates new buttonTool from a ribbonButton
    Private Function CreateButtonTool(ByVal doButtonControl As Belritro.simplebim.Developer.Desktop.Ribbon.RibbonButton, ByVal uiControls As ToolsCollection) As ToolBase

        Dim gdSequenceIndices As DravaRexequence
        Dim iControlName As String
        Dim ucCreatedTool As ButtonTool
        Dim uiDropDownGallery As PopupMenuTool
        Dim iControlIndex As Integer
        Dim msCurrentID As Guid

        ' With no exchange sequences no tool is made and Nothing is returned; with exactly one, a
        ' plain named button is made; with two or more, the code below builds a split-button popup
        ' menu.
        Select Case _frameConfig.DravaRexequences.Count
            Case 0
                Return Nothing
            Case 1
                Return CreateNamedButtonTool(doButtonControl, uiControls, doButtonControl.Key)
        End Select

        ' SplitButton is forced on the description itself, so the three-argument overload below
        ' returns a tool that can be cast to PopupMenuTool.
        doButtonControl.SplitButton = True

        uiDropDownGallery = CType(CreateButtonTool(doButtonControl, uiControls, doButtonControl.Key), PopupMenuTool)

        uiDropDownGallery.Settings.ShowToolTips = DefaultableBoolean.True

        ' The default sequence is handled first so its button always sits at position 0 of the
        ' popup, with a resource suffix appended to its name.
        gdSequenceIndices = CType(_frameConfig.DravaRexequences.DefaultSequence, DravaRexequence)

        iControlName = CStr(FormatToolKey(b.ResourceStrings.we(34522), gdSequenceIndices.Guid, ""))

        ucCreatedTool = CType(CreateExchangeSequence(iControlName, gdSequenceIndices.Name & b.ResourceStrings.we(34544), gdSequenceIndices.Description, gdSequenceIndices.Tooltip, gdSequenceIndices.Image), ButtonTool)

        'assign the button Tool to the popupMenu
        uiDropDownGallery.Tools.InsertTool(0, ucCreatedTool.Key)

        ' The remaining sequences go in from position 1 onward, one slot after another, in the
        ' order given by GetSortedDravaRexequences.
        iControlIndex = 1

        For Each gdSequenceIndices In GetSortedDravaRexequences(CType(_frameConfig.DravaRexequences, DravaRexequenceCollection))

            msCurrentID = gdSequenceIndices.Guid

            ' The default was already inserted at 0, so it is skipped by Guid. For example, with
            ' sorted sequences A, B, C and default B, the popup holds B at 0, A at 1 and C at 2.
            If Not msCurrentID.Equals(_frameConfig.DravaRexequences.DefaultSequence.Guid) Then

                ' These keys use a different resource prefix from the default entry, so the
                ' default keeps a key of its own even though its Guid comes from the same
                ' collection.
                iControlName = CStr(FormatToolKey(b.ResourceStrings.we(34568), gdSequenceIndices.Guid, ""))

                ucCreatedTool = CType(CreateExchangeSequence(iControlName, gdSequenceIndices.Name, gdSequenceIndices.Description, gdSequenceIndices.Tooltip, gdSequenceIndices.Image), ButtonTool)

                'assign the button Tool to the popupMenu
                uiDropDownGallery.Tools.InsertTool(iControlIndex, ucCreatedTool.Key)

                iControlIndex += 1

            End If

        Next

        ' The popup is returned rather than any single button, so callers get a ToolBase whose
        ' actual type depends on the sequence count.
        Return uiDropDownGallery

    End Function

#End Region

End Class
End Namespace
