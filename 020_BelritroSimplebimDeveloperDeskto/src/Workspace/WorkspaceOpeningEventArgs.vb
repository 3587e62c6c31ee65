' Carries the Guid that identifies a workspace being opened. The Guid is fixed in the constructor
' and read back through a read-only property.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Workspace

    Public Class WorkspaceOpeningEventArgs
        Inherits EventArgs

        Private _workspaceGuid As Guid

        Public Sub New(workspaceGuid As Guid)
            _workspaceGuid = workspaceGuid
        End Sub

        Public ReadOnly Property WorkspaceGuid As Guid
            Get
                Return _workspaceGuid
            End Get
        End Property

    End Class

End Namespace
