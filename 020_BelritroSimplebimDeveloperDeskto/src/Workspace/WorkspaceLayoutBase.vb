' Defines the abstract contract for a workspace layout: subclasses must supply index rebuilding
' and a read-only list of area panels.
Namespace Workspace

    Public MustInherit Class WorkspaceLayoutBase

        Public MustOverride Sub ReIndex()

        Public MustOverride ReadOnly Property AreaPanels As Collections.ObjectModel.ReadOnlyCollection(Of WorkspacePalettePanel)

        Protected Sub New()
        End Sub

    End Class

End Namespace
