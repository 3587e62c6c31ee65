' Contract for finding palette module instances, either all of them or those of one module Guid,
' or one instance by its Guid, with events for added and removed palettes.
Imports System.Collections.ObjectModel

Public Interface IPaletteInstanceBroker

    Function GetPaletteInstances() As ReadOnlyCollection(Of IPaletteModule)
    Function GetPaletteInstances(moduleGuid As Guid) As ReadOnlyCollection(Of IPaletteModule)
    Function GetPaletteInstance(instanceGuid As Guid) As IPaletteModule

    Event PaletteAdded(sender As IPaletteInstanceBroker, e As PaletteEventArgs)
    Event PaletteRemoved(sender As IPaletteInstanceBroker, e As PaletteEventArgs)


End Interface
