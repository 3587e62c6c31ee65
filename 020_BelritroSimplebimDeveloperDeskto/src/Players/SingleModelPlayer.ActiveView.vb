Namespace Players

Partial Public Class SingleModelPlayer

    ''' <summary>
    ''' The module of the active model view (Nothing when its module is not a desktop model-view
    ''' module).
    ''' </summary>
    Friend ReadOnly Property ActiveModelViewModule As IModelViewModule
        Get
            Return _activeModelViewModule
        End Get
    End Property

    Private ReadOnly Property ActiveModelViewObject As Core.DataCube.DataModelView.ModelView
        Get
            Return _activeModelView
        End Get
    End Property

    Private Sub SetActiveModel(model As Core.DataCube.DataModel.Model)
        _activeModel = model
    End Sub

    Private Sub SetActiveModelViewModule(moduleView As Core.Runtime.IModelViewModule)
        _activeModelViewModule = TryCast(moduleView, IModelViewModule)
    End Sub

    Private Sub SetActiveModelViewObject(modelView As Core.DataCube.DataModelView.ModelView)
        _activeModelView = modelView
    End Sub

End Class

End Namespace
