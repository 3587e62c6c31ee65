' LateBoundHelpers.Attach, which the palette broker's constructor calls and no file declares: keeps the
' broker and hooks its events to the handlers of LateBoundHelpers.ItemHandlers/.Support, matched by their arguments and by
' the meaning ApplicationWorkspace gives the same events (DockChanging = workspace opening, StateChanged =
' opened, PaneDocked = closing, PaneFloated = closed, WorkspaceChanged = a palette pane activated or shown).
Imports PaletteDocking

Namespace App.RibbonState
  Partial Friend Class LateBoundHelpers

    Friend Sub Attach(broker As PaletteInstanceBroker)
      SetWorkspaceManager(broker)
      AddHandler broker.ModuleAdded, AddressOf ApplyTabVisibility
      AddHandler broker.WorkspaceChanged, AddressOf ProcessPanelUpdate
      AddHandler broker.ModuleRemoved, AddressOf RemoveTab
      AddHandler broker.DockChanging, AddressOf OnWorkspaceOpening
      AddHandler broker.StateChanged, AddressOf OnWorkspaceOpened
      AddHandler broker.PaneDocked, AddressOf ForwardChange
      AddHandler broker.PaneFloated, AddressOf ClearIdentifier
    End Sub

  End Class
End Namespace
