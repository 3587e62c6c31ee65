' A Core.IModule that also exposes a workspace layout through Layout.
Namespace Workspace

    Public Interface IWorkspaceModule
        Inherits Core.IModule


        ReadOnly Property Layout() As WorkspaceLayoutBase


    End Interface

End Namespace
