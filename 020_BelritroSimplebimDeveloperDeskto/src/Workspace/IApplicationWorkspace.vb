' Describes the application workspace through lifecycle events for opening, closing and canceling,
' activation events for canvases and palettes, and read-only state for the current workspace and
' its active palette. Every event passes the workspace itself as sender, so a handler can read
' WorkspaceStatus or ActivePaletteGuid from it without keeping a separate reference.
' ReloadCurrentWorkspace is the only member here that acts on the workspace rather than reporting
' on it.
Imports Belritro.Simplebim.Developer.Core

Namespace Workspace

    Public Interface IApplicationWorkspace

        Event BeforeWorkspaceOpening(sender As IApplicationWorkspace, e As BeforeOpeningWorkspaceEventArgs)

        Event WorkspaceOpening(sender As IApplicationWorkspace, e As WorkspaceOpeningEventArgs)

        Event WorkspaceOpened(sender As IApplicationWorkspace, e As EventArgs)

        Event WorkspaceClosing(sender As IApplicationWorkspace, e As EventArgs)

        Event WorkspaceClosed(sender As IApplicationWorkspace, e As EventArgs)

        Event WorkspaceCanceling(sender As IApplicationWorkspace, e As EventArgs)

        Event WorkspaceCanceled(sender As IApplicationWorkspace, e As EventArgs)

        Event CanvasActivated(sender As IApplicationWorkspace, e As PaletteEventArgs)

        Event CanvasDeactivated(sender As IApplicationWorkspace, e As PaletteEventArgs)

        Event PaletteActivated(sender As IApplicationWorkspace, e As PaletteEventArgs)

        Event PaletteDeactivated(sender As IApplicationWorkspace, e As PaletteEventArgs)

        ''' <summary>
        ''' WorkspaceIsOpen gives a yes/no answer, while WorkspaceStatus reports the finer state
        ''' from the WorkspaceStatus enum.
        ''' </summary>
        ReadOnly Property WorkspaceIsOpen() As Boolean

        ReadOnly Property WorkspaceStatus() As WorkspaceStatus

        ReadOnly Property WorkspaceName() As String

        ReadOnly Property WorkspaceDescription() As String

        ReadOnly Property WorkspaceGuid() As Guid

        ReadOnly Property WorkspaceHasConfiguration() As Boolean

        ReadOnly Property WorkspaceConfiguration() As ReadOnlyModuleConfiguration

        ' The reload and the active palette, as the frame's workspace (part 021) implements them
        Sub ReloadCurrentWorkspace()

        ReadOnly Property HasActivePalette() As Boolean

        ReadOnly Property ActivePaletteGuid() As Guid

        ReadOnly Property ActivePaletteInstanceGuid() As Guid


    End Interface

End Namespace
