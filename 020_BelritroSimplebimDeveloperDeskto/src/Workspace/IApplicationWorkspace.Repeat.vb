' Declares the contract an application workspace exposes: paired before-and-after events for
' opening, closing and canceling, activation and deactivation events for canvases and palettes,
' and read-only properties for its open state, name, description, identifier and configuration.
Namespace Workspace
  Public Interface IApplicationWorkspace

#Region " Events "

    ''' <summary>
    ''' Only the opening event carries its own argument type; every other lifecycle event passes
    ''' plain EventArgs.
    ''' </summary>
    Event WorkspaceOpening(ByVal sender As IApplicationWorkspace, ByVal e As WorkspaceOpeningEventArgs)
    Event WorkspaceOpened(ByVal sender As IApplicationWorkspace, ByVal e As EventArgs)

    Event WorkspaceClosing(ByVal sender As IApplicationWorkspace, ByVal e As EventArgs)
    Event WorkspaceClosed(ByVal sender As IApplicationWorkspace, ByVal e As EventArgs)

    Event WorkspaceCanceling(ByVal sender As IApplicationWorkspace, ByVal e As EventArgs)
    Event WorkspaceCanceled(ByVal sender As IApplicationWorkspace, ByVal e As EventArgs)

    ''' <summary>
    ''' Canvas events reuse the PaletteEventArgs type that the palette events below also take.
    ''' </summary>
    Event CanvasActivated(ByVal sender As IApplicationWorkspace, ByVal e As PaletteEventArgs)
    Event CanvasDeactivated(ByVal sender As IApplicationWorkspace, ByVal e As PaletteEventArgs)
  
    Event PaletteActivated(ByVal sender As IApplicationWorkspace, ByVal e As PaletteEventArgs)
    Event PaletteDeactivated(ByVal sender As IApplicationWorkspace, ByVal e As PaletteEventArgs)

#End Region

#Region " Interface Implementation "

    ReadOnly Property WorkspaceIsOpen() As Boolean
    ReadOnly Property WorkspaceName As String
    ReadOnly Property WorkspaceDescription As String
    ReadOnly Property WorkspaceGuid As Guid
    ReadOnly Property WorkspaceHasConfiguration As Boolean
    ReadOnly Property WorkspaceConfiguration As Developer.Core.ReadOnlyModuleConfiguration

#End Region

  End Interface
End Namespace
