' Hosts palette and workspace modules in an UltraDockManager docked on a frame form. The
' constructor wires dock-manager and form events, creates empty lookup tables and a pane list,
' reads the startup canvas Guid from the frame configuration, attaches the ribbon helper, sets the
' status to Uninitialized and disables docking. A single status field drives behaviour:
' IsRunningState reports whether one of the transitional statuses is set, and LoadWorkspace
' branches on the status to clear and rebuild panes, restore a layout or do no pane work before
' recording the new workspace module. Callers must therefore set the status before calling
' LoadWorkspace.
Imports Infragistics.Win.UltraWinDock

Namespace PaletteDocking

  Partial Friend Class PaletteInstanceBroker
    Implements Belritro.simplebim.Developer.Desktop.IPaletteInstanceBroker

    Private Const EmptyCanvasModuleName As String = "EMPTY_CANVAS"
    Private Const DefaultCanvasWidth As Integer = 400

#Region "Internal fields"

    ''' <summary>
    ''' Read and written only through GetState and SetState, and consulted by LoadWorkspace to
    ''' choose what happens to the panes.
    ''' </summary>
    Private _currentState As DockState.BrokerStatus
    ''' <summary>
    ''' Kept as Object and cast to IWorkspaceModule by GetWorkspaceModule, so it must only ever hold
    ''' such a module or Nothing.
    ''' </summary>
    Private _workspaceModule As Object
    Private _layoutPanels As List(Of PaletteHost.PaletteBinding)
    ''' <summary>
    ''' Two-level lookup, first by Guid and then by Integer key, created empty in the constructor.
    ''' </summary>
    Private _moduleTable As Dictionary(Of Guid, Dictionary(Of Integer, Belritro.simplebim.Developer.Desktop.IPaletteModule))
    Private _modulesByName As Dictionary(Of String, Belritro.simplebim.Developer.Desktop.IPaletteModule)
    Private _cachedCanvas As Object

#Region "Docking"

    Private WithEvents _parentForm As Belritro.simplebim.Developer.Desktop.Frame.DockFrame
    Private _initialOffsetX As Integer
    Private _activeCount As Integer
    Private _isReady As Boolean
    Private _isBusy As Boolean

    Private WithEvents _ultraDockManager As UltraDockManager
    Private WithEvents _canvasControlPane As DockableControlPane

    Private _activePane As Object
    Private _leftAreaPane As Object
    Private _dockableGroupSide As Object
    Private _dockCache As Object
    Private _dockableGroupFloat As Object
    Private _anchorPane As Object
    Private _dockableGroupTop As Object
    Private _bottomAreaPane As Object
    Private _rightAreaPane As Object
    Private _centerAreaPane As Object
    Private _isDirty As Boolean
    Private _cachedPane As Object
    Private _savedWidth As Integer
    Private _savedHeight As Integer

#End Region

    Private _canvasId As Guid
    Private _anchor As Object
    Private _modulesById As Dictionary(Of Guid, Belritro.simplebim.Developer.Desktop.IPaletteModule)
    Private _defaultId As Guid
    Private _activeInstances As List(Of PaletteHost.PaletteBinding)
    Private _anchorControl As App.RibbonState.LateBoundHelpers
    ''' <summary>
    ''' Shared, so one counter serves every broker instance rather than each having its own.
    ''' </summary>
    Private Shared _instanceCount As Integer
    Private _marker As Object
    Private _bookmark As Object

#End Region

#Region "Events"

    Friend Event ModuleAdded As ModuleAddedHandler
    Friend Event ModuleRemoved As ModuleRemovedHandler
    Friend Event WorkspaceChanged As PaneRole
    Friend Event PaneDocked As PaneDockedHandler
    Friend Event PaneFloated As PaneFloatedHandler
    Friend Event DockChanging As DockChangingHandler
    Friend Event StateChanged As PaletteLoadContext
    Friend Event ControlPaneActivated As ControlPaneActivatedHandler
    Friend Event Closed As ClosedHandler

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Fields are filled in a fixed order; the event handlers are attached before the tables exist,
    ''' so a handler fired during construction could see Nothing collections.
    ''' </summary>
    Friend Sub New(parentForm As Belritro.simplebim.Developer.Desktop.Frame.DockFrame, dockManager As UltraDockManager, ribbonHelpers As App.RibbonState.LateBoundHelpers)

      ' Store references for later use
      _parentForm = parentForm

      _ultraDockManager = dockManager
      AddHandler _ultraDockManager.PaneActivate, AddressOf Me.OnPaneCreated
      AddHandler _ultraDockManager.AfterPaneButtonClick, AddressOf Me.OnPaneButtonClicked
      AddHandler _parentForm.Resize, AddressOf Me.OnFormResize

      _modulesById = New Dictionary(Of Guid, Belritro.simplebim.Developer.Desktop.IPaletteModule)()

      _defaultId = Guid.Empty

      ' The canvas Guid comes from the frame configuration, while the default id starts as
      ' Guid.Empty.
      _canvasId = _parentForm.Configuration.StartupCanvasGuid

      _layoutPanels = New List(Of PaletteHost.PaletteBinding)()

      _anchorControl = ribbonHelpers
      ' Attach receives this broker, so the helper may call back into it before construction
      ' finishes.
      _anchorControl.Attach(Me)

      SetState(DockState.BrokerStatus.Uninitialized)

      _moduleTable = New Dictionary(Of Guid, Dictionary(Of Integer, Belritro.simplebim.Developer.Desktop.IPaletteModule))()

      _modulesByName = New Dictionary(Of String, Belritro.simplebim.Developer.Desktop.IPaletteModule)()

      ' Docking stays off until LoadWorkspace reaches a perspective status and restores a layout.
      SetDockingEnabled(False)

    End Sub

