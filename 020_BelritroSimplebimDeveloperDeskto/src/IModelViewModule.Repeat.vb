Imports System.Reflection
Imports Belritro.simplebim.Developer.Desktop.Players
Imports Belritro.simplebim.Developer.Core

''' <summary>Navigation module attaches to application frame to provide navigation for users.</summary>
<ObfuscationAttribute(Feature:="namespace", Exclude:=True, ApplyToMembers:=True)>
Public Interface IModelViewModule
    Inherits Global.Belritro.simplebim.Developer.Core.Runtime.IModelViewModule


    ''' <summary>Get default workspace module guid.</summary>
    ReadOnly Property DefaultWorkspaceGuid As Guid

    ''' Attaches a Model instance.
    ''' <param name="player">The instance of the player with the model.</param>
    Overloads Sub SetPlayer(ByVal player As SingleModelPlayer)

End Interface

''' <summary>Interface for Modules using the new ModuleConfig approach. The default Workspace (as Guid) and configuration can be described. 
''' (20200407)</summary>
Public Interface IModelViewModule2
    Inherits IModelViewModule
    ''' <summary>
    ''' Implementers still provide DefaultWorkspaceGuid and SetPlayer through IModelViewModule; this
    ''' adds a ModuleConfiguration that describes the default workspace setup alongside the guid.
    ''' </summary>
    ReadOnly Property DefaultWorkspaceConfiguration As ModuleConfiguration
End Interface
