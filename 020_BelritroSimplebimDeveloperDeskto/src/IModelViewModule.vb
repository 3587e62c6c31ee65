' Desktop model-view contracts: the first extends the runtime interface of the same name with a
' default workspace Guid and a player setter; the second adds a default workspace configuration.
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core

Public Interface IModelViewModule
    Inherits Runtime.IModelViewModule

    ReadOnly Property DefaultWorkspaceGuid As Guid
    Sub SetPlayer(player As SingleModelPlayer)

End Interface

Public Interface IModelViewModule2
    Inherits IModelViewModule

    ReadOnly Property DefaultWorkspaceConfiguration() As ModuleConfiguration

End Interface
