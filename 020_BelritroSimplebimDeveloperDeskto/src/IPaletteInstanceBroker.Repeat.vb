Imports System.Collections.ObjectModel
Imports System.Reflection

''' <summary>Provides access to PaletteModule instances within the application frame.</summary>
<ObfuscationAttribute(Feature:="namespace", Exclude:=True, ApplyToMembers:=True)>
Public Interface IPaletteInstanceBroker

#Region "Get palette instances"

    ''' <summary>Get collection of all palette instances registered in the application.</summary>
    Function GetPaletteInstances() As ReadOnlyCollection(Of IPaletteModule)

    ''' <summary>Get collection of palette instances of a specified module.</summary>
    ''' <param name="moduleGuid">The Guid of the PaletteModule to be serched fo.</param>
    Function GetPaletteInstances(ByVal moduleGuid As Guid) As ReadOnlyCollection(Of IPaletteModule)

    ''' <summary>Get instance of a palette.</summary>
    Function GetPaletteInstance(ByVal instanceGuid As Guid) As IPaletteModule

#End Region ' Get palette instances

#Region "Instance creation"

    ''' <summary>Handler for adding palette to an application frame.</summary>
    Event PaletteAdded(ByVal sender As IPaletteInstanceBroker, ByVal e As PaletteEventArgs)

    ''' <summary>Handler for removing palette to an application frame.</summary>
    Event PaletteRemoved(ByVal sender As IPaletteInstanceBroker, ByVal e As PaletteEventArgs)

#End Region ' Instance creation

End Interface