#End Region

#Region "State"

    Friend Function GetWorkspaceModule() As Belritro.simplebim.Developer.Desktop.Workspace.IWorkspaceModule
      Return DirectCast(_workspaceModule, Belritro.simplebim.Developer.Desktop.Workspace.IWorkspaceModule)
    End Function

    Friend Function GetState() As DockState.BrokerStatus
      Return _currentState
    End Function

    Friend Sub SetState(value As DockState.BrokerStatus)
      _currentState = value
    End Sub

    ''' <summary>
    ''' Or does not short-circuit, so GetState is called for all eight comparisons. AddingModule
    ''' gives True, while LoadingWorkspace or Uninitialized give False because they are not listed.
    ''' </summary>
    Friend Function IsRunningState() As Boolean
      If GetState() = DockState.BrokerStatus.Initializing Or
         GetState() = DockState.BrokerStatus.RemovingModule Or
         GetState() = DockState.BrokerStatus.AddingModule Or
         GetState() = DockState.BrokerStatus.ActivatingModule Or
         GetState() = DockState.BrokerStatus.ShowingEmptyCanvas Or
         GetState() = DockState.BrokerStatus.SavingLayout Or
         GetState() = DockState.BrokerStatus.RestoringLayout Or
         GetState() = DockState.BrokerStatus.ResumingPerspective Then
        Return True
      End If
      Return False
    End Function

#End Region

#Region "Public methods"

    Friend Function LoadWorkspace(moduleId As Guid, configuration As Belritro.simplebim.Developer.Core.ModuleConfiguration) As Boolean

      Dim newWorkspaceModule As Belritro.simplebim.Developer.Desktop.Workspace.IWorkspaceModule

      ' Paired with TraceEnd in the Finally block, so every exit path, including the early Return
      ' False, closes the trace.
      TraceStart(String.Format(ResourceStrings.StringTable.GetString(35566), moduleId))

      Try
        RaiseEvent BeforeOpeningWorkspace(Me, New Belritro.simplebim.Developer.Desktop.Workspace.BeforeOpeningWorkspaceEventArgs(moduleId, configuration))
        newWorkspaceModule = _parentForm.ModuleLoader.GetWorkspace(moduleId)

        ' With no module found, a warning is logged and False returned without touching the
        ' status, panes or current module.
        If newWorkspaceModule Is Nothing Then

          LogWarning(ResourceStrings.StringTable.GetString(35616))

          Return False

        Else

          TraceInfo(String.Format(ResourceStrings.StringTable.GetString(35728), newWorkspaceModule.Name))

          ' Configuration is optional; a module that cannot take it only produces an error log,
          ' and loading continues with its own settings.
          If Not configuration Is Nothing Then
            If Not TypeOf newWorkspaceModule Is Belritro.simplebim.Developer.Core.IWithModuleConfiguration Then
              LogError(String.Format(ResourceStrings.StringTable.GetString(35774), newWorkspaceModule.Name))
            Else
              DirectCast(newWorkspaceModule, Belritro.simplebim.Developer.Core.IWithModuleConfiguration).Configuration.Override(configuration)
            End If
          End If

          TraceInfo(ResourceStrings.StringTable.GetString(35926))

          ' Raised before any pane is cleared, so handlers still see the previous layout.
          RaiseEvent DockChanging(Me, New Belritro.simplebim.Developer.Desktop.Workspace.WorkspaceOpeningInternalEventArgs(newWorkspaceModule))

          Select Case GetState()
            Case DockState.BrokerStatus.LoadingWorkspace

              Call ClearPanes()

              Call CreatePanes(newWorkspaceModule)

              ' The ribbon is refreshed only when the helper was enabled and has just been turned
              ' off.
              If _anchorControl.IsEnabled Then
                _anchorControl.SetEnabledState(False)
                Call _parentForm.UpdateRibbon()
              End If

              SetPanesVisible(True)

            ' Suspended and inactive statuses do no pane work, yet the new module is still
            ' recorded below.
            Case DockState.BrokerStatus.WorkspaceSuspended

            Case DockState.BrokerStatus.ReloadingWorkspace

              Call ClearPanes()

              Call RecreatePanes(newWorkspaceModule)

              If _anchorControl.IsEnabled Then
                _anchorControl.SetEnabledState(False)
                Call _parentForm.UpdateRibbon()
              End If

              SetPanesVisible(True)

            Case DockState.BrokerStatus.WorkspaceInactive

            ' Both perspective statuses restore the saved layout, passing False, and then switch
            ' docking on.
            Case DockState.BrokerStatus.SwitchingPerspective,
               DockState.BrokerStatus.ResumingPerspective

              RestoreLayout(False)

              SetDockingEnabled(True)

            ' Any status not listed, such as Uninitialized as left by the constructor, throws
            ' here; the Catch below turns that into a logged failure.
            Case Else
              Throw New Exception(String.Format(ResourceStrings.StringTable.GetString(35980), GetState()))

          End Select

          ' Reached only when the Select completed without an exception, so the stored module
          ' changes only on success.
          SetWorkspaceModule(newWorkspaceModule)

          Return True

        End If

      Catch ex As Exception

        ' There is no Return in this block, so after logging the function ends and returns the
        ' Boolean default, False.
        LogException(ResourceStrings.StringTable.GetString(36140), ex)

      Finally

        TraceEnd()

      End Try

    End Function

#End Region

  End Class

End Namespace
