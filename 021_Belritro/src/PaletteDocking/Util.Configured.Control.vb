' Drives a palette broker through startup and builds its docking layout with the Infragistics dock
' manager. AdvancePaletteState first does what the current broker status requires, then tries to
' load the configured startup canvas through TryLoadPaletteModule and records Started or
' StartFailed. TryLoadPaletteModule asks the form's module loader for a palette and, when one
' comes back, applies its default configuration and registers it. BuildDockLayout creates the dock
' areas and group panes, puts a locked options pane in the center tab group and marks the layout
' ready. The broker status is read through Status and changed here only through SetState, and it
' ties these steps together.
Namespace PaletteDocking
Partial Friend Class PaletteInstanceBroker
    Implements Belritro.simplebim.Developer.Desktop.IPaletteInstanceBroker

#Region "Fields"

    ''' <summary>
    ''' Typed as Object, so the ChildPaneStyle and Panes calls on it in BuildDockLayout are
    ''' late-bound and resolved at run time.
    ''' </summary>
    Private _dockableGroupBottom As Object

#End Region

    ''' <summary>
    ''' Returns True on every path that does not throw. Whether the startup module loaded shows only
    ''' in the broker status, Started or StartFailed, and not in the return value.
    ''' </summary>
    Friend Function AdvancePaletteState() As Boolean
        PrepareFrame()

        ' Only Started leaves early, so an already started broker has its layout shown again but
        ' its module is not reloaded. Every other listed status gets its own preparation and then
        ' falls through to the load below. For example, Faulted releases the modules and
        ' deactivates them before the load is retried.
        Select Case Status
            Case DockState.BrokerStatus.Started
                SetLayoutVisible(True)
                Return True
            Case DockState.BrokerStatus.Stopped, DockState.BrokerStatus.Reset, DockState.BrokerStatus.LayoutReady
            Case DockState.BrokerStatus.Faulted
                ReleaseModules()
                SetModulesActive(False)
            Case DockState.BrokerStatus.None
                SetModulesActive(False)
            Case DockState.BrokerStatus.Restored
                RestoreModules()
            ' An unlisted status shows the layout and then throws, with the status name added to
            ' the message, so no load is attempted.
            Case Else
                SetLayoutVisible(True)
                Throw New Exception(ResourceStrings.StringTable.GetString(36192) & Status.ToString())
        End Select

        SetLayoutVisible(True)
        SetState(DockState.BrokerStatus.Starting)
        ' Starting is set before the load, so the status reads Starting while the startup canvas
        ' from the form's configuration loads without being activated.
        If TryLoadPaletteModule(_parentForm.Configuration.StartupCanvasGuid, False) Then
            SetState(DockState.BrokerStatus.Started)
        Else
            SetState(DockState.BrokerStatus.StartFailed)
        End If

        Return True
    End Function




    ''' <summary>
    ''' The activate flag is passed unchanged to RegisterModule.
    ''' </summary>
    Friend Function TryLoadPaletteModule(moduleId As System.Guid, activate As Boolean) As Boolean
        Dim paletteModule As Belritro.simplebim.Developer.Desktop.IPaletteModule

        paletteModule = _parentForm.ModuleLoader.GetPalette(moduleId, _parentForm.ModelPlayer)
        ' When the loader returns Nothing, the module is never registered and the caller gets
        ' False.
        If paletteModule Is Nothing Then Return False

        ' The module gets its default configuration before it is registered and shown.
        _parentForm.EnsureDefaultModuleConfiguration(paletteModule)
        RegisterModule(paletteModule, activate)

        Return True
    End Function




    ''' <summary>
    ''' enabled is used only by the ModuleOptions pane constructor.
    ''' </summary>
    Private Sub BuildDockLayout(ByVal enabled As Boolean)
        Dim paneSettings As Infragistics.Win.UltraWinDock.PaneSettings
        Dim groupSettings As Infragistics.Win.UltraWinDock.GroupSettings

        ' LayoutReady is set only at the very end, so a second call after a successful build
        ' writes a trace line and leaves the existing panes alone. A build that throws partway
        ' leaves the status at BuildingLayout, and a later call builds again.
        If Status = DockState.BrokerStatus.LayoutReady Then
            Trace.WriteLine(ResourceStrings.StringTable.GetString(37130))
            Return
        End If

        SetState(DockState.BrokerStatus.BuildingLayout)

        ' Five areas are built. Three dock left, including the center area, one docks right and
        ' one docks top. Each area holds one group pane that uses the area's split style, except
        ' the center group, which is a tab group.
        _leftAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedLeft, ResourceStrings.StringTable.GetString(37270))
        _leftAreaPane.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.VerticalSplit
        _ultraDockManager.DockAreas.Add(_leftAreaPane)
        _dockableGroupSide = New Infragistics.Win.UltraWinDock.DockableGroupPane(ResourceStrings.StringTable.GetString(37302))
        _dockableGroupSide.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.VerticalSplit
        _leftAreaPane.Panes.Add(_dockableGroupSide)

        _dockCache = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedLeft, ResourceStrings.StringTable.GetString(37336))
        _dockCache.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.VerticalSplit
        _ultraDockManager.DockAreas.Add(_dockCache)
        _dockableGroupFloat = New Infragistics.Win.UltraWinDock.DockableGroupPane(ResourceStrings.StringTable.GetString(37358))
        _dockableGroupFloat.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.VerticalSplit
        _dockCache.Panes.Add(_dockableGroupFloat)

        _anchorPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, ResourceStrings.StringTable.GetString(37382))
        _anchorPane.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.VerticalSplit
        _ultraDockManager.DockAreas.Add(_anchorPane)
        _dockableGroupTop = New Infragistics.Win.UltraWinDock.DockableGroupPane(ResourceStrings.StringTable.GetString(37406))
        _dockableGroupTop.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.VerticalSplit
        _anchorPane.Panes.Add(_dockableGroupTop)

        ' This area docks at the top, and unlike the others, it and its group split horizontally.
        _bottomAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedTop, ResourceStrings.StringTable.GetString(37432))
        _bottomAreaPane.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.HorizontalSplit
        _ultraDockManager.DockAreas.Add(_bottomAreaPane)
        _dockableGroupBottom = New Infragistics.Win.UltraWinDock.DockableGroupPane(ResourceStrings.StringTable.GetString(37458))
        _dockableGroupBottom.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.HorizontalSplit
        _bottomAreaPane.Panes.Add(_dockableGroupBottom)

        _centerAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedLeft, ResourceStrings.StringTable.GetString(37486))
        _ultraDockManager.DockAreas.Add(_centerAreaPane)
        _activePane = New Infragistics.Win.UltraWinDock.DockableGroupPane(ResourceStrings.StringTable.GetString(37512))
        ' The center group is a tab group, and _canvasControlPane is added to it with tabs at the top.
        _activePane.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup
        _centerAreaPane.Panes.Add(_activePane)

        _cachedPane = New Palettes.ModuleOptions(ResourceStrings.StringTable.GetString(37540), enabled)

        ' Adding the options control to ControlPanes creates the dock pane that wraps it. That
        ' pane is keyed here and placed in the center group further down.
        _canvasControlPane = _ultraDockManager.ControlPanes.Add(_cachedPane)
        _canvasControlPane.Key = ResourceStrings.StringTable.GetString(37556)
        _cachedPane.Dock = System.Windows.Forms.DockStyle.Fill

        ' These settings fix the options pane in place: it cannot be closed, pinned, floated,
        ' docked as a tab, maximized or minimized, and double-clicking or grabbing its caption
        ' does nothing.
        paneSettings = _canvasControlPane.Settings
        paneSettings.AllowClose = Infragistics.Win.DefaultableBoolean.False
        paneSettings.AllowPin = Infragistics.Win.DefaultableBoolean.False
        paneSettings.AllowFloating = Infragistics.Win.DefaultableBoolean.False
        paneSettings.AllowDockAsTab = Infragistics.Win.DefaultableBoolean.False
        paneSettings.AllowMaximize = Infragistics.Win.DefaultableBoolean.False
        paneSettings.AllowMinimize = Infragistics.Win.DefaultableBoolean.False
        paneSettings.DoubleClickAction = Infragistics.Win.UltraWinDock.PaneDoubleClickAction.None
        paneSettings.CaptionGrabHandleStyle = Infragistics.Win.UltraWinDock.CaptionGrabHandleStyle.None
        ' This only drops the local reference. The settings stay applied to _canvasControlPane.
        paneSettings = Nothing

        groupSettings = _activePane.GroupSettings
        groupSettings.TabLocation = Infragistics.Win.UltraWinDock.Location.Top
        groupSettings = Nothing

        _canvasControlPane.Text = ResourceStrings.StringTable.GetString(37582)
        _activePane.Panes.Add(_canvasControlPane)

        ' Width and height come from _initialOffsetX and _activeCount as they stand when the
        ' layout is built.
        _canvasControlPane.Size = New System.Drawing.Size(_initialOffsetX, _activeCount)

        ' UpdateDockLayout runs only once all areas and the options pane are in place. _isDirty
        ' and LayoutReady are set after it, so the early-return guard applies only after a
        ' complete build.
        UpdateDockLayout()

        _isDirty = True
        SetState(DockState.BrokerStatus.LayoutReady)
    End Sub

End Class
End Namespace
