' Carries a workspace's identity and configuration to handlers before the workspace opens.
' Handlers can set a layout, either as an object or by name. The configuration is exposed only
' through its read-only form.
Imports Belritro.Simplebim.Developer.Core

Namespace Workspace
    ''' <summary>
    ''' Provides data for the BeforeOpeningWorkspace event.
    ''' </summary>
    Public Class BeforeOpeningWorkspaceEventArgs
        Inherits EventArgs

        Private _workspaceGuid As Guid
        Private _configuration As ModuleConfiguration

        Public Sub New(workspaceGuid As Guid)
            Me.New(workspaceGuid, Nothing)
        End Sub

        Public Sub New(workspaceGuid As Guid, configuration As ModuleConfiguration)
            _workspaceGuid = workspaceGuid
            _configuration = configuration

            ' A missing configuration is replaced by a newly constructed one, so
            ' WorkspaceConfiguration never calls AsReadOnly on Nothing.
            If (Me._configuration Is Nothing) Then
                Me._configuration = New ModuleConfiguration()
            End If
        End Sub

        Public ReadOnly Property WorkspaceGuid As Guid
            Get
                Return _workspaceGuid
            End Get
        End Property

        Public ReadOnly Property WorkspaceConfiguration As ReadOnlyModuleConfiguration
            Get
                Return _configuration.AsReadOnly()
            End Get
        End Property

        Public Property WorkspaceLayout As WorkspaceLayoutBase


        ''' <summary>
        ''' Starts as an empty string, not Nothing, so callers can compare it without a null check.
        ''' </summary>
        Public Property WorkspaceLayoutName As String = String.Empty
    End Class
End Namespace
