' Presents a read-only view of a SingleModelPlayer's active model view. Each property forwards to
' the player on every read, so values follow whichever view the player has active now rather than
' a snapshot taken at construction. Instance identity comes from the live view object, while name,
' description and type identifier come from separate player members. The Has flags either test the
' matching getter for Nothing or forward a separate player flag, so callers can check before using
' the value.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Desktop.Workspace
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Players


Public Class ModelViewInfo
    ''' <summary>
    ''' Only the player reference is kept, which is why every property reflects later changes of the
    ''' active view.
    ''' </summary>
    Friend Sub New(player As SingleModelPlayer)
        m_player = player
    End Sub
    Private m_player As SingleModelPlayer
    Public ReadOnly Property Name As String
        Get
            Return m_player.ActiveModelViewName
        End Get
    End Property
    Public ReadOnly Property Description As String
        Get
            Return m_player.ActiveModelViewDescription
        End Get
    End Property
    Public ReadOnly Property Guid As System.Guid
        Get
            Return m_player.ActiveModelViewTypeId
        End Get
    End Property
    Public ReadOnly Property InstanceGuid As System.Guid
        Get
            ' Unlike Guid, which the player reports directly, this reads through the ModelView
            ' property and so depends on a current view instance.
            Return ModelView.InstanceGuid
        End Get
    End Property
    Public ReadOnly Property ModelView As ModelView
        Get
            Return m_player.ActiveModelViewInstance
        End Get
    End Property

    Public ReadOnly Property DefaultWorkspaceGuid As System.Guid
        Get
            ' Taken from the active module, whereas DefaultWorkspace is asked of the player
            ' itself.
            Return m_player.ActiveModelViewModule.DefaultWorkspaceGuid
        End Get
    End Property
    Public ReadOnly Property DefaultWorkspace As WorkspaceLayoutBase
        Get
            Return m_player.ActiveModelViewWorkspace
        End Get
    End Property
    Public ReadOnly Property HasDefaultWorkspace As Boolean
        Get
            ' Evaluated on each read, so the answer can change when the active view changes.
            Return Not (DefaultWorkspace Is Nothing)
        End Get
    End Property
    Public ReadOnly Property DefaultWorkspaceConfiguration As ModuleConfiguration
        Get
            Return m_player.ActiveModelViewConfiguration
        End Get
    End Property
    Public ReadOnly Property HasDefaultWorkspaceConfiguration As Boolean
        Get
            ' True only when the player currently returns a configuration object.
            Return Not (DefaultWorkspaceConfiguration Is Nothing)
        End Get
    End Property
    Public ReadOnly Property PickSolvers As PickSolverCollection
        Get
            Return m_player.ActiveModelViewPickSolvers
        End Get
    End Property
    Public ReadOnly Property HasRibbonTab As Boolean
        Get
            Return m_player.HasActiveModelViewRibbon
        End Get
    End Property
    Public ReadOnly Property RibbonTab As IWithRibbonTab
        Get
            Return m_player.ActiveModelViewRibbon
        End Get
    End Property
    ''' <summary>
    ''' Reported by its own player member, separately from the single-tab flag above.
    ''' </summary>
    Public ReadOnly Property HasRibbonTabs As Boolean
        Get
            Return m_player.HasActiveModelViewRibbonTabs
        End Get
    End Property
    Public ReadOnly Property RibbonTabs As IWithRibbonTabs
        Get
            Return m_player.ActiveModelViewRibbonTabs
        End Get
    End Property
End Class


End Namespace
