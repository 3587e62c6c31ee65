' Declares handler signatures that take a LateBoundHelpers sender with either tab-click or
' tab-context event arguments.
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports RibbonEvents

Namespace App.RibbonState
Partial Friend Class LateBoundHelpers
    Friend Delegate Sub RibbonTabClickHandler(ByVal sender As LateBoundHelpers, ByVal e As RibbonTabClickEventArgs)
    Friend Delegate Sub RibbonCommandHandler(ByVal sender As LateBoundHelpers, ByVal e As RibbonTabContextEventArgs)
End Class
End Namespace
