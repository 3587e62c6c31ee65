' A workspace area holding palette panels. Panels returns the mPanels list itself, not a copy, so
' callers edit the area's panels directly.
Option Explicit On
Option Strict On


Namespace Workspace
    Public NotInheritable Class SimpleWorkspaceArea : Inherits WorkspaceAreaBase

    #Region " Collections "

        Private mPanels _
        As List (Of WorkspacePalettePanel)

        Public ReadOnly Property Panels _
        As List (Of WorkspacePalettePanel)

            Get
                Return mPanels
            End Get
        End Property

    #End Region

    End Class

End Namespace
