Imports System.Reflection

''' <summary>Extension for communicationg asynchronous interfaces between PaletteModule and application frame.</summary>
<ObfuscationAttribute(Feature:="namespace", Exclude:=True, ApplyToMembers:=True)>
Public Interface IPaletteModuleAsync
    Inherits IPaletteModule

    ''' <summary>Handler for describing loading complete</summary>
    Event Loaded(sender As IPaletteModuleAsync, e As PaletteLoadedAsyncEventArgs)

    ''' <summary>Cancel loaded - start unloading</summary>
    Sub Canceled()
End Interface
