' Creates docking panes for palette modules and runs their loading, either synchronously or
' asynchronously. AddModuleEntry builds one pane per entry, gives it a title, sets its docking
' rights from the lock option and registers the module by its instance GUID. LoadPaletteModule
' drives the operation's Begin/Load/Complete sequence. For asynchronous modules it instead
' subscribes OnPaletteModuleLoaded, which finishes the operation later. OnPaletteModuleLoaded and
' RemoveInstance share the pending-binding state in _anchor, _layoutPanels and _activeInstances,
' and either one can end the opening phase by setting Status to Opened and raising
' StateChangedEvent.
Imports Belritro.simplebim.Developer.Desktop
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports ModuleWorkspace
Imports PaletteHost

Namespace PaletteDocking
Partial Friend Class PaletteInstanceBroker
    Implements IPaletteInstanceBroker








    Private _loadContext As Object

#Region " Private Functions "

    ''' <summary>
    ''' Creates the dockable control pane of the specified module entry and registers its palette module.
    ''' </summary>
    Private Sub AddModuleEntry(ByVal entry As ModuleEntry,
                               ByVal isInstance As Boolean)
        Dim paneSettingsLocked As PaneSettings, paneSettingsOpen As PaneSettings

        ' The options control is created first because the pane is built around it and then takes
        ' it as its Control.
        entry.SetOptions(Me.CreatePaletteControl(entry.GetPaletteModule()))

        ' Creates a dockable control pane.
        entry.SetDockPane(Me._ultraDockManager.ControlPanes.Add(entry.GetInstanceGuid().ToString(), entry.GetOptions(), entry.GetName()))
        ' Panes start out non-closable. OnPaletteModuleLoaded enables closing only after a
        ' successful asynchronous load.
        entry.GetDockPane().Settings.AllowClose = DefaultableBoolean.False
        entry.GetDockPane().Control = entry.GetOptions()
        ' OnPaletteModuleLoaded finds this pane again by comparing Tag.ToString() with the
        ' module's instance GUID string.
        entry.GetDockPane().Tag = entry.GetInstanceGuid()

        If isInstance Then
            ' The title uses the counter before it is incremented, so successive instance panes
            ' get consecutive numbers.
            entry.GetDockPane().Text = String.Format(ResourceStrings.StringTable.GetString(39364), _instanceCount)
            _instanceCount += 1
        Else
            ' Non-instance panes are titled by their slot rather than by a counter.
            entry.GetDockPane().Text = String.Format(ResourceStrings.StringTable.GetString(39378), entry.GetSlot())
        End If

        ' When locked, every docking side and floating are disabled. When unlocked, edge docking
        ' and floating are allowed. Both branches keep tab docking, the double-click action and
        ' the grab handle off.
        If Me.Host.Options.PalettesLocked Then

            paneSettingsLocked = entry.GetDockPane().Settings
            paneSettingsLocked.AllowDockLeft = DefaultableBoolean.False
            paneSettingsLocked.AllowDockRight = DefaultableBoolean.False
            paneSettingsLocked.AllowDockTop = DefaultableBoolean.False
            paneSettingsLocked.AllowDockBottom = DefaultableBoolean.False
            paneSettingsLocked.AllowDockAsTab = DefaultableBoolean.False
            paneSettingsLocked.AllowFloating = DefaultableBoolean.False
            paneSettingsLocked.DoubleClickAction = PaneDoubleClickAction.None
            paneSettingsLocked.CaptionGrabHandleStyle = CaptionGrabHandleStyle.None
            paneSettingsLocked = Nothing

        Else

            paneSettingsOpen = entry.GetDockPane().Settings
            paneSettingsOpen.AllowDockLeft = DefaultableBoolean.True
            paneSettingsOpen.AllowDockRight = DefaultableBoolean.True
            paneSettingsOpen.AllowDockTop = DefaultableBoolean.True
            paneSettingsOpen.AllowDockBottom = DefaultableBoolean.True
            paneSettingsOpen.AllowDockAsTab = DefaultableBoolean.False
            paneSettingsOpen.AllowFloating = DefaultableBoolean.True
            paneSettingsOpen.DoubleClickAction = PaneDoubleClickAction.None
            paneSettingsOpen.CaptionGrabHandleStyle = CaptionGrabHandleStyle.None
            paneSettingsOpen = Nothing

        End If

        ' The module is registered under the same instance GUID that is used as the pane key and
        ' the Tag.
        Me._modulesById.Add(entry.GetInstanceGuid(), CType(entry.GetPaletteModule(), IPaletteModule))
    End Sub


    ''' <summary>
    ''' Loads the specified palette module.
    ''' </summary>
    Private Sub LoadPaletteModule(ByVal paletteModule As IPaletteModule,
                                  ByVal paletteOperation As Palettes.ModuleOptions,
                                  ByVal paletteModulePaletteParent As Boolean)
        Dim cursorCurrent As Cursor

        ' The current cursor is saved so the Finally block can restore it whether or not loading
        ' throws.
        cursorCurrent = Cursor.Current

        Try
            Cursor.Current = Cursors.WaitCursor

            Dim paletteModuleAsync As IPaletteModuleAsync
            ' The host's suspension flag is captured before loading and written back once the
            ' chosen branch has returned.
            Dim isSuspended As Boolean = Me.Host.IsSuspended

            paletteOperation.Begin(paletteModule)

            ' Asynchronous modules get no Complete call here. The Loaded handler is attached
            ' before Load so that OnPaletteModuleLoaded can settle the operation when the module
            ' reports its result.
            If TypeOf paletteModule Is IPaletteModuleAsync Then ' Handles asynchronous module loading.
                paletteOperation.BeginAsync()
                paletteModuleAsync = CType(paletteModule, IPaletteModuleAsync) ' Casts the palette module to 'IPaletteModuleAsync'.
                AddHandler paletteModuleAsync.Loaded, AddressOf Me.OnPaletteModuleLoaded
                paletteOperation.Load()
            ElseIf paletteModulePaletteParent Then
                ' Modules flagged as palette parents are activated before loading. Otherwise the
                ' sequence matches the plain branch.
                paletteOperation.Activate()
                paletteOperation.Load()
                paletteOperation.Complete()
            Else
                paletteOperation.Load()
                paletteOperation.Complete()
            End If

            Me.Host.IsSuspended = isSuspended

        Catch exception As Exception
            ' Any exception from the steps above is routed to Fail, with the module name appended
            ' to the message text.
            paletteOperation.Fail(ResourceStrings.StringTable.GetString(39392) & paletteModule.Name, exception)
        Finally
            Cursor.Current = cursorCurrent
        End Try
    End Sub


    ''' <summary>
    ''' Invoked when an asynchronous palette module has been loaded.
    ''' </summary>
    Private Sub OnPaletteModuleLoaded(ByVal paletteModule As IPaletteModuleAsync,
                                      ByVal e As PaletteLoadedAsyncEventArgs)
        Dim found As Boolean
        Dim binding As PaletteBinding
        Dim item As PaletteBinding
        Dim loadContext As PaletteLoadContext

        binding = Nothing

        ' During opening, progress is reported. At any other time a status message is shown
        ' instead.
        If Me.Status = DockState.BrokerStatus.Opening Then
            Me.ShowProgress(String.Format(ResourceStrings.StringTable.GetString(39446), paletteModule.Name))
        Else
            Me.ShowStatus(String.Format(ResourceStrings.StringTable.GetString(39516), paletteModule.Name))
        End If

        ' The anchor binding is checked first, and a match clears it so it is not resolved twice.
        If Me._anchor IsNot Nothing AndAlso CType(Me._anchor, PaletteBinding).PaletteModule.InstanceGuid = paletteModule.InstanceGuid Then
            found = True
            binding = CType(Me._anchor, PaletteBinding)
            Me._anchor = Nothing
        End If

        ' Layout panels are searched only while the broker is opening. Once a binding has been
        ' found, Remove is called with it on the list.
        If Me.Status = DockState.BrokerStatus.Opening Then
            For Each item In Me._layoutPanels
                If item.PaletteModule.InstanceGuid = paletteModule.InstanceGuid Then
                    found = True
                    binding = item
                    Exit For
                End If
            Next

            If found Then
                Me._layoutPanels.Remove(binding)
            End If
        End If

        ' Emptied lists are reset to Nothing, so Nothing means no active instances are pending.
        If Me._activeInstances IsNot Nothing Then
            For Each item In Me._activeInstances
                If item.PaletteModule.InstanceGuid = paletteModule.InstanceGuid Then
                    found = True
                    binding = item
                    Exit For
                End If
            Next

            If found Then
                Me._activeInstances.Remove(binding)

                If Me._activeInstances.Count = 0 Then
                    Me._activeInstances = Nothing
                End If
            End If
        End If

        If found Then

            ' Result 1 completes the operation, 0 cancels it and -1 fails it with the event's
            ' message and inner exception. Any other value settles nothing.
            Select Case CInt(e.Result)
                Case 1
                    binding.Options.Complete()

                    ' Closing is enabled only for non-mandatory modules while palettes are
                    ' unlocked. All panes are scanned, and the pane is matched through its Tag.
                    If Not Me.IsModuleMandatory(binding.PaletteModule.InstanceGuid) And Not Me.Host.Options.PalettesLocked Then
                        For Each pane As DockableControlPane In Me._ultraDockManager.ControlPanes
                            If pane.Tag.ToString() = binding.PaletteModule.InstanceGuid.ToString() Then
                                pane.Settings.AllowClose = DefaultableBoolean.True
                            End If
                        Next
                    End If

                Case 0
                    binding.Options.Cancel()

                Case -1
                    binding.Options.Fail(e.Message, e.InnerException)
            End Select

            ' The handler is detached only when a pending binding was matched.
            RemoveHandler paletteModule.Loaded, AddressOf Me.OnPaletteModuleLoaded
        End If

        If Me.Status = DockState.BrokerStatus.Opening Then
            ' The last layout panel to resolve ends the opening phase: Status becomes Opened and
            ' the workspace-opened event is raised.
            If Me._layoutPanels.Count = 0 Then
                Me._layoutPanels = Nothing
                Me.Status = DockState.BrokerStatus.Opened

                ' The event delegate is copied to a local first, so the null check and the Invoke
                ' use the same value.
                loadContext = Me.StateChangedEvent

                If loadContext IsNot Nothing Then
                    loadContext.Invoke(Me, New Frame.WorkspaceOpenedEventArgs(CType(Me._workspaceModule, Workspace.IWorkspaceModule)))
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Removes the specified palette binding from the pending palettes.
    ''' </summary>
    Private Sub RemoveInstance(ByVal binding As PaletteBinding)
        Dim found As Boolean
        Dim item As PaletteBinding

        ' The handler is detached first, so a later Loaded from this module will not be processed
        ' for the removed binding.
        RemoveHandler binding.PaletteModule.Loaded, AddressOf Me.OnPaletteModuleLoaded

        ' The search order is anchor, then layout panels, then active instances. It stops at the
        ' first match, and the module is unloaded at that match.
        If Me._anchor IsNot Nothing AndAlso CType(Me._anchor, PaletteBinding).PaletteModule.InstanceGuid = binding.PaletteModule.InstanceGuid Then
            binding.PaletteModule.Unload()
            Me._anchor = Nothing
            found = True
        End If

        If Not found AndAlso Me._layoutPanels IsNot Nothing Then
            item = Nothing

            For Each item In Me._layoutPanels
                If item.PaletteModule.InstanceGuid = binding.PaletteModule.InstanceGuid Then
                    binding.PaletteModule.Unload()
                    found = True
                    Exit For
                End If
            Next

            ' Removing the last layout panel while the broker is opening completes the open
            ' exactly as OnPaletteModuleLoaded does.
            If found Then
                Me._layoutPanels.Remove(item)

                If Me._layoutPanels.Count = 0 Then
                    Me._layoutPanels = Nothing

                    If Me.Status = DockState.BrokerStatus.Opening Then
                        Me.Status = DockState.BrokerStatus.Opened

                        Dim loadContext As PaletteLoadContext = Me.StateChangedEvent

                        If loadContext IsNot Nothing Then
                            loadContext.Invoke(Me, New Frame.WorkspaceOpenedEventArgs(CType(Me._workspaceModule, Workspace.IWorkspaceModule)))
                        End If
                    End If
                End If
            End If
        End If

        ' Active instances are checked only if no earlier match was found, and the list is set to
        ' Nothing when it empties.
        If Not found AndAlso Me._activeInstances IsNot Nothing Then
            item = Nothing

            For Each item In Me._activeInstances
                If item.PaletteModule.InstanceGuid = binding.PaletteModule.InstanceGuid Then
                    binding.PaletteModule.Unload()
                    found = True
                    Exit For
                End If
            Next

            If found Then
                Me._activeInstances.Remove(item)

                If Me._activeInstances.Count = 0 Then
                    Me._activeInstances = Nothing
                End If
            End If
        End If
    End Sub
#End Region


End Class
End Namespace
