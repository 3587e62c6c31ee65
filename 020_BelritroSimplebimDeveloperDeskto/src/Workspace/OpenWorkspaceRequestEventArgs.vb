' Carries a request to open a workspace: its GUID and an optional module configuration, both fixed
' at construction. Handlers check HasModuleConfiguration before using Configuration.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core

Namespace Workspace
    Public Class OpenWorkspaceRequestEventArgs : Inherits EventArgs

#Region " Construction "

        Public Sub New _
        ( guid As Guid,
          configuration As ModuleConfiguration)

            MyBase.New
            WorkspaceGuid_ = guid
            mConfiguration = configuration
        End Sub

#End Region

#Region " Properties "

        Private ReadOnly WorkspaceGuid_ _
        As Guid

        Public ReadOnly Property WorkspaceGuid _
        As Guid

            Get
                Return WorkspaceGuid_
            End Get
        End Property

        Public ReadOnly Property HasModuleConfiguration _
        As Boolean

            Get
                ' True only when a configuration was passed to the constructor; otherwise
                ' Configuration returns Nothing.
                Return mConfiguration IsNot Nothing
            End Get
        End Property

        Private ReadOnly mConfiguration _
        As ModuleConfiguration

        Public ReadOnly Property Configuration _
        As ModuleConfiguration

            Get
                Return mConfiguration
            End Get
        End Property

#End Region

    End Class

End Namespace
