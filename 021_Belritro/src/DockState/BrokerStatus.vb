Namespace DockState
''' <summary>
''' The palette broker's state (PaletteInstanceBroker.GetState/SetState): its life cycle, the module,
''' layout and workspace steps it is in, and None before any. Written from its callers (the broker and
''' the frame); the first commit does not hold it.
''' </summary>
Friend Enum BrokerStatus
    None
    Uninitialized
    Initializing
    Starting
    Started
    StartFailed
    Stopping
    Stopped
    Resetting
    Reset
    Restoring
    Restored
    Opening
    Opened
    Reloading
    Closing
    Closed
    Faulted
    Modified
    Working
    AddingModule
    RemovingModule
    ActivatingModule
    ShowingEmptyCanvas
    BuildingLayout
    LayoutReady
    SavingLayout
    RestoringLayout
    ResumingPerspective
    SwitchingPerspective
    LoadingWorkspace
    ReloadingWorkspace
    WorkspaceSuspended
    WorkspaceInactive
End Enum
End Namespace
