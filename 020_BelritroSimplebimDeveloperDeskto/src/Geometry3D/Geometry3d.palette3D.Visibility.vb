Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits UserControl

        ''' <summary>
        ''' Every visibility and transformation change in this class goes through this manager,
        ''' which is handed _engine3D on each call.
        ''' </summary>
        Private _visibilityManager As BucketManager

#Region "Transformation matrix"




        ''' <summary>
        ''' Set transformation matrix to the actors
        ''' </summary>
        ''' <param name="actors">Actors</param>
        ''' <param name="transformationMatrix">New transformation matrix for the actors</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub SetTransformationMatrix(ByVal actors As List(Of DataCube.ReferenceGeometry.ActorBase), ByVal transformationMatrix As Matrix4, ByVal render As Boolean)
            If (Not ((transformationMatrix) Is Nothing)) Then
                bucketManager.UpdateActorsTransformation(_engine3D, actors, transformationMatrix)
                If render Then Engine3D.refresh()
            End If
        End Sub

        ''' <summary>
        ''' Set transformation matrix to the 3D actor singleton in 3D scene
        ''' </summary>
        ''' <param name="actorKeys">Child 3D actors of the singleton</param>
        ''' <param name="transformationMatrix">New transformation matrix for the actor singleton</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub SetTransformationMatrix(ByVal actorKeys As IEnumerable(Of Integer), ByVal transformationMatrix As Matrix4, ByVal render As Boolean)
            If (Not ((transformationMatrix) Is Nothing)) Then
                ' Keys are gathered into one list so the manager is called once for all of them.
                Dim actors As List(Of DataCube.ReferenceGeometry.ActorBase) = New List(Of DataCube.ReferenceGeometry.ActorBase)
                For Each actorKey In actorKeys
                    Dim actor3D As DataCube.ReferenceGeometry.Actor3D = Nothing
                    Dim actor2D As DataCube.ReferenceGeometry.Actor2D = Nothing
                    ' A key is looked up among 3D actors first, and the 2D collection is tried
                    ' only if it is absent there. A key present in both moves just the 3D actor,
                    ' and keys found in neither are skipped.
                    If _modelView.Model.ReferenceGeometry3D.Actors.TryGetActor(actorKey, actor3D) = True Then
                        actors.Add(actor3D)
                    ElseIf _modelView.Model.ReferenceGeometry2D.Actors.TryGetActor(actorKey, actor2D) = True Then
                        actors.Add(actor2D)
                    End If
                Next
                ' May receive an empty list when no key resolved to an actor.
                bucketManager.UpdateActorsTransformation(_engine3D, actors, transformationMatrix)
                If render Then Engine3D.refresh()
            End If
        End Sub

        ''' <summary>
        ''' Set transformation matrix to the 3D actor in 3D viewport
        ''' </summary>
        ''' <param name="actorKey">Actor key</param>
        ''' <param name="transformationMatrix">New transformation matrix for the actor</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub SetTransformationMatrix(ByVal actorKey As Integer, ByVal transformationMatrix As Matrix4, ByVal render As Boolean)
            If (Not ((transformationMatrix) Is Nothing)) Then

                ' Get the target actor
                Dim actor3D As DataCube.ReferenceGeometry.Actor3D = Nothing
                Dim actor2D As DataCube.ReferenceGeometry.Actor2D = Nothing
                Dim actors As List(Of DataCube.ReferenceGeometry.ActorBase) = New List(Of DataCube.ReferenceGeometry.ActorBase)
                ' The Actors collections must be the concrete Actor3DCollection and
                ' Actor2DCollection types, otherwise DirectCast throws InvalidCastException.
                If _modelView.Model.ReferenceGeometry3D.Actors.TryGetActor(actorKey, actor3D) = True Then
                    actors.Add(actor3D)
                ElseIf _modelView.Model.ReferenceGeometry2D.Actors.TryGetActor(actorKey, actor2D) = True Then
                    actors.Add(actor2D)
                End If
                ' Called even when the key matched no actor, in which case the list is empty.
                bucketManager.UpdateActorsTransformation(_engine3D, actors, transformationMatrix)
                If render Then Engine3D.refresh()
            End If
        End Sub

#End Region

#Region "Visibility"


        ''' <summary>
        ''' Get visible objects
        ''' </summary>
        ''' <param name="viewport">2D/3D viewport ID</param>
        ''' <param name="rows">Visible rows</param>
        ''' <returns>True if the visibillity set is available in the scene</returns>
        Public Function TryGetVisibleObjects(ByVal viewport As Integer, ByRef rows As RowViewCollection) As Boolean

            ' Get the bucket
            Dim visibilitySet As Bucket3D = Nothing
            ' Returns False when the viewport has no bucket or its bucket shows no objects. The rows
            ' argument is then left as the caller passed it.
            If bucketManager.TryGetBucket(viewport, visibilitySet) = True AndAlso visibilitySet.HasVisibleObjects() Then
                rows = _modelView.GetActorMotherRows(visibilitySet.Visible)
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Get selected object
        ''' </summary>
        ''' <param name="viewport">2D/3D viewport ID</param>
        ''' <param name="rows">Selected rows</param>
        ''' <returns>True if the visibillity set is available in the scene</returns>
        Public Function TryGetSelectedObjects(ByVal viewport As Integer, ByRef rows As RowViewCollection) As Boolean

            ' Get the bucket
            Dim visibilitySet As Bucket3D = Nothing
            If bucketManager.TryGetBucket(viewport, visibilitySet) = True Then
                ' A bucket that exists but holds no selection gives False.
                If Not visibilitySet.HasSelectedObjects() Then Return False
                rows = _modelView.GetActorMotherRows(visibilitySet.Selected)
                Return True
            End If

            ' Selection not found
            Return False

        End Function


        ''' <summary>
        ''' Show object
        ''' </summary>
        ''' <param name="rows">Rows</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub ShowObjects(ByVal rows As RowViewCollection, ByVal render As Boolean)

            ' Set visibility
            bucketManager.Show(_engine3D, rows)

            ' Render
            If render Then Engine3D.refresh()
        End Sub

        ''' <summary>
        ''' Isolate object
        ''' </summary>
        ''' <param name="rows">Rows</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub IsolateObjects(ByVal rows As RowViewCollection, ByVal render As Boolean)

            ' Set visibility
            bucketManager.Isolate(_engine3D, rows)

            ' Render
            Engine3D.refresh()
        End Sub

        ''' <summary>
        ''' Hide all objects
        ''' </summary>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub HideAllObjects(ByVal render As Boolean)

            ' Set visibility
            bucketManager.HideAll(_engine3D)

            ' Render
            If render Then Engine3D.refresh()
        End Sub




#End Region

    End Class

End Namespace
