' Builds the ribbon's module-related menus (exchange sequences, model views, workspaces, palette
' and template modules) from the frame configuration and the module loader. Each Build method
' gathers its module list, then hands it to BuildModuleGroup to fill a popup menu, or to
' AddModuleTools to place buttons straight on the ribbon. In those lists a Nothing entry marks the
' boundary between featured modules and the rest: it becomes a header label in menus and a new
' group on the ribbon. Featured modules keep their configured order, while the remaining modules
' are sorted.
Imports System.Collections.ObjectModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports CoreLoader = Belritro.simplebim.Developer.Core.Runtime.Loader
Imports DesktopLoader = Belritro.simplebim.Developer.Desktop.Loader

Namespace App.Ribbon
    Partial Friend Class ModuleMenuBuilder

#Region "Members"

#End Region

        Private Sub BuildSequenceMenu(ByVal e As RibbonButton, ByVal o As ToolsCollection)
            Dim sequence As DedravaRexequence
            Dim key As String
            Dim button As ButtonTool
            Dim menu As PopupMenuTool
            Dim index As Integer

            ' The sequence count picks the shape. With none, no tool is made. With exactly one, a
            ' single named button stands alone. With more, a menu gets one button per sequence in
            ' sorted order. Each created tool is recorded in _currentMenu.
            Select Case GetDedravaRexequenceCount(GetDedravaRexequences(_frameConfig))

                Case 0
                    Return

                Case 1
                    button = CreateNamedButtonTool(Me, e, o, GetItemKey(e))
                    _currentMenu = button

                Case Else
                    menu = CreateButtonTool(Me, e, o, GetItemKey(e))
                    _currentMenu = menu
                    index = 0
                    For Each sequence In GetSortedDedravaRexequences(GetDedravaRexequences(_frameConfig))
                        ' Each key combines a fixed resource prefix with the sequence GUID, so
                        ' every sequence gets its own key. The description is passed in two
                        ' argument positions.
                        key = CreateSequenceKey(Me, ResourceStrings.GetString(34590), GetSequenceGuid(sequence), "")
                        button = CreateExchangeSequence(Me, key, GetSequenceName(sequence), GetSequenceDescription(sequence), GetSequenceDescription(sequence), GetSequenceImage(sequence))
                        ' The index counts up, so sequences appear in the menu in the same order
                        ' as the sorted enumeration.
                        InsertToolAt(GetPopupMenuTools(menu), index, GetToolKey(button))
                        index += 1
                    Next
            End Select
        End Sub

        Private Sub BuildModelViewMenu(ByVal e As RibbonButton, ByVal o As ToolsCollection)
            Dim modelViews As ReadOnlyCollection(Of CoreLoader.ModuleInfo)
            Dim otherModules As List(Of CoreLoader.ModuleInfo)
            Dim modules As List(Of CoreLoader.ModuleInfo)
            Dim menuModules As ReadOnlyCollection(Of CoreLoader.ModuleInfo)
            Dim info As CoreLoader.ModuleInfo
            Dim sortedModules As ReadOnlyCollection(Of CoreLoader.ModuleInfo)

            modelViews = DirectCast(_moduleLoader, CoreLoader.ModuleLoader).ModelViewInfoCollection(False)

            ' With no featured model views configured, the menu is simply every model view in
            ' sorted order.
            If GetGuidCount(GetTopModelViews(GetFrameRibbonConfiguration(_frameConfig))) = 0 Then
                menuModules = GetSortedCoreModules(modelViews)
            Else
                modules = New List(Of CoreLoader.ModuleInfo)
                For Each viewGuid As Guid In GetTopModelViews(GetFrameRibbonConfiguration(_frameConfig))
                    ' Configured GUIDs that the loader cannot resolve are dropped silently, so the
                    ' featured list keeps the configured order but may be shorter than the
                    ' configuration.
                    info = FindModelViewInfo(_moduleLoader, viewGuid)
                    If info IsNot Nothing Then
                        modules.Add(info)
                    End If
                Next

                ' A separator and trailing list are added only when some loaded model views are
                ' not featured. For example, with config [B, A] and loaded A, B, C, the counts are
                ' 3 and 2, giving [B, A, Nothing, C]. If the config lists all three, the counts
                ' match and no separator appears.
                If GetModuleInfoCount(modelViews) <> GetModuleInfoListCount(modules) Then
                    'A separator between the featured and the other model views
                    modules.Add(Nothing)
                    otherModules = New List(Of CoreLoader.ModuleInfo)
                    For Each info In modelViews
                        ' Filtering is by GUID against the configured list, so featured views are
                        ' not repeated below the separator.
                        If Not ContainsGuid(GetTopModelViews(GetFrameRibbonConfiguration(_frameConfig)), GetModuleGuid(info)) Then
                            otherModules.Add(info)
                        End If
                    Next
                    sortedModules = GetSortedCoreModules(otherModules.AsReadOnly())
                    For Each info In sortedModules
                        modules.Add(info)
                    Next
                End If

                menuModules = modules.AsReadOnly()
            End If

            ' Large buttons go directly into the ribbon tools collection; otherwise the same list
            ' becomes a popup menu.
            If GetUseLargeModelViewButtons(GetFrameRibbonConfiguration(_frameConfig)) Then
                AddModuleTools(o, menuModules)
            Else
                BuildModuleGroup(e, o, ResourceStrings.GetString(34616), menuModules, ResourceStrings.GetString(34658), ResourceStrings.GetString(34682))
            End If
        End Sub

        Private Sub BuildWorkspaceMenu(ByVal e As RibbonButton, ByVal o As ToolsCollection)
            Dim workspaces As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)
            Dim otherModules As List(Of DesktopLoader.ModuleInfo)
            Dim modules As List(Of DesktopLoader.ModuleInfo)
            Dim menuModules As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)
            Dim info As DesktopLoader.ModuleInfo
            Dim sortedModules As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)

            workspaces = DirectCast(_moduleLoader, DesktopLoader.ModuleLoader).WorkspaceInfoCollection(False)

            ' Mirrors the model view logic for workspaces, using the desktop loader and its
            ' top-workspace setting, but always produces a popup menu.
            If GetGuidCount(GetTopWorkspaces(GetFrameRibbonConfiguration(_frameConfig))) = 0 Then
                menuModules = GetSortedDesktopModules(workspaces)
            Else
                modules = New List(Of DesktopLoader.ModuleInfo)
                For Each workspaceGuid As Guid In GetTopWorkspaces(GetFrameRibbonConfiguration(_frameConfig))
                    info = FindWorkspaceInfo(_moduleLoader, workspaceGuid)
                    If info IsNot Nothing Then
                        modules.Add(info)
                    End If
                Next

                If GetDesktopModuleInfoCount(workspaces) <> GetDesktopModuleListCount(modules) Then
                    'A separator between the featured and the other workspaces
                    modules.Add(Nothing)
                    otherModules = New List(Of DesktopLoader.ModuleInfo)
                    For Each info In workspaces
                        If Not ContainsGuid(GetTopWorkspaces(GetFrameRibbonConfiguration(_frameConfig)), GetModuleGuid(info)) Then
                            otherModules.Add(info)
                        End If
                    Next
                    sortedModules = GetSortedDesktopModules(otherModules.AsReadOnly())
                    For Each info In sortedModules
                        modules.Add(info)
                    Next
                End If

                menuModules = modules.AsReadOnly()
            End If

            BuildModuleGroup(e, o, ResourceStrings.GetString(34708), menuModules, ResourceStrings.GetString(34750), ResourceStrings.GetString(34774))
        End Sub

        Private Sub BuildDefaultMenu(ByVal e As RibbonButton, ByVal o As ToolsCollection)
            Dim modules As ReadOnlyCollection(Of DesktopLoader.ModuleInfo)

            ' A fixed frame gets no palette menu at all.
            If GetFixedFrame(_frameConfig) Then
                Return
            End If

            modules = GetPaletteModules()
            BuildModuleGroup(e, o, ResourceStrings.GetString(34798), modules, ResourceStrings.GetString(34828), ResourceStrings.GetString(34846))
        End Sub

        Private Sub BuildModuleMenu(ByVal e As RibbonButton, ByVal o As ToolsCollection)
            Dim modules As ReadOnlyCollection(Of CoreLoader.ModuleInfo) = GetTemplateModules()
            BuildModuleGroup(e, o, ResourceStrings.GetString(34866), modules, ResourceStrings.GetString(34914), ResourceStrings.GetString(34952))
        End Sub

        ''' <summary>
        ''' Fills a new popup menu with one button per module and a header label for each Nothing
        ''' separator. The caption names the menu, keyPrefix namespaces the button keys, and
        ''' groupCaption is formatted into the separator label.
        ''' </summary>
        Private Sub BuildModuleGroup(ByVal e As RibbonButton, ByVal o As ToolsCollection, ByVal caption As String, ByVal moduleCollection As IEnumerable(Of CoreLoader.ModuleInfo), ByVal keyPrefix As String, ByVal groupCaption As String)
            Dim afterSeparator As Boolean
            Dim hasSeparator As Boolean
            Dim key As String
            Dim button As ButtonTool
            Dim menu As PopupMenuTool = CreatePopupMenuTool(e, o, caption)

            menu.Settings.LabelDisplayStyle = LabelMenuDisplayStyle.Header

            hasSeparator = False
            ' A first pass looks only for a separator. Tooltips are switched on only when the list
            ' has both featured and other modules.
            For Each item As CoreLoader.ModuleInfo In moduleCollection
                If item Is Nothing Then
                    hasSeparator = True
                    Exit For
                End If
            Next

            ApplyToolSettings(menu, e.ToolTipText)
            If hasSeparator Then
                menu.Settings.ShowToolTips = DefaultableBoolean.True
            Else
                menu.Settings.ShowToolTips = DefaultableBoolean.False
            End If

            ' The index advances only when a tool is actually inserted, so positions stay
            ' contiguous even when an item is skipped. For [B, A, Nothing, C], B lands at 0, A at
            ' 1, the label at 2 and C at 3.
            Dim index As Integer = 0
            afterSeparator = False
            For Each item As CoreLoader.ModuleInfo In moduleCollection
                If item Is Nothing Then
                    afterSeparator = True
                    ' Each label gets a fresh GUID key so it can never collide with module button
                    ' keys or with other labels. It must be registered in the root tools
                    ' collection before the menu can insert it by key.
                    Dim label As New LabelTool(Guid.NewGuid().ToString())
                    label.SharedProps.Caption = String.Format(ResourceStrings.GetString(34972), groupCaption)
                    DirectCast(_rootTools, RootToolsCollection).Add(label)
                    menu.Tools.InsertTool(index, label.Key)
                    index += 1
                Else
                    ' The module whose GUID is the configured startup canvas is left out of the
                    ' menu.
                    If Not item.Guid.Equals(DirectCast(_frameConfig, FrameConfiguration).StartupCanvasGuid) Then
                        key = BuildWorkspaceKey(keyPrefix, item.Guid, "")
                        ' The description goes into a different argument position depending on
                        ' whether the module comes before or after the separator. This lets
                        ' featured and other modules present it differently.
                        If afterSeparator Then
                            button = CreateButtonTool(key, item.Name, Nothing, item.Description, item.Image)
                        Else
                            button = CreateButtonTool(key, item.Name, item.Description, Nothing, item.Image)
                        End If
                        menu.Tools.InsertTool(index, button.Key)
                        With menu.Tools(key).InstanceProps
                            ' Only featured modules, those before any separator, get their large
                            ' menu image aligned to the top.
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
        ''' Places module buttons directly into a ribbon tools collection. Modules before the
        ''' separator are large, and those after it are normal size.
        ''' </summary>
        Private Sub AddModuleTools(ByVal e As ToolsCollection, ByVal moduleCollection As ReadOnlyCollection(Of CoreLoader.ModuleInfo))
            Dim afterSeparator As Boolean
            Dim firstInGroup As Boolean
            Dim key As String
            Dim button As ButtonTool
            Dim index As Integer

            index = 0
            ' Neither flag is set before the loop, so both start as False. Until a Nothing
            ' appears, buttons are large and do not start a new group.
            For Each info As DesktopLoader.ModuleInfo In moduleCollection
                If info Is Nothing Then
                    afterSeparator = True
                    firstInGroup = True
                Else
                    key = BuildWorkspaceKey(ResourceStrings.GetString(35004), DirectCast(info, CoreLoader.ModuleInfo).Guid, "")
                    button = CreateModuleButton(key, info)
                    ' Insertion happens at the running index, so e(index) refers to the tool just
                    ' inserted when its instance properties are set.
                    e.InsertTool(index, key)
                    If afterSeparator Then
                        e(index).InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Normal
                    Else
                        e(index).InstanceProps.PreferredSizeOnRibbon = RibbonToolSize.Large
                    End If
                    ' Only the first button after each separator starts a new ribbon group. The
                    ' flag is cleared immediately so the following buttons join that group.
                    If firstInGroup Then
                        e(index).InstanceProps.IsFirstInGroup = True
                    End If
                    firstInGroup = False
                    index += 1
                End If
            Next
        End Sub

    End Class
End Namespace
