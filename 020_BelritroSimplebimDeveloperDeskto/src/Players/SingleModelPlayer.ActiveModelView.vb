' Activates a model view in the player and exposes read-only facts about whichever view is active.
' ActivateModelView by Guid resolves the module through CubePlayer and hands its model view to the
' overload that does the work. That overload decides whether the underlying model changes and
' switches the model only in that case. It then stores the module and view object and raises a
' before and an after event carrying the same flag. Most other members read the stored module
' without a null check, so a view must have been activated first.
Namespace Players

Partial Public Class SingleModelPlayer

    Private TableViews As Core.DataCube.DataModelView.TableViewCollection

#Region "Active Model View"

    Public Sub ActivateModelView(modelView As Core.DataCube.DataModelView.ModelView)
        ' True when no model is active yet or the keys differ; activating a second view of the
        ' already active model leaves it False.
        Dim different As Boolean

        ' The module is looked up before any state changes, so a failed lookup leaves the active
        ' model untouched.
        Dim moduleView = CubePlayer.GetModelViewModule(modelView.InstanceGuid)

        If ActiveModel IsNot Nothing Then
            different = Not ActiveModel.Key = modelView.Model.Key
        Else
            different = True
        End If

        ' Raised before anything is switched, so handlers still see the previous model and view;
        ' the flag tells them whether the model itself will change.
        RaiseEvent BeforeModelViewActivate(Me, New ModelViewActivateEventArgs(different))

        ' The active model is replaced only on a key change, which spares model-level work when
        ' switching between views of one model.
        If different Then
            SetActiveModel(modelView.Model)
        End If

        ' Module and view object are stored on every call, even when the model is unchanged.
        SetActiveModelViewModule(moduleView)
        SetActiveModelViewObject(modelView)

        ' Reads the view object stored on the line above, so it reports the newly activated
        ' instance.
        Core.Application.ReportDebug("Active model view has been activated: " & ActiveModelViewObject.InstanceGuid.ToString())

        RaiseEvent ModelViewActivated(Me, New ModelViewActivateEventArgs(different))

    End Sub

    Public Sub ActivateModelView(guid As Guid)

        Dim p As Core.Runtime.IModelViewModule
        Dim modelView As Core.DataCube.DataModelView.ModelView

        ' The nested checks avoid dereferencing a missing view; re-activating the current instance
        ' returns early and raises no events.
        If ActiveModelView IsNot Nothing Then
            If ActiveModelView.ModelView IsNot Nothing Then
                If ActiveModelView.InstanceGuid = guid Then
                    Return
                End If
            End If
        End If

        p = CubePlayer.GetModelViewModule(guid)

        ' An unknown Guid is ignored silently, leaving the current view active.
        If p Is Nothing Then Return
        modelView = p.ModelView
        ActivateModelView(modelView)

    End Sub

    Public ReadOnly Property ActiveModelView As ModelViewInfo
        Get
            Return _activeModelViewInfo
        End Get
    End Property

    Friend ReadOnly Property ActiveModelViewModuleId As Guid
        Get
            Return ActiveModelViewModule.Guid
        End Get
    End Property

    Friend ReadOnly Property ActiveModelViewWorkspace As Workspace.WorkspaceLayoutBase
        Get
            ' Yields a layout only when the loader already holds a workspace for the active
            ' module; otherwise Nothing.
            If _moduleLoader.WorkspaceExists(ActiveModelViewModule.Guid) Then
                Return _moduleLoader.GetWorkspace(ActiveModelViewModule.Guid).Layout
            End If
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property ActiveModelViewConfiguration As Core.ModuleConfiguration
        Get
            ' Only modules implementing IModelViewModule2 carry a default workspace configuration;
            ' all others yield Nothing.
            If TypeOf ActiveModelViewModule Is IModelViewModule2 Then
                Return CType(ActiveModelViewModule, IModelViewModule2).DefaultWorkspaceConfiguration
            End If
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property ActiveModelViewPickSolvers As Core.DataCube.Query.PickSolverCollection
        Get
            Return ActiveModelViewModule.ModelView.PickSolvers
        End Get
    End Property

