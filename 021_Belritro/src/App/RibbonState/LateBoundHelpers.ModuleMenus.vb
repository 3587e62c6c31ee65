' Builds the ribbon's module menus and ribbon button rows for workspaces, palettes and templates,
' and copies a ribbon tool's enabled state and image onto the toolbar tool that shares its key.
' Workspace and palette lists are ordered from the frame configuration's ribbon top GUID lists
' first. When those lists leave modules out, a Nothing entry is appended as a separator, followed
' by the remaining modules in sorted order. BuildModuleMenu and AddRibbonModuleTools read such
' lists and treat each Nothing entry as the start of a new group.
Imports System.Collections.ObjectModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports DesktopLoader = Belritro.simplebim.Developer.Desktop.Loader
Imports RuntimeLoader = Belritro.simplebim.Developer.Core.Runtime.Loader

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers

    ''' <summary>
    ''' Tools looked up by ribbon tool key; SyncToolState and ShowToolMenu check this dictionary
    ''' before any other tool dictionary.
    ''' </summary>
    Private _paletteButtonTools As Dictionary(Of String, ButtonTool)

    Private Sub AddWorkspaceTools(button As RibbonButton, tools As ToolsCollection)
        Dim workspaces As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)
        Dim remaining As List(Of DesktopLoader.ModuleInfo)
        Dim ordered As List(Of DesktopLoader.ModuleInfo)
        Dim modules As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)
        Dim workspaceInfo As DesktopLoader.ModuleInfo
        Dim sorted As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)

        workspaces = DirectCast(_moduleLoader, DesktopLoader.ModuleLoader).WorkspaceInfoCollection(False)
        ' With no top workspaces configured, every workspace is sorted as one group and no
        ' separator is produced.
        If GetGuidCount(GetRibbonTopWorkspaces(GetRibbonConfiguration(_frameConfiguration))) = 0 Then
            modules = GetSortedDesktopModules(workspaces)
        Else
            ordered = New List(Of DesktopLoader.ModuleInfo)()
            For Each workspaceGuid As Guid In DirectCast(GetRibbonTopWorkspaces(GetRibbonConfiguration(_frameConfiguration)), Collection(Of Guid))
                ' A configured GUID with no matching loaded workspace is skipped, so it leaves no
                ' gap or empty entry in the menu.
                workspaceInfo = DirectCast(FindWorkspaceInfo(_moduleLoader, workspaceGuid), DesktopLoader.ModuleInfo)
                If workspaceInfo IsNot Nothing Then
                    ordered.Add(workspaceInfo)
                End If
            Next
            ' For example, with 5 loaded workspaces and a top list that resolves 2 of them, the
            ' counts differ (5 vs 2), so a separator and the other 3 sorted workspaces follow;
            ' when every workspace is in the top list, no separator is added.
            If GetDesktopModuleInfoCount(workspaces) <> GetDesktopModuleInfoListCount(ordered) Then
                ' The Nothing entry is the group marker that BuildModuleMenu turns into a header
                ' label.
                ordered.Add(Nothing)
                remaining = New List(Of DesktopLoader.ModuleInfo)()
                For Each workspaceInfo In workspaces
                    If Not GuidCollectionContains(GetRibbonTopWorkspaces(GetRibbonConfiguration(_frameConfiguration)), GetModuleGuid(workspaceInfo)) Then
                        remaining.Add(workspaceInfo)
                    End If
                Next
                sorted = GetSortedDesktopModules(remaining.AsReadOnly())
                For Each workspaceInfo In sorted
                    ordered.Add(workspaceInfo)
                Next
            End If
            modules = ordered.AsReadOnly()
        End If
        ' The three resource strings serve as the popup menu key, the prefix for each module tool
        ' key, and the caption shown in the separator label.
        BuildModuleMenu(button, tools, ResourceStrings.StringTable.GetString(34778), modules, ResourceStrings.StringTable.GetString(34820), ResourceStrings.StringTable.GetString(34844))
    End Sub

    Private Sub AddPaletteTools(button As RibbonButton, tools As ToolsCollection)
        Dim modules As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)
        ' Fixed frames get no palette menu at all.
        If IsFrameFixed(_frameConfiguration) Then
            Return
        End If
        modules = GetPaletteModules()
        BuildModuleMenu(button, tools, ResourceStrings.StringTable.GetString(34868), modules, ResourceStrings.StringTable.GetString(34898), ResourceStrings.StringTable.GetString(34916))
    End Sub

    Private Sub AddTemplateTools(button As RibbonButton, tools As ToolsCollection)
        Dim modules As ReadOnlyCollection(Of RuntimeLoader.ModuleInfo) = GetTemplateModules()
        BuildModuleMenu(button, tools, ResourceStrings.StringTable.GetString(34936), modules, ResourceStrings.StringTable.GetString(34984), ResourceStrings.StringTable.GetString(35022))
    End Sub

    ''' <summary>
    ''' The first pass over moduleCollection only detects a separator; the second pass inserts tools
    ''' in list order, so the same sequence must be safe to enumerate twice.
    ''' </summary>
    Private Sub BuildModuleMenu(button As RibbonButton, tools As ToolsCollection, menuKey As String, moduleCollection As IEnumerable(Of RuntimeLoader.ModuleInfo), keyPrefix As String, groupCaption As String)
        Dim afterSeparator As Boolean
        Dim hasSeparator As Boolean
        Dim item As Object
        Dim toolKey As String
        Dim moduleInfo As RuntimeLoader.ModuleInfo
        Dim tool As ButtonTool
        Dim menu As PopupMenuTool = CreatePopupMenuTool(button, tools, menuKey)
        menu.Settings.LabelDisplayStyle = LabelMenuDisplayStyle.Header

        ' Tooltips are switched on only for menus that contain a separator group, such as ordered
        ' workspace or palette lists; template menus never have one.
        hasSeparator = False
        For Each item In moduleCollection
            If item Is Nothing Then
                hasSeparator = True
                Exit For
            End If
        Next

        ApplyMenuToolTip(menu, button.ToolTipText, button.Caption)
        If hasSeparator Then
            menu.Settings.ShowToolTips = DefaultableBoolean.True
        Else
            menu.Settings.ShowToolTips = DefaultableBoolean.False
        End If

        ' Only inserted tools advance index, so skipped modules leave no holes and every later
        ' tool lands right after the previous one.
        Dim index As Integer = 0
        afterSeparator = False
        For Each item In moduleCollection
            If item Is Nothing Then
                afterSeparator = True
                ' A fresh GUID key keeps each separator label unique in the shared root tools
                ' collection, even across several menus.
                Dim label As New LabelTool(Guid.NewGuid().ToString())
                label.SharedProps.Caption = String.Format(ResourceStrings.StringTable.GetString(35042), groupCaption)
                ' Menus insert tools by key, so the label is registered in the host's root
                ' collection before it is placed in this menu.
                DirectCast(_hostControl, RootToolsCollection).Add(label)
                menu.Tools.InsertTool(index, label.Key)
                index += 1
            Else
                moduleInfo = DirectCast(item, RuntimeLoader.ModuleInfo)
                ' The startup canvas module is never listed, and neither is any module whose
                ' configuration contains the resource marker string.
                If Not moduleInfo.Guid.Equals(DirectCast(_frameConfiguration, FrameConfiguration).StartupCanvasGuid) AndAlso Not moduleInfo.Configuration.Contains(ResourceStrings.StringTable.GetString(35074)) Then
                    toolKey = FormatLocalizedGuid(keyPrefix, moduleInfo.Guid, "")
                    ' Modules before the separator pass their description as the third argument
                    ' and grouped modules pass it as the fourth, so the two groups show it
                    ' differently.
                    If afterSeparator Then
                        tool = CreateToolButton(toolKey, moduleInfo.Name, Nothing, moduleInfo.Description, moduleInfo.Image)
                    Else
                        tool = CreateToolButton(toolKey, moduleInfo.Name, moduleInfo.Description, Nothing, moduleInfo.Image)
                    End If
                    menu.Tools.InsertTool(index, tool.Key)
                    With menu.Tools(toolKey).InstanceProps
                        ' Only top-group items get their large menu image aligned to the top.
                        If Not afterSeparator Then
                            .AppearancesLarge.AppearanceOnMenu.ImageVAlign = VAlign.Top
                        End If
                    End With
                    index += 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Items before the first Nothing get large ribbon size; every item after it gets normal size,
    ''' and the first item after each Nothing starts a new ribbon group. For example, [A, B,
    ''' Nothing, C, D] gives A and B large, C normal and first in its group, and D normal.
    ''' </summary>
    Private Sub AddRibbonModuleTools(tools As ToolsCollection, moduleCollection As ReadOnlyCollection(Of RuntimeLoader.ModuleInfo))
        Dim smallSize As Boolean
        Dim startGroup As Boolean
        Dim toolKey As String
        Dim button As ButtonTool
        Dim index As Integer

        index = 0
        ' The loop variable is a desktop module info, so each entry of the runtime collection is
        ' cast on iteration.
        For Each moduleInfo As DesktopLoader.ModuleInfo In moduleCollection
            If moduleInfo Is Nothing Then
                smallSize = True
                startGroup = True
            Else
                toolKey = FormatLocalizedGuid(ResourceStrings.StringTable.GetString(35106), moduleInfo.Guid, "")
                button = CreateModuleButton(toolKey, moduleInfo)
                tools.InsertTool(index, toolKey)
                If smallSize Then
                    ' tools(index) is the tool just inserted at that position, so its instance
                    ' props apply only to this placement.
                    tools(index).InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Normal
                Else
                    tools(index).InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Large
                End If
                If startGroup Then
                    tools(index).InstanceProps.IsFirstInGroup = True
                End If
                ' The group flag is cleared after one tool, so only the first tool after a
                ' separator starts a group.
                startGroup = False
                index += 1
            End If
        Next
    End Sub

    Private Sub AddLayoutTools(button As RibbonButton, tools As ToolsCollection)
        Dim modules As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)
        If IsFrameFixed(_frameConfiguration) Then
            Return
        End If
        modules = GetPaletteModules()
        BuildModuleMenu(button, tools, ResourceStrings.StringTable.GetString(35130), modules, ResourceStrings.StringTable.GetString(35156), ResourceStrings.StringTable.GetString(35176))
    End Sub

    ''' <summary>
    ''' The palette list is built in the same order as the workspace list: configured top palettes
    ''' first, then a Nothing separator and the sorted rest when the top list does not cover every
    ''' palette. Both the palette and layout menus use this list.
    ''' </summary>
    Private Function GetPaletteModules() As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)
        Dim palettes As ReadOnlyCollection(Of DesktopLoader.ModuleInfo) = DirectCast(_moduleLoader, DesktopLoader.ModuleLoader).PaletteInfoCollection(False)
        Dim remaining As List(Of DesktopLoader.ModuleInfo)
        Dim ordered As List(Of DesktopLoader.ModuleInfo)
        Dim result As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)
        Dim paletteGuid As Guid
        Dim paletteInfo As DesktopLoader.ModuleInfo
        Dim sorted As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)

        If DirectCast(_frameConfiguration, FrameConfiguration).Ribbon.TopPalettes.Count = 0 Then
            result = GetSortedDesktopModules(palettes)
        Else
            ordered = New List(Of DesktopLoader.ModuleInfo)()
            For Each paletteGuid In DirectCast(_frameConfiguration, FrameConfiguration).Ribbon.TopPalettes
                paletteInfo = DirectCast(_moduleLoader, DesktopLoader.ModuleLoader).GetPaletteInfo(paletteGuid)
                If paletteInfo IsNot Nothing Then
                    ordered.Add(paletteInfo)
                End If
            Next
            ' For example, 4 palettes with 4 resolved top entries add no separator, while 4
            ' palettes with 1 resolved top entry add a separator and 3 sorted palettes.
            If palettes.Count <> ordered.Count Then
                ordered.Add(Nothing)
                remaining = New List(Of DesktopLoader.ModuleInfo)()
                For Each paletteInfo In palettes
                    If Not DirectCast(_frameConfiguration, FrameConfiguration).Ribbon.TopPalettes.Contains(paletteInfo.Guid) Then
                        remaining.Add(paletteInfo)
                    End If
                Next
                sorted = GetSortedDesktopModules(remaining.AsReadOnly())
                For Each paletteInfo In sorted
                    ordered.Add(paletteInfo)
                Next
            End If
            result = ordered.AsReadOnly()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Templates are only sorted, with no top list and no separator, so their menu has no header
    ''' label and shows no tooltips.
    ''' </summary>
    Private Function GetTemplateModules() As ReadOnlyCollection(Of RuntimeLoader.ModuleInfo)
        Dim templates As ReadOnlyCollection(Of RuntimeLoader.ModuleInfo) = DirectCast(_moduleLoader, RuntimeLoader.ModuleLoader).TemplateInfoCollection(False)
        Return GetSortedCoreModules(templates)
    End Function

    ''' <summary>
    ''' The dictionaries are checked in a fixed order, and the first one holding the sender's key
    ''' supplies the tool. A key found in none of them leaves everything unchanged.
    ''' </summary>
    Private Sub SyncToolState(sender As RibbonToolBase, e As EventArgs)
        Dim tool As ToolBase = Nothing
        If _paletteButtonTools.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _paletteButtonTools(GetRibbonToolKey(sender))
        ElseIf _popupMenuTools.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _popupMenuTools(GetRibbonToolKey(sender))
        ElseIf _buttonsByName.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _buttonsByName(GetRibbonToolKey(sender))
        ElseIf _checkBoxTools.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _checkBoxTools(GetRibbonToolKey(sender))
        ElseIf _listTools.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _listTools(GetRibbonToolKey(sender))
        ElseIf _comboBoxTools.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _comboBoxTools(GetRibbonToolKey(sender))
        ElseIf _textBoxTools.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _textBoxTools(GetRibbonToolKey(sender))
        ElseIf _checkButtonTools.ContainsKey(GetRibbonToolKey(sender)) Then
            tool = _checkButtonTools(GetRibbonToolKey(sender))
        End If
        If tool IsNot Nothing Then
            ' The toolbar tool's enabled state is copied from the ribbon tool through its shared
            ' props.
            SetSharedPropsEnabled(GetSharedProps(tool), IsToolEnabled(sender))
        End If
    End Sub

    ''' <summary>
    ''' The sender's image is copied into the large appearance of a palette button or popup menu
    ''' tool with the same key; keys found in neither dictionary are ignored.
    ''' </summary>
    Private Sub ShowToolMenu(sender As RibbonButton, e As EventArgs)
        If _paletteButtonTools.ContainsKey(GetRibbonToolKey(sender)) Then
            SetAppearanceImage(GetToolAppearance(GetLargeAppearances(GetSharedProps(_paletteButtonTools(GetRibbonToolKey(sender))))), GetButtonImage(sender))
        ElseIf _popupMenuTools.ContainsKey(GetRibbonToolKey(sender)) Then
            SetAppearanceImage(GetToolAppearance(GetLargeAppearances(GetSharedProps(_popupMenuTools(GetRibbonToolKey(sender))))), GetButtonImage(sender))
        End If
    End Sub

End Class
End Namespace
