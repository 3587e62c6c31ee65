''' <summary>Extension for communicating changes of modules to application frame.</summary>
Public Interface IPaletteModuleEvents

    ''' <summary>Handler called whenever a module changes caption.</summary>
    Event CaptionChanged(sender As IPaletteModule, e As PaletteCaptionChangedEventArgs)

End Interface
