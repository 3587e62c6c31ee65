' Registers palette modules with the broker and shows them in its docked canvas. RegisterModule is
' the entry point: it advances a broker that is restoring or reloading, releases any earlier async
' binding, then calls AddModule and ShowModule. AddModule sets up the panes on first use, makes
' the new module the default and active one by writing its Guid to the canvas control's Tag,
' records it by Guid and raises the added events. ApplyLayout pushes a configurable module's
' settings into the workspace canvas layout.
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



        ''' <summary>
        ''' Scans the name-keyed map in order and returns the first name whose module has the given
        ''' Guid; on a miss, key is left as it was passed in.
        ''' </summary>
        Private Function TryFindModuleKey(ByVal moduleId As Guid, ByRef key As String) As Boolean
            For Each pair As KeyValuePair(Of String, IPaletteModule) In Me._modulesByName
                If pair.Value.Guid = moduleId Then
                    key = pair.Key
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' The active module's Guid is kept in the canvas control's Tag, so it reads as Guid.Empty
        ''' until a value has been set.
        ''' </summary>
        Private Property ActiveModuleId As Guid
            Get
                If Me.CanvasControl.Tag Is Nothing Then
                    Return Guid.Empty
                End If
                Return CType(Me.CanvasControl.Tag, Guid)
            End Get
            Set(ByVal value As Guid)
                Me.CanvasControl.Tag = value
            End Set
        End Property


        Private Sub RegisterModule(ByVal paletteModule As IPaletteModule, ByVal showModule As Boolean)
            ' A broker that is restoring or reloading is moved to its next state before a new
            ' module is taken in.
            If Me.Status = DockState.BrokerStatus.Restoring Or Me.Status = DockState.BrokerStatus.Reloading Then
                Me.AdvancePaletteState()
            End If

            ' Only one async binding is held at a time, so the previous one is released before it
            ' may be replaced.
            If Me._anchor IsNot Nothing Then
                Me.ReleaseBinding(Me._anchor)
            End If

            ' Async modules are bound to the cached options pane and always shown, whatever
            ' showModule says.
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

            ' Readiness is read before anything changes, so the panes are set up and IsReady
            ' raised only when the broker was not yet ready.
            wasReady = Me._isReady
            If Not wasReady Then
                Me.InitializePanes()
            End If

            CType(Me._cachedPane, Palettes.ModuleOptions).Text = paletteModule.Name
            CType(Me._cachedPane, Palettes.ModuleOptions).Refresh()
            ' The module just added becomes both the default and the active module.
            Me._defaultId = paletteModule.Guid
            Me.ActiveModuleId = Me._defaultId
            Me.CanvasControl.Text = paletteModule.Name
            Me.CanvasControl.Refresh()

            If applyLayoutNow Then
                Me.ApplyLayout(paletteModule)
            End If

            Me._modulesById.Add(paletteModule.Guid, paletteModule)

            If Not wasReady Then
                Me.IsReady = True
            End If

            ' The status line shows a localized prefix followed by the module name.
            Me.ShowStatus(ResourceStrings.StringTable.GetString(39066) & paletteModule.Name)

            ' Each handler is copied to a local first, so the null check and the call use the same
            ' delegate.
            addedHandler = Me.ModuleAddedEvent
            If addedHandler IsNot Nothing Then
                addedHandler.Invoke(Me, New PaletteModuleEventArgs(PaletteActivationState.Added, paletteModule))
            End If

            paletteAddedHandler = Me.PaletteAddedEvent
            If paletteAddedHandler IsNot Nothing Then
                paletteAddedHandler.Invoke(Me, New PaletteEventArgs(paletteModule.Guid, paletteModule.InstanceGuid))
            End If
        End Sub



        Private Sub ApplyLayout(ByVal paletteModule As IPaletteModule)
            Dim complexLayout As ComplexWorkspaceLayout
            Dim simpleLayout As SimpleWorkspaceLayout
            Dim configurable As Belritro.simplebim.Developer.Core.IWithModuleConfiguration

            ' Modules without their own configuration leave the layout untouched.
            If TypeOf paletteModule Is Belritro.simplebim.Developer.Core.IWithModuleConfiguration Then
                configurable = CType(paletteModule, Belritro.simplebim.Developer.Core.IWithModuleConfiguration)

                ' Any layout that is not simple is treated as complex, and only its first canvas
                ' panel receives the override.
                If TypeOf Me.GetWorkspaceModule().Layout Is SimpleWorkspaceLayout Then
                    simpleLayout = CType(Me.GetWorkspaceModule().Layout, SimpleWorkspaceLayout)
                    simpleLayout.CanvasConfiguration.Override(configurable.Configuration)
                Else
                    complexLayout = CType(Me.GetWorkspaceModule().Layout, ComplexWorkspaceLayout)
                    complexLayout.CanvasPanels(0).CanvasConfiguration.Override(configurable.Configuration)
                End If
            End If
        End Sub



    End Class
End Namespace
