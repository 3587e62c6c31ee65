' Declares two delegate types nested in ModuleMenuBuilder, for ribbon command actions and ribbon
' tab clicks, each taking the builder as sender.
Namespace App.Ribbon
    Partial Friend Class ModuleMenuBuilder

        Friend Delegate Sub RibbonActionHandler(sender As ModuleMenuBuilder, e As RibbonCommandArgs)

        Friend Delegate Sub RibbonTabClickHandler(sender As ModuleMenuBuilder, e As Belritro.simplebim.Developer.Desktop.Frame.RibbonTabClickEventArgs)

    End Class
End Namespace
