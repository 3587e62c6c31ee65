' The handler types of the broker's events (declared in PaletteInstanceBroker.vb), written from the
' handlers ApplicationWorkspace binds to them and from the arguments the broker passes when it raises them.
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Developer.Desktop.Workspace
Imports PaletteEvents

Namespace PaletteDocking

  Partial Friend Class PaletteInstanceBroker
    Friend Delegate Sub ModuleAddedHandler(sender As PaletteInstanceBroker, e As PaletteModuleEventArgs)
    Friend Delegate Sub ModuleRemovedHandler(sender As PaletteInstanceBroker, e As PaletteModuleEventArgs)
    Friend Delegate Sub PaneRole(sender As PaletteInstanceBroker, e As PaletteModuleEventArgs)
    Friend Delegate Sub PaneDockedHandler(sender As PaletteInstanceBroker, e As EventArgs)
    Friend Delegate Sub PaneFloatedHandler(sender As PaletteInstanceBroker, e As EventArgs)
    Friend Delegate Sub DockChangingHandler(sender As PaletteInstanceBroker, e As WorkspaceOpeningInternalEventArgs)
    Friend Delegate Sub PaletteLoadContext(sender As PaletteInstanceBroker, e As WorkspaceOpenedEventArgs)
    Friend Delegate Sub ControlPaneActivatedHandler(sender As PaletteInstanceBroker, e As EventArgs)
    Friend Delegate Sub ClosedHandler(sender As PaletteInstanceBroker, e As EventArgs)
  End Class

End Namespace
