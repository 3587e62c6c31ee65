' Keeps the palette's 3D viewport in step with model-view events. The 3D and 2D transformation
' handlers follow the same path: they take the actor from each event, hand the whole batch with
' the 3D engine to the bucket manager, and then refresh the engine once. A single 2D change event
' is wrapped in a one-element list so that it takes the same batch path. isReadyForEvents combines
' the palette's state flags into one yes-or-no check on whether events may be handled.
Imports Belritro.Simplebim.Developer.Core
Imports JalroNia.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Infragistics.Win.UltraWinStatusBar
Imports Belritro.Simplebim.Developer.Core.DataCube.Primitives

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements Ribbon.IWithRibbonTab, Core.IWithModuleConfiguration


#Region "Properties"

    Private _3DBucketManager As BucketManager

    'indicates if the view activation is in progress and should not meddle with
    Private _activationInProgress As Boolean

    ''' <summary>
    ''' Set while a project reload is in progress; while it is True, isReadyForEvents returns False.
    ''' </summary>
    Private _reloadingProjectChain As Boolean
    Private _activatingModelViewChain As Boolean
    Private _updatingClassificationChain As Boolean
#End Region

#Region "Update Viewport"


    ''' <summary>
    ''' actors are replaced by their newly transformed versions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub handleActor3DTransformationChange(ByVal eventArgs As List(Of Actor3DTransformationChangedEventArgs))

        ' Gathers the actors from all events so that they are updated in one bucket-manager call.
        ' An empty event list still leads to the update and refresh calls, just with no actors.
        Dim actorBases As New List(Of ActorBase)

        For Each Actor3DTransformationChangedEventArgs As Actor3DTransformationChangedEventArgs In eventArgs
            actorBases.Add(Actor3DTransformationChangedEventArgs.Actor)
        Next

        ' The update happens before the refresh so the redraw shows the new transformations, and a
        ' batch of N events costs one redraw rather than N.
        Me.bucketManager.UpdateActorsTransformation(Me._engine3D, actorBases)
        Me.Engine3D.refresh()


    End Sub



    Private Sub _actor2DTransformationChanged(ByVal a As DataModel.Model, ByVal e As Actor2DTransformationChangedEventArgs)
        ' Wraps the single event in a one-element list so that one change and many changes go
        ' through the same code.
        Me.handle2DTransfChangeInternal(New List(Of Actor2DTransformationChangedEventArgs) From {e})
    End Sub

    ''' <summary>
    ''' actors are replaced by their newly transformed versions
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub handle2DTransfChangeInternal(ByVal eventArgs As List(Of Actor2DTransformationChangedEventArgs))

        ' Same gathering as in the 3D handler: each event gives one actor, in event order.
        Dim actorBases As New List(Of ActorBase)

        For Each Actor2DTransformationChangedEventArgs As Actor2DTransformationChangedEventArgs In eventArgs
            actorBases.Add(Actor2DTransformationChangedEventArgs.Actor)
        Next

        ' The 2D actors are handed to the same bucket manager and 3D engine as the 3D actors.
        Me.bucketManager.UpdateActorsTransformation(Me._engine3D, actorBases)
        Me.Engine3D.refresh()


    End Sub



    ''' <summary>
    ''' Checks whether the palette may react to events
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function isReadyForEvents() As Boolean
        ' Any one of the five conditions blocks events. For example, a control that is not
        ' disposed but is still being activated returns False.
        If Me._inPaletteCache OrElse Me.IsDisposed OrElse Me._unloaded OrElse Me._reloadingProjectChain OrElse Me._activationInProgress Then
            Return False
        End If

        Return True
    End Function




    ''' <summary>
    ''' only if 3dViews have changed place to which we render
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _layerChanged(ByVal a As SingleModelPlayer, ByVal e As EventArgs)
        Me.isReadyForEvents()
    End Sub





    Private Sub _layerVisibilityChanged(ByVal a As SingleModelPlayer, ByVal e As EventArgs)
        Me.isReadyForEvents()
    End Sub

    Private Sub _modelViewActivating(ByVal a As SingleModelPlayer, ByVal e As ModelViewActivateEventArgs)
        Me.isReadyForEvents()
    End Sub










#End Region

End Class
End Namespace
