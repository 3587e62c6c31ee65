' Member of LateBoundHelpers.Support that nothing calls (moved whole; kept out of the build, README).
Imports PaletteDocking

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers

  ''' <summary>
  ''' Both arguments must be of the broker and handler types, or DirectCast throws.
  ''' </summary>
  Friend Shared Sub DetachChangeHandler(broker As Object, handler As Object)
    RemoveHandler DirectCast(broker, PaletteInstanceBroker).PaneFloated, DirectCast(handler, PaletteInstanceBroker.PaneFloatedHandler)
  End Sub

End Class
End Namespace
