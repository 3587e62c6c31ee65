Imports System.Reflection
Imports Belritro.simplebim.Developer.Desktop.Players
Imports Belritro.simplebim.Developer.Core

''' <summary>Extension for communicating interfaces between PaletteModule and application frame.</summary>
<ObfuscationAttribute(Feature:="namespace", Exclude:=True, ApplyToMembers:=True)>
Public Interface IPaletteModule
    Inherits IModule

    ''' <summary>
    ''' Get instance guid of the module.
    ''' </summary>
    ReadOnly Property InstanceGuid As Guid

    ''' <summary>
    ''' Gives the palette the SingleModelPlayer it works against; IModelViewModule declares a
    ''' matching SetPlayer, so one method can implement both.
    ''' </summary>
    Sub SetPlayer(ByVal player As SingleModelPlayer)

    ''' <summary>Get user control.</summary>
    ReadOnly Property UserControl As UserControl

    ''' <summary>Handler for loading data.</summary>
    Sub Load()

    ''' <summary>Handler for unloading data.</summary>
    Sub Unload()

End Interface
