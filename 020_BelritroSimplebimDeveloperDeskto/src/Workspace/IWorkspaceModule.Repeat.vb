' An IModule from the core library that also exposes a read-only WorkspaceLayoutBase layout.
Namespace Workspace
  Public Interface IWorkspaceModule
    Inherits Belritro.simplebim.Developer.Core.IModule

#Region " Properties "

    ReadOnly Property Layout() As WorkspaceLayoutBase

#End Region


  End Interface
End Namespace
