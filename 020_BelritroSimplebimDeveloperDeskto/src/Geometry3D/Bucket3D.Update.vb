' Tracks which model actors belong to this bucket and which are shown, and keeps the engine's
' per-actor transforms and rendering offset in step with them. AddToBucket resolves keys to 3D or
' 2D reference-geometry actors that the engine already renders, and records them in _included and
' _visible. It then passes only the newly included actors to setBucketOrigin. That method may move
' the per-axis offset and either resynchronises every included actor or pushes just the new
' transforms, then commits. UpdateBucket hides visible keys that are absent from the given set.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Desktop.Data
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Geometry3D

    Partial Public Class Bucket3D



#Region "Private Members"

        Private actor3DComponent As I3DComponent 'the parent of this data group
        Private viewPortIndex As Integer 'this group's index within the list of data groups

        Private renderedObjects As ActorKeyValueCollection
        Private visibleObjects As ActorKeyValueCollection
        Private selectedObjects As ActorKeyValueCollection
        Private highlightedObjects As ActorKeyValueCollection

        Private decoration3DMaterials As Dictionary(Of Integer, ActorMaterials)

#Region "Display Offset Offset"
        Private displayOffset As Vector3
#End Region

#End Region

#Region "Update Methods"





        ''' <summary>
        ''' Only hides keys: keys in actors that are not yet visible are not shown here, and
        ''' _included is left alone, so a hidden key can later be reshown by AddToBucket without
        ''' being looked up again.
        ''' </summary>
        Public Sub UpdateBucket(ByVal actors As ActorKeyValueCollection)

            Dim toHide As New ActorKeyValueCollection

            For Each key As Integer In _visible
                If Not actors.Contains(key) Then
                    toHide.Add(key)
                End If
            Next

            ' Removal is done in a second pass so _visible is not changed while it is being
            ' enumerated.
            For Each key As Integer In toHide
                _visible.Remove(key)
                ' The key has already left _visible, so both the bookkeeping and the engine's
                ' visibility agree that it is hidden.
                setVisibility(key, False)
            Next

        End Sub




#End Region

#Region "Enumeration Methods"



#End Region


        ''' <summary>
        ''' Keys already in _included skip the lookup and go straight to the visibility steps, so
        ''' calling this again with the same keys only reshows them.
        ''' </summary>
        Public Sub AddToBucket(ByVal actors As ActorKeyValueCollection, ByVal visualize As Boolean)

            Dim addedActors As New HashSet(Of ActorBase)
            Dim existingActors As HashSet(Of ActorBase) = Nothing
            Dim components3D As Actor3DCollection
            Dim components2D As Actor2DCollection

            existingActors = _engine3D.getRenderedActors

            ' When the engine reports no rendered actors, neither _included nor _visible changes.
            If existingActors Is Nothing Then Exit Sub

            components3D = _modelview.Model.ReferenceGeometry3D.Actors
            components2D = _modelview.Model.ReferenceGeometry2D.Actors

            'FIND 2D/3D components of actors and add them to the Bucket
            For Each key As Integer In actors
                ' The 3D collection is checked before the 2D one, so a key found in both is
                ' treated as 3D. A key whose actor the engine does not render is skipped entirely
                ' and is not marked visible.
                If Not _included.Contains(key) Then
                    Dim comp3d As Actor3D = Nothing
                    Dim comp2d As Actor2D = Nothing

                    If components3D.TryGetActor(key, comp3d) Then
                        If Not existingActors.Contains(comp3d) Then Continue For
                        _included.Add(key)
                        addedActors.Add(comp3d)
                    ElseIf components2D.TryGetActor(key, comp2d) Then
                        If Not existingActors.Contains(comp2d) Then Continue For
                        _included.Add(key)
                        addedActors.Add(comp2d)
                    Else
                        ' Keys found in neither collection are ignored.
                        Continue For
                    End If

                End If

                If Not _visible.Contains(key) Then
                    _visible.Add(key)
                End If

                ' With visualize False the key is still recorded in _visible, but the engine's
                ' visibility and properties are left untouched.
                If visualize Then
                    setVisibility(key, True)
                    ' Properties are reapplied only for keys that have an entry in _colors.
                    If _colors.ContainsKey(key) Then
                        ApplyProperties(key)
                    End If
                End If

            Next

            ' The origin is reconsidered only when new actors were included; reshowing known keys
            ' never moves it.
            If addedActors.Count > 0 Then
                setBucketOrigin(addedActors)
            End If

        End Sub

        ''' <summary>
        ''' The bounding box covers only the actors passed in, not every included actor.
        ''' </summary>
        Private Sub setBucketOrigin(ByVal renderedActors As HashSet(Of ActorBase))

            Dim model As ModelView
            Dim modelAABB As AxisAlignedBoundingBox

            model = _modelview
            modelAABB = ActorHelper.GetModelAABB(model, renderedActors, Nothing)

            Dim originChanged As Boolean = False

            ' Per axis, the offset snaps to the box minimum when that minimum lies beyond 100000
            ' and the offset is unset or more than 100000 away. For example, XMin 250000 with
            ' offset 0 sets offset 250000. A later XMin of 300000 differs by 50000 and keeps it.
            ' An XMin of 50000 falls in the else branch and resets the offset to 0.
            If System.Math.Abs(modelAABB.XMin) > 100000 Then
                If _offsetVector.mX = 0 OrElse System.Math.Abs(_offsetVector.mX - modelAABB.XMin) > 100000 Then
                    _offsetVector.mX = modelAABB.XMin
                    originChanged = True
                End If
            ElseIf _offsetVector.mX <> 0 Then
                _offsetVector.mX = 0
                originChanged = True
            End If

            If System.Math.Abs(modelAABB.YMin) > 100000 Then
                If _offsetVector.mY = 0 OrElse System.Math.Abs(_offsetVector.mY - modelAABB.YMin) > 100000 Then
                    _offsetVector.mY = modelAABB.YMin
                    originChanged = True
                End If
            ElseIf _offsetVector.mY <> 0 Then
                _offsetVector.mY = 0
                originChanged = True
            End If

            If System.Math.Abs(modelAABB.ZMin) > 100000 Then
                If _offsetVector.mZ = 0 OrElse System.Math.Abs(_offsetVector.mZ - modelAABB.ZMin) > 100000 Then
                    _offsetVector.mZ = modelAABB.ZMin
                    originChanged = True
                End If
            ElseIf _offsetVector.mZ <> 0 Then
                _offsetVector.mZ = 0
                originChanged = True
            End If

            ' A changed offset requires every included actor's transform to be resent against the
            ' new offset. Otherwise only the newly added actors need their transforms pushed.
            If originChanged Then
                UpdateBucketFullFromModel(renderedActors)
            Else
                _engine3D.setActiveViewPort(_viewport)

                For Each hR As ActorBase In renderedActors
                    Dim cA As Actor3D = Nothing
                    Dim cA2 As Actor2D = Nothing

                    If TypeOf hR Is Actor3D Then
                        cA = DirectCast(hR, Actor3D)
                        Dim matD3D As Double() = cA.TransformationMatrix
                        _engine3D.SetTransformationMatrix(_viewport, cA.Key.Value, New Matrix4(matD3D))
                    ElseIf TypeOf hR Is Actor2D Then
                        cA2 = DirectCast(hR, Actor2D)
                        Dim matD2D As Double() = cA2.TransformationMatrix
                        _engine3D.SetTransformationMatrix(_viewport, cA2.Key.Value, New Matrix4(matD2D))
                    End If
                Next
            End If
            ' Runs after both branches, because UpdateBucketFullFromModel sends its changes
            ' without committing them.
            _engine3D.CommitAllChanges()

        End Sub

        ''' <summary>
        ''' Sets the viewport's rendering offset and then resends transformation matrices for the
        ''' bucket's included actors. Changes stay uncommitted until the caller commits.
        ''' </summary>
        Private Sub UpdateBucketFullFromModel(ByVal actorsToRender As HashSet(Of ActorBase))

            Dim modelComponents3D As Actor3DCollection = _modelview.Model.ReferenceGeometry3D.Actors
            Dim modelComponents2D As Actor2DCollection = _modelview.Model.ReferenceGeometry2D.Actors

            ' The offset is set before any transform is sent, so the matrices that follow are
            ' applied against the current offset.
            _engine3D.SetRenderingOffset(_viewport, _offsetVector)
            _engine3D.setActiveViewPort(_viewport)


