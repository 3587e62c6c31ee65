' Carries the workspace module being opened. The module is set once in the constructor and exposed
' only through a read-only property, so handlers cannot replace it.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Workspace

    Public Class WorkspaceOpeningInternalEventArgs
        Inherits EventArgs

        Private _workspace As IWorkspaceModule

        Public Sub New(workspace As IWorkspaceModule)
            _workspace = workspace
        End Sub

        Public ReadOnly Property Workspace As IWorkspaceModule
            Get
                Return _workspace
            End Get
        End Property

    End Class

End Namespace
