Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports Infragistics.Win.UltraWinDock

Namespace PaletteDocking

    ' The broker members its pieces call and no piece declares (another broker version held them):
    ' written from their callers over the broker's own fields, the dock manager the frame hands in
    ' and the frame's module loader. The canvas pane is the one BuildDockLayout creates
    ' (_canvasControlPane hosting the _cachedPane options control).
    Partial Friend Class PaletteInstanceBroker

        ''' <summary>Raised when a workspace is asked for, before its module is looked up.</summary>
        Friend Event BeforeOpeningWorkspace(sender As PaletteInstanceBroker, e As BeforeOpeningWorkspaceEventArgs)

        ''' <summary>Open once a workspace module has loaded, closed before.</summary>
        Friend ReadOnly Property WorkspaceStatus As WorkspaceStatus
            Get
                Return If(_workspaceModule Is Nothing, WorkspaceStatus.WorkspaceClosed, WorkspaceStatus.WorkspaceOpen)
            End Get
        End Property

        Friend Property Status As DockState.BrokerStatus
            Get
                Return GetState()
            End Get
            Set(value As DockState.BrokerStatus)
                SetState(value)
            End Set
        End Property

        Private Property IsReady As Boolean
            Get
                Return _isReady
            End Get
            Set(value As Boolean)
                _isReady = value
            End Set
        End Property

        ''' <summary>The control the canvas palette is shown in (its Tag holds the active module id).</summary>
        Private ReadOnly Property CanvasControl As Palettes.ModuleOptions
            Get
                Return CType(_cachedPane, Palettes.ModuleOptions)
            End Get
        End Property

        Private ReadOnly Property ContentPanel As Palettes.ModuleOptions
            Get
                Return Me.CanvasControl
            End Get
        End Property

        ''' <summary>The dock areas and the canvas pane, built once.</summary>
        Private Sub InitializePanes()
            BuildDockLayout(True)
        End Sub

        Private Sub PrepareFrame()
            InitializePanes()
        End Sub

        Private Sub UpdateDockLayout()
            _parentForm.PerformLayout()
        End Sub

        Private Sub UpdatePaneLayout()
            _parentForm.PerformLayout()
        End Sub

        Private Sub RefreshHost()
            _parentForm.Refresh()
        End Sub

        Private Sub SetDockingEnabled(value As Boolean)
            For Each pane As DockableControlPane In _ultraDockManager.ControlPanes
                pane.Settings.AllowFloating = If(value, Infragistics.Win.DefaultableBoolean.True, Infragistics.Win.DefaultableBoolean.False)
            Next
        End Sub

        Private Sub SetPanesVisible(value As Boolean)
            For Each pane As DockableControlPane In _ultraDockManager.ControlPanes
                If value Then pane.Show() Else pane.Close()
            Next
        End Sub

        Private Sub SetLayoutVisible(value As Boolean)
            SetPanesVisible(value)
        End Sub

        Private Function IsPaneVisible(id As Guid) As Boolean
            For Each pane As DockableControlPane In _ultraDockManager.ControlPanes
                If id.Equals(pane.Tag) Then Return pane.IsVisible
            Next
            Return False
        End Function

        ''' <summary>
        ''' Shows a palette in its options control: the control hosts the module's UserControl and
        ''' loads it (an asynchronous module keeps the wait cursor until it reports).
        ''' </summary>
        Private Sub ShowModule(paletteModule As IPaletteModule, options As Object, show As Boolean)
            Dim host As Palettes.ModuleOptions = CType(options, Palettes.ModuleOptions)
            host.Begin(paletteModule)
            If TypeOf paletteModule Is IPaletteModuleAsync Then
                host.BeginAsync()
            ElseIf show Then
                host.Activate()
            End If
            host.Load()
            If Not TypeOf paletteModule Is IPaletteModuleAsync Then
                host.Complete()
            End If
        End Sub

        Private Sub ReleaseBinding(binding As Object)
            CType(binding, PaletteHost.PaletteBinding).PaletteModule.Unload()
        End Sub

        ''' <summary>Unloads every palette the broker holds and closes their panes.</summary>
        Private Sub ReleaseModules()
            For Each paletteModule As IPaletteModule In _modulesById.Values
                paletteModule.Unload()
            Next
            _modulesById.Clear()
        End Sub

        Private Sub SetModulesActive(value As Boolean)
            For Each paletteModule As IPaletteModule In _modulesById.Values
                If paletteModule.UserControl IsNot Nothing Then paletteModule.UserControl.Enabled = value
            Next
        End Sub

        Private Sub RestoreModules()
            SetModulesActive(True)
        End Sub

        Private Sub ClosePalettePane(pane As DockableControlPane, unload As Boolean, remove As Boolean)
            Dim id As Guid
            pane.Close()
            If TypeOf pane.Tag Is Guid Then
                id = CType(pane.Tag, Guid)
                If _modulesById.ContainsKey(id) Then
                    If unload Then _modulesById(id).Unload()
                    If remove Then _modulesById.Remove(id)
                End If
            End If
        End Sub

        ''' <summary>Closes the side palette panes of the previous workspace (the canvas pane stays).</summary>
        Private Sub ClearPanes()
            For Each pane As DockableControlPane In New List(Of DockableControlPane)(_ultraDockManager.ControlPanes.Cast(Of DockableControlPane)())
                If pane IsNot _canvasControlPane Then ClosePalettePane(pane, True, True)
            Next
        End Sub

        ''' <summary>
        ''' The workspace's canvas palette goes into the canvas pane; each palette of its areas gets
        ''' a pane of its own in the side group.
        ''' </summary>
        Private Sub CreatePanes(workspace As IWorkspaceModule)
            Dim canvasGuid As Guid
            Dim paletteModule As IPaletteModule

            InitializePanes()
            If TypeOf workspace.Layout Is SimpleWorkspaceLayout Then
                canvasGuid = CType(workspace.Layout, SimpleWorkspaceLayout).CanvasGuid
            ElseIf CType(workspace.Layout, ComplexWorkspaceLayout).CanvasPanels.Count > 0 Then
                canvasGuid = CType(workspace.Layout, ComplexWorkspaceLayout).CanvasPanels(0).CanvasGuid
            End If
            If _parentForm.ModuleLoader.PaletteExists(canvasGuid) AndAlso Not _modulesById.ContainsKey(canvasGuid) Then
                RegisterModule(_parentForm.ModuleLoader.GetPalette(canvasGuid, _parentForm.ModelPlayer), True)
            End If

            For Each panel As WorkspacePalettePanel In workspace.Layout.AreaPanels
                If _parentForm.ModuleLoader.PaletteExists(panel.PaletteGuid) Then
                    paletteModule = _parentForm.ModuleLoader.GetPalette(panel.PaletteGuid, _parentForm.ModelPlayer)
                    AddSidePane(paletteModule)
                End If
            Next
        End Sub

        Private Sub RecreatePanes(workspace As IWorkspaceModule)
            CreatePanes(workspace)
        End Sub

        Private Sub AddSidePane(paletteModule As IPaletteModule)
            Dim options As New Palettes.ModuleOptions(paletteModule.Name, True)
            Dim pane As DockableControlPane
            ShowModule(paletteModule, options, True)
            pane = _ultraDockManager.ControlPanes.Add(paletteModule.InstanceGuid.ToString(), options, paletteModule.Name)
            pane.Tag = paletteModule.InstanceGuid
            CType(_dockableGroupSide, DockableGroupPane).Panes.Add(pane)
            _modulesById(paletteModule.InstanceGuid) = paletteModule
        End Sub

        Private Sub RestoreLayout(fromCache As Boolean)
            SetPanesVisible(True)
            UpdateDockLayout()
        End Sub

        Private Sub SetWorkspaceModule(workspace As IWorkspaceModule)
            _workspaceModule = workspace
        End Sub

        Private Sub ShowStatus(text As String)
            Trace.WriteLine(text)
        End Sub

        Private Sub WriteLogMessage(text As String)
            Trace.WriteLine(text)
        End Sub

        Private Sub TraceStart(text As String)
            Trace.WriteLine(text)
            Trace.Indent()
        End Sub

        Private Sub TraceInfo(text As String)
            Trace.WriteLine(text)
        End Sub

        Private Sub TraceEnd()
            Trace.Unindent()
        End Sub

        Private Sub LogWarning(text As String)
            Trace.TraceWarning(text)
        End Sub

        Private Sub LogError(text As String)
            Trace.TraceError(text)
        End Sub

        Private Sub LogException(text As String, ex As Exception)
            Trace.TraceError(text & ": " & ex.Message)
        End Sub

    End Class

End Namespace
