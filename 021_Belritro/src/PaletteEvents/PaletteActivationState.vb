Namespace PaletteEvents
''' <summary>
''' Where a palette event comes from (PaletteModuleEventArgs.GetSource): a module added to the
''' broker, a pane activated or shown, a palette activated or deactivated, or the canvas.
''' NotLoaded is the state before any palette was selected. Written from its callers (the
''' broker, ApplicationWorkspace, the ribbon state); the first commit does not hold it.
''' </summary>
Friend Enum PaletteActivationState
    NotLoaded = 0
    Added
    PaneActivated
    PaneShown
    Activated
    Deactivated
    Canvas
End Enum
End Namespace
