Imports Belritro.simplebim.Developer.Desktop

Namespace PaletteDocking

    Partial Friend Class PaletteInstanceBroker

        ''' <summary>
        ''' The frame's add-palette command (DockFrame.AddFloatingPalette, no piece declared this
        ''' step): the palette is registered with the broker and shown in its own pane.
        ''' </summary>
        Friend Sub AddFloatingPalette(paletteModule As IPaletteModule)
            Me.RegisterModule(paletteModule, True)
        End Sub

    End Class

End Namespace
