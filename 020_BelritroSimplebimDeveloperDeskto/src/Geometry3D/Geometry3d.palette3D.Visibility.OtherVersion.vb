Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Double

' Members of Geometry3d.palette3D.Visibility from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Show all objects
        ''' </summary>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub ShowAllObjects(ByVal render As Boolean)

            ' Reset the visibility
            _visibilityManager.ResetAllVisibilityRecursive(_engine3D)

            ' Render
            Engine3D.refresh()
        End Sub

        ''' <summary>
        ''' Hide object
        ''' </summary>
        ''' <param name="rows">Rows</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub HideObjects(ByVal rows As RowViewCollection, ByVal render As Boolean)

            ' Set visibility
            _visibilityManager.SetHidden(_engine3D, rows)

            ' Render
            If render Then Engine3D.refresh()
        End Sub

        ''' <summary>
        ''' Ghost objects
        ''' </summary>
        ''' <param name="rows">Rows</param>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub GhostObjects(ByVal rows As RowViewCollection, ByVal render As Boolean)
            _visibilityManager.SetGhost(_engine3D, rows)

            ' Passing False lets a caller apply several changes and refresh once at the end.
            If render = True Then
                Engine3D.refresh()
            End If
        End Sub

        ''' <summary>
        ''' Ghost all objects
        ''' </summary>
        ''' <param name="render">If true then the engine will be refreshed after the matrix changing</param>
        Public Sub GhostAllObjects(ByVal render As Boolean)

            ' Ghost all
            _visibilityManager.GhostAll(_engine3D)

            ' Render the engine
            If render Then Engine3D.refresh()

        End Sub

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

End Class
End Namespace