#Region "Ribbon"

    Friend ReadOnly Property HasActiveModelViewRibbon As Boolean
        Get
            ' Runs the full module lookup of ActiveModelViewRibbon on each call.
            Return ActiveModelViewRibbon IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property ActiveModelViewRibbon As Desktop.Ribbon.IWithRibbonTab
        Get
            Dim Module2 As Core.Runtime.IModelViewModule

            ' Resolved afresh from CubePlayer by the active view's instance Guid rather than from
            ' the stored module; Nothing when no module is found or it has no ribbon tab.
            Module2 = CubePlayer.GetModelViewModule(ActiveModelView.InstanceGuid)
            If Module2 Is Nothing Then
                Return Nothing

            End If

            If TypeOf Module2 Is Desktop.Ribbon.IWithRibbonTab Then
                Return CType(Module2, Desktop.Ribbon.IWithRibbonTab)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property HasActiveModelViewRibbonTabs As Boolean
        Get
            Return ActiveModelViewRibbonTabs IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property ActiveModelViewRibbonTabs As Desktop.Ribbon.IWithRibbonTabs
        Get
            Dim Module2 As Core.Runtime.IModelViewModule

            ' Same lookup as ActiveModelViewRibbon, but tested against the plural tabs interface.
            Module2 = CubePlayer.GetModelViewModule(ActiveModelView.InstanceGuid)
            If Module2 Is Nothing Then
                Return Nothing

            End If

            If TypeOf Module2 Is Desktop.Ribbon.IWithRibbonTabs Then
                Return CType(Module2, Desktop.Ribbon.IWithRibbonTabs)
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns the same module Guid as ActiveModelViewModuleId.
    ''' </summary>
    Friend ReadOnly Property ActiveModelViewTypeId As Guid
        Get
            Return ActiveModelViewModule.Guid
        End Get
    End Property

    Friend ReadOnly Property ActiveModelViewName As String
        Get
            Return ActiveModelViewModule.Name
        End Get
    End Property

    Friend ReadOnly Property ActiveModelViewDescription As String
        Get
            Return ActiveModelViewModule.Description
        End Get
    End Property

    Friend ReadOnly Property ActiveModelViewInstance As Core.DataCube.DataModelView.ModelView
        Get
            Return ActiveModelViewObject
        End Get
    End Property

#End Region

#Region "Change Configuration"

    Private Sub OnActiveModelViewModuleBeforeChangeConfiguration(sender As Core.DataCube.DataModelView.ModelView, e As EventArgs)
        RaiseEvent BeforeActiveModelViewConfigurationChange(Me, New EventArgs)
    End Sub

    Private Sub OnActiveModelViewModuleChangeConfiguration(sender As Core.DataCube.DataModelView.ModelView, e As EventArgs)
        RaiseEvent ActiveModelViewConfigurationChanged(Me, New EventArgs)
    End Sub

#End Region

#Region "Reload"

    Private Sub OnActiveModelViewModuleBeforeReload(sender As Core.DataCube.DataModelView.ModelView, e As EventArgs)
        ' The selection is cleared before the event is raised, so reload handlers already see an
        ' empty selection.
        ClearTableViewSelection()
        RaiseEvent BeforeActiveModelViewReload(Me, New EventArgs)
    End Sub

    Private Sub OnActiveModelViewModuleReloaded(sender As Core.DataCube.DataModelView.ModelView, e As Core.DataCube.DataModelView.ModelViewReloadEventArgs)
        RaiseEvent ActiveModelViewReloaded(Me, e)
    End Sub

#End Region

    Private Sub OnActiveModelChanged(sender As Core.DataCube.DataModel.Model, e As EventArgs)

        ' A change of the active model is handled as a selection change.
        OnActiveModelViewSelectionChanged()
    End Sub

#Region "Table View Selection Change"

    ''' <summary>
    ''' The selection of the table views for the current selected model view.
    ''' </summary>
    ''' <returns>Read only collection of table views if available else empty.</returns>
    Public ReadOnly Property TableViewSelection As Core.DataCube.DataModelView.TableViewReadOnlyCollection
        Get
            ' A filtered copy is built on every read: stored selections whose key is not among the
            ' active view's in-scope tables are skipped but stay stored, e.g. stored A and B with
            ' only A in scope yields just A.
            Dim col As New Core.DataCube.DataModelView.TableViewCollection
            For Each tv In _tableViewSelection
                If ActiveModelView.ModelView.InScopeTables.Contains(tv.Key) Then
                    col.Add(tv)
                End If
            Next
            Return New Core.DataCube.DataModelView.TableViewReadOnlyCollection(col.ToList())
        End Get
    End Property

    ''' <summary>
    ''' Set the selection of the table views for the current active model view.
    ''' </summary>
    ''' <param name="item">Table view to add.</param>
    Public Sub SetTableViewSelection(item As Core.DataCube.DataModelView.TableView)
        ' Wraps the single item in a collection and delegates to the collection overload.
        SetTableViewSelection(New Core.DataCube.DataModelView.TableViewCollection(item))
    End Sub

#End Region

End Class

End Namespace
