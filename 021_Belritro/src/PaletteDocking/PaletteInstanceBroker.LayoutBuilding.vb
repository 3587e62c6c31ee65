' Turns a saved workspace layout into placed palette modules. CollectLeftPaletteInfo turns
' left-area panels into module entries keyed by slot. BuildWorkspaceLayout then passes the layout
' to the simple or complex builder. Those builders and BuildPanelGroup match each layout panel to
' its entry by slot and pick its module from _modulesByName, then workspaceCache, then the module
' loader. They then place it in a shared dock pane and apply the area size. Only panels whose slot
' has an entry in the list get placed, so entries must be filled before a build.
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports Infragistics.Win.UltraWinDock
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Loader

Namespace PaletteDocking
Partial Friend Class PaletteInstanceBroker
    Implements Belritro.simplebim.Developer.Desktop.IPaletteInstanceBroker

#Region "Private Fields"


#End Region

    ''' <summary>
    ''' Typed Object here, yet both layout builders pass it to AddPanelModule as the target pane for
    ''' every bottom-area palette.
    ''' </summary>
    Private _bottomGroupPane As Object
    Private _controlPaneActivated As Object
    Private _closed As Object
#Region "Private Methods"

    ''' <summary>
    ''' Fills two parallel outputs from the left-area panels: the loader's ModuleInfo for each known
    ''' palette, and a matching ModuleEntry carrying slot index, a clone of its extents, area,
    ''' configuration and global name.
    ''' </summary>
    Private Sub CollectLeftPaletteInfo(ByVal panels As List(Of WorkspacePanelBase), ByVal entries As ModuleEntryCollections.ModuleEntryList, ByVal leftPalettesInfo As List(Of Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo))
        ' The whole body runs only when GetFlag(432) returns True; otherwise both lists are left
        ' untouched.
        If ResourceStrings.StringTable.GetFlag(432) Then
            Dim panel As WorkspacePanelBase
            For Each panel In panels
                If TypeOf panel Is WorkspaceLayoutGroup Then
                    Dim group As WorkspaceLayoutGroup = DirectCast(panel, WorkspaceLayoutGroup)
                    Dim groupPanel As WorkspacePalettePanel
                    For Each groupPanel In group.Panels
                        ' A palette the loader does not know is dropped from both lists, so later
                        ' builders find no entry for that slot and skip the panel.
                        If _parentForm.ModuleLoader.PaletteExists(groupPanel.PaletteGuid) Then
                            Dim info As Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo = _parentForm.ModuleLoader.GetPaletteInfo(groupPanel.PaletteGuid)
                            leftPalettesInfo.Add(info)
                            ' Palettes inside a group are tagged LeftSubArea and keep their own
                            ' Index as slot, e.g. a group holding panels 3 and 4 yields two
                            ' LeftSubArea entries with slots 3 and 4.
                            Dim entry As New ModuleWorkspace.ModuleEntry(info, groupPanel.Index, groupPanel.InitialExtents.Clone, WorkspaceAreaLocation.LeftSubArea, groupPanel.PaletteConfiguration, groupPanel.GlobalName)
                            entries.Add(entry)
                        End If
                    Next groupPanel
                Else
                    ' Every non-group panel must be a WorkspacePalettePanel; any other type makes
                    ' DirectCast throw InvalidCastException.
                    Dim palettePanel = DirectCast(panel, WorkspacePalettePanel)
                    If _parentForm.ModuleLoader.PaletteExists(palettePanel.PaletteGuid) Then
                        Dim info As Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo = _parentForm.ModuleLoader.GetPaletteInfo(palettePanel.PaletteGuid)
                        leftPalettesInfo.Add(info)
                        Dim entry As New ModuleWorkspace.ModuleEntry(info, palettePanel.Index, palettePanel.InitialExtents.Clone, WorkspaceAreaLocation.Left, palettePanel.PaletteConfiguration, palettePanel.GlobalName)
                        entries.Add(entry)
                    End If
                End If
            Next panel
        End If
    End Sub
    ''' <summary>
    ''' Picks the builder by the runtime type of workspace.Layout; entries and workspaceCache go
    ''' through unchanged.
    ''' </summary>
    Private Sub BuildWorkspaceLayout(ByVal workspace As IWorkspaceModule, ByVal entries As ModuleEntryCollections.ModuleEntryList, ByVal workspaceCache As Dictionary(Of Integer, Belritro.simplebim.Developer.Desktop.IPaletteModule))
        If TypeOf workspace.Layout Is SimpleWorkspaceLayout Then
            Dim simpleLayout As SimpleWorkspaceLayout = DirectCast(workspace.Layout, SimpleWorkspaceLayout)
            BuildSimpleLayout(simpleLayout, entries, workspaceCache)
        Else
            ' Any layout that is not a SimpleWorkspaceLayout must be a ComplexWorkspaceLayout, or
            ' this cast throws.
            Dim complexLayout As ComplexWorkspaceLayout = DirectCast(workspace.Layout, ComplexWorkspaceLayout)
            BuildComplexLayout(complexLayout, entries, workspaceCache)
        End If
    End Sub
    ''' <summary>
    ''' Places the single canvas and the left, right and bottom palette areas of a simple layout.
    ''' </summary>
    Private Sub BuildSimpleLayout(ByVal layout As SimpleWorkspaceLayout, ByVal entries As ModuleEntryCollections.ModuleEntryList, ByVal workspaceCache As Dictionary(Of Integer, Belritro.simplebim.Developer.Desktop.IPaletteModule))
        ' When GetFlag(436) returns True nothing is built; the work happens only in the False
        ' branch.
        If ResourceStrings.StringTable.GetFlag(436) Then
        Else
            ' The first entry is taken as the canvas, and its cached module is looked up under key
            ' 0.
            Dim canvasEntry = entries.GetFirstEntry
            ' The module is chosen in this order: a live module registered under the entry's name,
            ' then a cached module for the slot, then a new one from the loader.
            If canvasEntry.HasName AndAlso _modulesByName.ContainsKey(canvasEntry.GetName) Then
                canvasEntry.SetPaletteModule(_modulesByName(canvasEntry.GetName))
            ElseIf workspaceCache IsNot Nothing AndAlso workspaceCache.ContainsKey(0) Then
                canvasEntry.SetPaletteModule(workspaceCache(0))
            Else
                ' The loader builds the palette from the entry's module GUID and the parent form's
                ' ModelPlayer.
                canvasEntry.SetPaletteModule(_parentForm.ModuleLoader.GetPalette(canvasEntry.GetModuleGuid, _parentForm.ModelPlayer))
            End If
            ' The canvas is added with True and gets the canvas control pane, unlike area
            ' palettes, which go through AddPanelModule.
            AddModule(canvasEntry.GetPaletteModule, True)
            canvasEntry.SetOptions(CType(_cachedPane, Palettes.ModuleOptions))
            canvasEntry.SetDockPane(_canvasControlPane)
            ' An area with no panels is skipped whole, including its size, so empty areas keep
            ' their current extents.
            If layout.AreaLeft.Panels.Count > 0 Then
                Dim palettePanel As WorkspacePalettePanel
                For Each palettePanel In layout.AreaLeft.Panels
                    ' A panel's Index is the slot key. A panel with no matching entry, such as one
                    ' whose palette was missing during collection, is skipped.
                    Dim entry = entries.FindBySlot(palettePanel.Index)
                    If entry Is Nothing Then
                        Continue For
                    End If
                    If entry.HasName AndAlso _modulesByName.ContainsKey(entry.GetName) Then
                        AddPanelModule(palettePanel, entry, _dockableGroupFloat, _modulesByName(entry.GetName))
                    ElseIf workspaceCache IsNot Nothing AndAlso workspaceCache.ContainsKey(entry.GetSlot()) Then
                        AddPanelModule(palettePanel, entry, _dockableGroupFloat, workspaceCache(entry.GetSlot()))
                    Else
                        ' Nothing is passed when neither the name map nor the cache holds a module
                        ' for this entry.
                        AddPanelModule(palettePanel, entry, _dockableGroupFloat, Nothing)
                    End If
                Next palettePanel
                ' Left-area palettes go into _dockableGroupFloat, but the area size is applied to
                ' _dockCache.
                ApplyAreaSize(_dockCache, WorkspaceAreaLocation.LeftArea, layout.AreaLeft.InitialExtents.Clone)
            End If
            If layout.AreaRight.Panels.Count > 0 Then
                Dim palettePanel As WorkspacePalettePanel
                For Each palettePanel In layout.AreaRight.Panels
                    Dim entry = entries.FindBySlot(palettePanel.Index)
                    If entry Is Nothing Then
                        Continue For
                    End If
                    If entry.HasName AndAlso _modulesByName.ContainsKey(entry.GetName) Then
                        ' Right-area palettes share the same lookup order but go into
                        ' _dockableGroupTop.
                        AddPanelModule(palettePanel, entry, _dockableGroupTop, _modulesByName(entry.GetName))
                    ElseIf workspaceCache IsNot Nothing AndAlso workspaceCache.ContainsKey(entry.GetSlot()) Then
                        AddPanelModule(palettePanel, entry, _dockableGroupTop, workspaceCache(entry.GetSlot()))
                    Else
                        AddPanelModule(palettePanel, entry, _dockableGroupTop, Nothing)

                    End If
                Next palettePanel
                ' The right area's size goes to _anchorPane with the RightArea location.
                ApplyAreaSize(_anchorPane, WorkspaceAreaLocation.RightArea, layout.AreaRight.InitialExtents.Clone)
            End If
            If layout.AreaBottom.Panels.Count > 0 Then
                Dim palettePanel As WorkspacePalettePanel
                For Each palettePanel In layout.AreaBottom.Panels
                    Dim entry = entries.FindBySlot(palettePanel.Index)
                    If entry Is Nothing Then
                        Continue For
                    End If
                    If entry.HasName AndAlso _modulesByName.ContainsKey(entry.GetName) Then
                        ' Bottom palettes go into _bottomGroupPane, and the area size is then
                        ' applied to _bottomAreaPane.
                        AddPanelModule(palettePanel, entry, _bottomGroupPane, _modulesByName(entry.GetName))
                    ElseIf workspaceCache IsNot Nothing AndAlso workspaceCache.ContainsKey(entry.GetSlot()) Then
                        AddPanelModule(palettePanel, entry, _bottomGroupPane, workspaceCache(entry.GetSlot))
                    Else
                        AddPanelModule(palettePanel, entry, _bottomGroupPane, Nothing)
                    End If
                Next palettePanel
                ApplyAreaSize(_bottomAreaPane, WorkspaceAreaLocation.BottomArea, layout.AreaBottom.InitialExtents.Clone)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Places a complex layout: several canvases, a left area with an optional nested area, and a
    ''' bottom area. No right area is handled here.
    ''' </summary>
    Private Sub BuildComplexLayout(ByVal layout As ComplexWorkspaceLayout, ByVal entries As ModuleEntryCollections.ModuleEntryList, ByVal workspaceCache As Dictionary(Of Integer, Belritro.simplebim.Developer.Desktop.IPaletteModule))
        ' Unlike BuildSimpleLayout, building here happens only when the flag, GetFlag(440),
        ' returns True.
        If ResourceStrings.StringTable.GetFlag(440) Then


            Dim canvasPanel As WorkspaceCanvasPanel
            For Each canvasPanel In layout.CanvasPanels
                Dim entry = entries.FindBySlot(canvasPanel.Index)


                If entry Is Nothing Then
                    Continue For
                End If
                If entry.HasName AndAlso _modulesByName.ContainsKey(entry.GetName) Then
                    entry.SetPaletteModule(_modulesByName(entry.GetName))
                ElseIf workspaceCache IsNot Nothing AndAlso workspaceCache.ContainsKey(entry.GetSlot()) Then
                    ' The cache is read by canvasPanel.Index. That equals the slot, because the
                    ' entry was found with FindBySlot on that same index.
                    entry.SetPaletteModule(workspaceCache(canvasPanel.Index))
                Else
                    entry.SetPaletteModule(_parentForm.ModuleLoader.GetPalette(entry.GetModuleGuid, _parentForm.ModelPlayer))
                End If
                ' Canvas index 0 is the main canvas and is set up the same way as the canvas in a
                ' simple layout. Any other index becomes an extra canvas in _activePane.
                If canvasPanel.Index = 0 Then
                    AddModule(entry.GetPaletteModule, True)
                    entry.SetOptions(CType(_cachedPane, Palettes.ModuleOptions))
                    entry.SetDockPane(_canvasControlPane)
                Else
                    AddCanvasModule(canvasPanel, entry, _activePane, entry.GetPaletteModule)
                End If
            Next canvasPanel
            ' The outer left panels fill _dockableGroupFloat, sized through _dockCache, as in the
            ' simple layout.
            If layout.AreaLeft.Panels.Count > 0 Then
                BuildPanelGroup(_dockableGroupFloat, layout.AreaLeft.Panels, entries, workspaceCache)
                ApplyAreaSize(_dockCache, WorkspaceAreaLocation.LeftArea, layout.AreaLeft.InitialExtents.Clone)
                ' The nested area is only looked at when the outer left area has panels. It goes
                ' into _dockableGroupSide, and its size is applied to _leftAreaPane, also as
                ' LeftArea.
                If layout.AreaLeft.HasNestedArea Then
                    BuildPanelGroup(_dockableGroupSide, layout.AreaLeft.NestedArea.Panels, entries, workspaceCache)
                    ApplyAreaSize(_leftAreaPane, WorkspaceAreaLocation.LeftArea, layout.AreaLeft.NestedArea.InitialExtents.Clone)
                End If
            End If
            ' Bottom palettes follow the same slot lookup and placement as in BuildSimpleLayout.
            If layout.AreaBottom.Panels.Count > 0 Then
                Dim palettePanel As WorkspacePalettePanel
                For Each palettePanel In layout.AreaBottom.Panels
                    Dim entry = entries.FindBySlot(palettePanel.Index)
                    If entry Is Nothing Then
                        Continue For
                    End If
                    If entry.HasName AndAlso _modulesByName.ContainsKey(entry.GetName) Then
                        AddPanelModule(palettePanel, entry, _bottomGroupPane, _modulesByName(entry.GetName))
                    ElseIf workspaceCache IsNot Nothing AndAlso workspaceCache.ContainsKey(entry.GetSlot()) Then
                        AddPanelModule(palettePanel, entry, _bottomGroupPane, workspaceCache(entry.GetSlot()))
                    Else
                        AddPanelModule(palettePanel, entry, _bottomGroupPane, Nothing)
                    End If
                Next palettePanel

                ApplyAreaSize(_bottomAreaPane, WorkspaceAreaLocation.BottomArea, layout.AreaBottom.InitialExtents)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills groupPane from a mixed list: single palettes are added directly, and each
    ''' WorkspaceLayoutGroup becomes its own horizontally split child pane holding its palettes.
    ''' </summary>
    Private Sub BuildPanelGroup(ByVal groupPane As DockableGroupPane, ByVal panels As List(Of WorkspacePanelBase), ByVal entries As ModuleEntryCollections.ModuleEntryList, ByVal workspaceCache As Dictionary(Of Integer, Belritro.simplebim.Developer.Desktop.IPaletteModule))
        ' Runs only when GetFlag(444) returns True; otherwise groupPane gets no children.
        If ResourceStrings.StringTable.GetFlag(444) Then
            Dim panel As WorkspacePanelBase
            For Each panel In panels
                If TypeOf panel Is WorkspaceLayoutGroup Then
                    Dim group As WorkspaceLayoutGroup = DirectCast(panel, WorkspaceLayoutGroup)
                    ' Each group gets a fresh pane whose children are split horizontally, stacking
                    ' the group's palettes inside it.
                    Dim childGroupPane As DockableGroupPane = New DockableGroupPane
                    childGroupPane.ChildPaneStyle = ChildPaneStyle.HorizontalSplit
                    ' Only a positive RelativeExtent sets the size; e.g. 30 gives Size(100, 30).
                    ' Zero or negative leaves the pane at its default size.
                    If group.InitialExtents.RelativeExtent > 0 Then
                        childGroupPane.Size = New System.Drawing.Size(100, group.InitialExtents.RelativeExtent)
                    End If
                    ' The child pane is attached before its palettes are resolved, so a group
                    ' whose panels all lack entries still leaves an empty pane in groupPane.
                    groupPane.Panes.Add(childGroupPane)
                    Dim groupPanel As WorkspacePalettePanel
                    For Each groupPanel In group.Panels
                        Dim entry = entries.FindBySlot(groupPanel.Index)


                        If entry Is Nothing Then
                            Continue For
                        End If
                        If entry.HasName AndAlso _modulesByName.ContainsKey(entry.GetName) Then
                            AddPanelModule(groupPanel, entry, childGroupPane, _modulesByName(entry.GetName))
                        ElseIf workspaceCache IsNot Nothing AndAlso workspaceCache.ContainsKey(entry.GetSlot()) Then
                            AddPanelModule(groupPanel, entry, childGroupPane, workspaceCache(entry.GetSlot))
                        Else
                            AddPanelModule(groupPanel, entry, childGroupPane, Nothing)
                        End If
                    Next groupPanel


                Else

                    ' Non-group panels must be WorkspacePalettePanel here too, or the cast throws.
                    Dim palettePanel = DirectCast(panel, WorkspacePalettePanel)
                    Dim entry = entries.FindBySlot(palettePanel.Index)

                    If entry Is Nothing Then
                        Continue For
                    End If
                    If entry.HasName AndAlso _modulesByName.ContainsKey(entry.GetName) Then
                        AddPanelModule(palettePanel, entry, groupPane, _modulesByName(entry.GetName))
                    ElseIf workspaceCache IsNot Nothing AndAlso workspaceCache.ContainsKey(entry.GetSlot()) Then
                        AddPanelModule(palettePanel, entry, groupPane, workspaceCache(entry.GetSlot()))
                    Else
                        AddPanelModule(palettePanel, entry, groupPane, Nothing)
                    End If


                End If
            Next panel
        End If
    End Sub
#End Region
End Class
End Namespace
