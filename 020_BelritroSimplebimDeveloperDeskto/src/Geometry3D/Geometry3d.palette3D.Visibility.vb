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
        ''' Set transformation matrix to the 3D actor referenced by the rows
        ''' </summary>
        ''' <param name="rows">Rows with 3D reference geometry</param>
        ''' <param name="transformationMatrix">New transformation matrix for the actor referenced by the row</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub SetTransformationMatrix(ByVal rows As RowViewCollection, ByVal transformationMatrix As Matrix4, ByVal render As Boolean)
            ' With a Nothing matrix nothing is changed and no refresh happens, whatever render
            ' says.
            If (Not ((transformationMatrix) Is Nothing)) Then
                For Each rowView In rows
                    Dim actors As List(Of DataCube.ReferenceGeometry.ActorBase) = Nothing
                    ' Rows that resolve to no actors are skipped without notice.
                    If TryGetActors(CType(rowView, DataCube.DataModel.Row), _modelView.Model, actors) = True Then
                        _visibilityManager.UpdateActorsTransformation(_engine3D, actors, transformationMatrix)
                    End If
                Next
                ' Refreshes once after all rows, not per row, and does so even when no row
                ' resolved to an actor.
                If render Then Engine3D.refresh()
            End If
        End Sub

        ''' <summary>
        ''' Set transformation matrix to the 3D actor referenced by row
        ''' </summary>
        ''' <param name="row">Row with 3D reference geometry</param>
        ''' <param name="transformationMatrix">New transformation matrix for the actor referenced by the row</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub SetTransformationMatrix(ByVal row As RowView, ByVal transformationMatrix As Matrix4, ByVal render As Boolean)
            Dim actors As List(Of DataCube.ReferenceGeometry.ActorBase) = Nothing
            ' Unlike the collection overload, the actor lookup runs before the matrix check.
            ' Nothing is refreshed unless the row resolves to actors and the matrix is set.
            If TryGetActors(CType(row, DataCube.DataModel.Row), _modelView.Model, actors) = True Then
                If (Not ((transformationMatrix) Is Nothing)) Then
                    _visibilityManager.UpdateActorsTransformation(_engine3D, actors, transformationMatrix)
                    If render Then Engine3D.refresh()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Set transformation matrix to the 3D actor
        ''' </summary>
        ''' <param name="actor">3D actor</param>
        ''' <param name="transformationMatrix">New transformation matrix for the actor</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub SetTransformationMatrix(ByVal actor As DataCube.ReferenceGeometry.ActorBase, ByVal transformationMatrix As Matrix4, ByVal render As Boolean)
            ' Only the matrix is checked here. A Nothing matrix leaves the actor and the view
            ' untouched.
            If (transformationMatrix Is Nothing) Then Return
            _visibilityManager.UpdateActorTransformation(_engine3D, actor, transformationMatrix)
            If render Then Engine3D.refresh()
        End Sub

        ''' <summary>
        ''' Set transformation matrix to the actors
        ''' </summary>
        ''' <param name="actors">Actors</param>
        ''' <param name="transformationMatrix">New transformation matrix for the actors</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub SetTransformationMatrix(ByVal actors As List(Of DataCube.ReferenceGeometry.ActorBase), ByVal transformationMatrix As Matrix4, ByVal render As Boolean)
            If (Not ((transformationMatrix) Is Nothing)) Then
                _visibilityManager.UpdateActorsTransformation(_engine3D, actors, transformationMatrix)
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
                _visibilityManager.UpdateActorsTransformation(_engine3D, actors, transformationMatrix)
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
                If DirectCast(_modelView.Model.ReferenceGeometry3D.Actors, DataCube.ReferenceGeometry.Actor3DCollection).TryGetActor(actorKey, actor3D) = True Then
                    actors.Add(actor3D)
                ElseIf DirectCast(_modelView.Model.ReferenceGeometry2D.Actors, DataCube.ReferenceGeometry.Actor2DCollection).TryGetActor(actorKey, actor2D) = True Then
                    actors.Add(actor2D)
                End If
                ' Called even when the key matched no actor, in which case the list is empty.
                _visibilityManager.UpdateActorsTransformation(_engine3D, actors, transformationMatrix)
                If render Then Engine3D.refresh()
            End If
        End Sub

#End Region

#Region "Visibility"

        ''' <summary>
        ''' Get actors from the row view
        ''' </summary>
        ''' <param name="row">Source row</param>
        ''' <param name="model">Source model</param>
        ''' <param name="actors">Output list of the actors</param>
        ''' <returns>True if the actors are available</returns>
        Private Function TryGetActors(ByVal row As DataCube.DataModel.Row, ByVal model As DataCube.DataModel.Model, ByRef actors As List(Of DataCube.ReferenceGeometry.ActorBase)) As Boolean
            Dim actor3DKeys As IEnumerable(Of DataCube.Identification.Actor3DKey) = Nothing
            Dim actor2DKeys As IEnumerable(Of DataCube.Identification.Actor2DKey) = Nothing

            ' A row's 3D references take precedence. If it has any, its 2D references are ignored,
            ' so a row carrying both kinds yields only 3D actors.
            If (row.ReferenceGeometry3D.Count > 0) Then
                actor3DKeys = DirectCast(row.ReferenceGeometry3D, DataModel.RowReferenceGeometry3D).ActorKeys
            ElseIf (row.ReferenceGeometry2D.Count > 0) Then
                actor2DKeys = DirectCast(row.ReferenceGeometry2D, DataModel.RowReferenceGeometry2D).ActorKeys
            End If

            ' The list is always created, so callers get a non-Nothing list even when the function
            ' returns False.
            actors = New List(Of DataCube.ReferenceGeometry.ActorBase)

            If (Not ((actor3DKeys) Is Nothing)) Then
                For Each actorKey In actor3DKeys
                    Dim actor3D As DataCube.ReferenceGeometry.Actor3D = Nothing
                    If model.ReferenceGeometry3D.Actors.TryGetActor(actorKey, actor3D) = True Then
                        actors.Add(actor3D)
                    End If
                Next
            ElseIf (Not ((actor2DKeys) Is Nothing)) Then
                For Each actorKey In actor2DKeys
                    Dim actor2D As DataCube.ReferenceGeometry.Actor2D = Nothing
                    If model.ReferenceGeometry2D.Actors.TryGetActor(actorKey, actor2D) = True Then
                        actors.Add(actor2D)
                    End If
                Next
            End If

            ' True once at least one key resolves, and keys the model cannot resolve are dropped.
            ' A row with three keys of which one resolves returns True with a single actor.
            Return (actors.Count > 0)
        End Function

        ''' <summary>
        ''' Get visible objects
        ''' </summary>
        ''' <param name="viewport">2D/3D viewport ID</param>
        ''' <param name="rows">Visible rows</param>
        ''' <returns>True if the visibillity set is available in the scene</returns>
        Public Function TryGetVisibleObjects(ByVal viewport As Integer, ByRef rows As RowViewCollection) As Boolean

            ' Get the bucket
            Dim visibilitySet As Bucket3D = Nothing
            ' Returns False when the viewport has no bucket or its bucket is not visible. The rows
            ' argument is then left as the caller passed it.
            If _visibilityManager.TryGetBucket(viewport, visibilitySet) = True AndAlso visibilitySet.IsVisible = True Then
                rows = _modelView.GetRows(visibilitySet.RowIDs)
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
            If _visibilityManager.TryGetBucket(viewport, visibilitySet) = True Then
                ' A bucket that exists but is not a selection gives False. The rows come from the
                ' same RowIDs used for visible objects, and only the Selection flag tells the two
                ' reads apart.
                If Not visibilitySet.Selection = True Then Return False
                rows = _modelView.GetRows(visibilitySet.RowIDs)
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
            _visibilityManager.SetVisibility(_engine3D, rows)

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
            _visibilityManager.SetIsolation(_engine3D, rows)

            ' Render
            Engine3D.refresh()
        End Sub

        ''' <summary>
        ''' Hide all objects
        ''' </summary>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub HideAllObjects(ByVal render As Boolean)

            ' Set visibility
            _visibilityManager.HideAll(_engine3D)

            ' Render
            If render Then Engine3D.refresh()
        End Sub




#End Region

    End Class

End Namespace