#Region "render all actors in one batch"

            'Synchronize transformation matrices
            If actorsToRender IsNot Nothing AndAlso actorsToRender.Count = _included.Count Then
                ' The passed set is used directly only when its count equals _included's count;
                ' otherwise every included key is looked up in the model.
                For Each renderActor As ActorBase In actorsToRender
                    Dim c3d As Actor3D = Nothing
                    Dim c2d As Actor2D = Nothing
                    If TypeOf renderActor Is Actor3D Then
                        c3d = DirectCast(renderActor, Actor3D)
                        Dim transformMatrix3D As Double() = c3d.TransformationMatrix
                        _engine3D.SetTransformationMatrix(_viewport, c3d.Key.Value, New Matrix4(transformMatrix3D))

                    ElseIf TypeOf renderActor Is Actor2D Then
                        c2d = DirectCast(renderActor, Actor2D)

                        Dim transformMatrix2D As Double() = c2d.TransformationMatrix
                        _engine3D.SetTransformationMatrix(_viewport, c2d.Key.Value, New Matrix4(transformMatrix2D))
                    End If
                Next
            Else
                For Each key As Integer In _included
                    Dim c3d As Actor3D = Nothing
                    Dim c2d As Actor2D = Nothing

                    ' Same lookup order as AddToBucket: 3D first, then 2D. Keys found in neither
                    ' collection are skipped.
                    If modelComponents3D.TryGetActor(key, c3d) Then

                        Dim transformMatrix3D As Double() = c3d.TransformationMatrix
                        _engine3D.SetTransformationMatrix(_viewport, c3d.Key.Value, New Matrix4(transformMatrix3D))

                    ElseIf modelComponents2D.TryGetActor(key, c2d) Then
                        Dim transformMatrix2D As Double() = c2d.TransformationMatrix
                        _engine3D.SetTransformationMatrix(_viewport, c2d.Key.Value, New Matrix4(transformMatrix2D))

                    End If

                Next
            End If
#End Region

        End Sub

    End Class
End Namespace
