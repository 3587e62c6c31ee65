Imports Belritro.simplebim.Developer.Desktop
Imports Belritro.simplebim.Developer.Desktop.Workspace
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports ModuleWorkspace
Imports PaletteEvents
Imports PaletteHost

Namespace PaletteDocking
    Partial Friend Class PaletteInstanceBroker
        Implements IPaletteInstanceBroker

        Private _workspace
        Private _moduleAdded

        Private Sub ApplyAreaSize(ByVal areaPane As DockAreaPane, ByVal location As WorkspaceAreaLocation, ByVal extents As WorkspaceComponentExtents)
            Dim paneWidth As Integer
            Dim paneHeight As Integer

            Select Case location

                Case WorkspaceAreaLocation.OuterLeft, WorkspaceAreaLocation.OuterRight
                    ' Width is a percentage of the main window, e.g. width 1200 and RelativeSize
                    ' 25 give 300, then clamped to the limits.
                    paneWidth = CInt(Me.MainForm.Width * (extents.RelativeSize / 100))

                    ' The minimum is applied before the maximum, so if the minimum exceeds the
                    ' maximum the maximum wins.
                    If extents.HasMinimumSize Then
                        If extents.MinimumSize > paneWidth Then
                            paneWidth = extents.MinimumSize
                        End If
                    End If
                    If extents.HasMaximumSize Then
                        If extents.MaximumSize < paneWidth Then
                            paneWidth = extents.MaximumSize
                        End If
                    End If
                    ' Only the width changes here; the pane keeps its current height.
                    areaPane.Size = New Drawing.Size(paneWidth, areaPane.Size.Height)
                Case WorkspaceAreaLocation.OuterTop
                    ' The anchor control's height is subtracted first, e.g. window 900, anchor 100
                    ' and RelativeSize 20 give 160. _anchorControl must hold a Control or the cast
                    ' throws.
                    paneHeight = CInt((Me.MainForm.Height - CType(Me._anchorControl, System.Windows.Forms.Control).Height) * (extents.RelativeSize / 100))

                    If extents.HasMinimumSize Then
                        If extents.MinimumSize > paneHeight Then
                            paneHeight = extents.MinimumSize
                        End If
                    End If
                    If extents.HasMaximumSize Then
                        If extents.MaximumSize < paneHeight Then
                            paneHeight = extents.MaximumSize
                        End If
                    End If
                    areaPane.Size = New Drawing.Size(areaPane.Size.Width, paneHeight)
            End Select

            ' Runs for every location, including ones that change no size.
            Me.StoreCanvasSize()
        End Sub

        Private Sub ApplyDockSettings(ByVal entry As ModuleEntry)
            If Not entry.IsFloating Then

                ' Close is allowed only when palettes are unlocked and the name differs from that
                ' string. Floating entries keep their settings. And evaluates both sides.
                If Not Me.MainForm.Options.LockPalettes And entry.GetName() <> ResourceStrings.StringTable.GetString(38996) Then
                    entry.Pane.Settings.AllowClose = DefaultableBoolean.True
                    Me.MainForm.Refresh()
                End If

                If entry.GetName() = ResourceStrings.StringTable.GetString(39020) Then
                    entry.Pane.Settings.AllowFloating = DefaultableBoolean.False
                End If

                If entry.GetName() = ResourceStrings.StringTable.GetString(39040) Then
                    entry.Pane.Settings.AllowPin = DefaultableBoolean.False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Linear search returning the first name whose module has this Guid; key is left untouched
        ''' when nothing matches.
        ''' </summary>
        Private Function TryFindModuleKey(ByVal moduleId As Guid, ByRef key As String) As Boolean
            For Each pair As KeyValuePair(Of String, IPaletteModule) In Me._modulesByName
                If pair.Value.ModuleGuid = moduleId Then
                    key = pair.Key
                    Return True
                End If
            Next
            Return False
        End Function

        Private Property ActiveModuleId As Guid
            Get
                ' An empty Tag means no active module and reads as Guid.Empty; any other non-Guid
                ' Tag makes the cast throw.
                If Me.CanvasControl.Tag Is Nothing Then
                    Return Guid.Empty
                End If
                Return CType(Me.CanvasControl.Tag, Guid)
            End Get
            Set(ByVal value As Guid)
                Me.CanvasControl.Tag = value
            End Set
        End Property

        Private Function IsActiveModule(ByVal moduleId As Guid) As Boolean
            Return Me.ActiveModuleId.Equals(moduleId)
        End Function

        Private Sub RegisterModule(ByVal paletteModule As IPaletteModule, ByVal showModule As Boolean)
            ' While restoring or reloading, the palette state is advanced before a module is
            ' registered.
            If Me.Status = DockState.BrokerStatus.Restoring Or Me.Status = DockState.BrokerStatus.Reloading Then
                Me.AdvancePaletteState()
            End If

            ' Only one binding is kept; the previous one is released before a new module is added.
            If Me._anchor IsNot Nothing Then
                Me.ReleaseBinding(Me._anchor)
            End If

            ' Async modules are always shown, whatever showModule says.
            If TypeOf paletteModule Is IPaletteModuleAsync Then
                Me.AddModule(paletteModule, False)
                Me._anchor = New PaletteBinding(CType(paletteModule, IPaletteModuleAsync), CType(Me._cachedPane, Palettes.ModuleOptions))
                Me.ShowModule(paletteModule, Me._cachedPane, True)
            Else
                Me.AddModule(paletteModule, False)
                Me.ShowModule(paletteModule, Me._cachedPane, showModule)
            End If
        End Sub

        Private Sub AddModule(ByVal paletteModule As IPaletteModule, ByVal applyLayoutNow As Boolean)
            Dim wasReady As Boolean
            Dim addedHandler As ModuleAddedHandler
            Dim paletteAddedHandler As IPaletteInstanceBroker.PaletteAddedEventHandler

            ' Readiness is captured first so panes are initialized only for the first module and
            ' IsReady is set once.
            wasReady = Me._isReady
            If Not wasReady Then
                Me.InitializePanes()
            End If

            CType(Me._cachedPane, Palettes.ModuleOptions).Text = paletteModule.ModuleName
            CType(Me._cachedPane, Palettes.ModuleOptions).Refresh()
            Me._defaultId = paletteModule.ModuleGuid
            ' Each added module becomes both the default and the active module.
            Me.ActiveModuleId = Me._defaultId
            Me.CanvasControl.Text = paletteModule.ModuleName
            Me.CanvasControl.Refresh()

            If applyLayoutNow Then
                Me.ApplyLayout(paletteModule)
            End If

            ' Dictionary.Add throws on a duplicate Guid, and then neither the status text nor the
            ' added events follow.
            Me._modulesById.Add(paletteModule.ModuleGuid, paletteModule)

            If Not wasReady Then
                Me.IsReady = True
            End If

            Me.ShowStatus(ResourceStrings.StringTable.GetString(39066) & paletteModule.ModuleName)

            ' Handlers are copied to locals before the null check and invoked synchronously, the
            ' module event before the palette event.
            addedHandler = Me.ModuleAddedEvent
            If addedHandler IsNot Nothing Then
                addedHandler.Invoke(Me, New PaletteModuleEventArgs(PaletteActivationState.Added, paletteModule))
            End If

            paletteAddedHandler = Me.PaletteAddedEvent
            If paletteAddedHandler IsNot Nothing Then
                paletteAddedHandler.Invoke(Me, New PaletteEventArgs(paletteModule.DisplayName, paletteModule.ModuleGuid))
            End If
        End Sub

        Private Sub StoreCanvasSize()
            If Me.CanvasControl IsNot Nothing Then
                Me._savedWidth = Me.CanvasControl.Size.Width
                Me._savedHeight = Me.CanvasControl.Size.Height
            End If
        End Sub

        Private Sub SaveDockPosition()
            Me._initialOffsetX = Me.MainForm.Width
            Me._activeCount = Me.MainForm.Height
        End Sub

        Private Sub ApplyLayout(ByVal paletteModule As IPaletteModule)
            Dim complexLayout As ComplexWorkspaceLayout
            Dim simpleLayout As SimpleWorkspaceLayout
            Dim configurable As Belritro.simplebim.Developer.Core.IWithModuleConfiguration

            If TypeOf paletteModule Is Belritro.simplebim.Developer.Core.IWithModuleConfiguration Then
                configurable = CType(paletteModule, Belritro.simplebim.Developer.Core.IWithModuleConfiguration)

                ' Any layout that is not simple is treated as complex, and only its first canvas
                ' panel receives the configuration.
                If TypeOf Me._workspace.Layout Is SimpleWorkspaceLayout Then
                    simpleLayout = CType(Me._workspace.Layout, SimpleWorkspaceLayout)
                    simpleLayout.Canvas.SetModuleConfiguration(configurable.ModuleConfig)
                Else
                    complexLayout = CType(Me._workspace.Layout, ComplexWorkspaceLayout)
                    complexLayout.CanvasPanels(0).Canvas.SetModuleConfiguration(configurable.ModuleConfig)
                End If
            End If
        End Sub

        Private Function CreateModulePane(ByVal paletteModule As IPaletteModule) As Palettes.ModuleOptions
            Dim options As Palettes.ModuleOptions

            options = New Palettes.ModuleOptions(CStr(paletteModule.ModuleName), True)
            options.Dock = System.Windows.Forms.DockStyle.Fill
            options.Refresh()
            Return options
        End Function

        Private Sub AddPanelModule(ByVal panel As WorkspacePalettePanel, ByVal entry As ModuleEntry, ByVal groupPane As DockableGroupPane, ByVal paletteModule As IPaletteModule)
            Me.AddModuleToArea(panel.WorkspaceArea, panel.PanelSymbolizer, entry, groupPane, paletteModule)
        End Sub

        Private Sub AddCanvasModule(ByVal panel As WorkspaceCanvasPanel, ByVal entry As ModuleEntry, ByVal groupPane As DockableGroupPane, ByVal paletteModule As IPaletteModule)
            ' Canvas panels have no symbolizer, so Nothing is passed.
            Me.AddModuleToArea(panel.WorkspaceArea, Nothing, entry, groupPane, paletteModule)
        End Sub
    End Class
End Namespace
