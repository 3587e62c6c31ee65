' Palette module contracts: a palette is an IModule and IModelPlayerRelated, with an instance
' Guid, a Windows Forms UserControl, and Load and Unload. The async variant reports through Loaded
' and adds Canceled, and the event interfaces announce caption and info changes.
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core
Imports System.Windows.Forms

Public Interface IPaletteModule
    Inherits IModule, IModelPlayerRelated

    ReadOnly Property InstanceGuid As Guid
    ReadOnly Property UserControl As UserControl
    Sub [Load]()
    Sub Unload()

End Interface

Public Interface IPaletteModuleAsync
    Inherits IPaletteModule

    Event Loaded(sender As IPaletteModuleAsync, e As PaletteLoadedAsyncEventArgs)

    Sub Canceled()

End Interface

Public Interface IPaletteModuleEvents
    Event CaptionChanged(sender As IPaletteModule, e As PaletteCaptionChangedEventArgs)

End Interface

Public Interface IPaletteModuleEvents2
    Inherits IPaletteModuleEvents

    Event InfoChanged(sender As IPaletteModule, e As PaletteInfoChangedEventArgs)

End Interface
