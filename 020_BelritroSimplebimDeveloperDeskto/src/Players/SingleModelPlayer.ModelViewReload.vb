' Forwards the active model view's model-change notifications as events raised by this player. On
' a completed change, it first refreshes the active model and then raises its own event. The cube
' player reloads the active model view on request. A model view Guid is also kept, but nothing
' shown reads it.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Geometry
Imports Belritro.Simplebim.Developer.Desktop.Players

#End Region

Namespace Players


Partial Public Class SingleModelPlayer

#Region "Private Members - I. level"

    Private _currentModelViewGuid As Guid

#End Region

#Region "Signal to UI"

#End Region

#Region "Public Members - II. level"

    Public Property CurrentModelViewGuid() As Guid
        Get
            Return _currentModelViewGuid
        End Get
        Set(ByVal value As Guid)
            _currentModelViewGuid = value
        End Set
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Invokes the BeforeActiveModelViewModelChange event
    ''' </summary>
    Private Sub ActiveModelView_BeforeModelChange(ByVal mv As ModelView, ByVal e As EventArgs)
        ' The incoming view and arguments are dropped, so listeners get this player as sender and
        ' a fresh EventArgs.
        RaiseEvent BeforeActiveModelViewModelChange(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Invokes the ActiveModelViewModelChanged event
    ''' </summary>
    Private Sub ActiveModelView_ModelChanged(ByVal mv As ModelView, ByVal e As EventArgs)
        ' The active model is set before the event is raised, so ActiveModelViewModelChanged
        ' handlers already see the new model.
        SetActiveModel(Me.ActiveModelView.ModelView.Model)
        RaiseEvent ActiveModelViewModelChanged(Me, New EventArgs())
    End Sub

#End Region

#Region "Exec Methods that fire events"

    ''' <summary>
    ''' Actually a reload flag crossRefresh
    ''' </summary>
    ''' <param name="collectChangeInfo"></param>
    ''' <remarks></remarks>
    Public Sub ReloadActiveModelView(ByVal collectChangeInfo As Boolean, Optional ByVal geometryChanged As Boolean = True)

        ' The reload is keyed by the active view's own Guid, not CurrentModelViewGuid.
        ' geometryChanged is True when callers omit it.
        Me.CubePlayer.ReloadModelView(Me.ActiveModelView.Guid, collectChangeInfo, geometryChanged)
    End Sub

#End Region

End Class

End Namespace
