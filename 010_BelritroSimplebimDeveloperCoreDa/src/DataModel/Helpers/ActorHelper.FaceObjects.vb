Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper
#Region "TryGetActors"

    ''' <summary>
    ''' Check if a row has actors and returns them if so.
    ''' </summary>
    ''' <param name="row">Row to chack.</param>
    ''' <param name="model">Model to search for actors.</param>
    ''' <param name="returnTransformationActors">
    ''' If <c>True</c> and row has actors whic returns transformed actors.
    ''' </param>
    ''' <param name="actors">The returned actors if any.</param>
    ''' <returns><c>True</c> if row had actors; <c>False</c> otherwise.</returns>
    ''' <remarks>If <c>False</c> then actors is <c>Nothing</c>.</remarks>
    Public Shared Function TryGetActors(
            row As Row,
            model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model,
            returnTransformationActors As Boolean,
            ByRef actors As List(Of Actor3D)
    ) As Boolean
        Dim actorsList As New List(Of Actor3D)
        Dim actorKeys As IEnumerable(Of Actor3DKey) = Nothing
        Dim actor As Actor3D = Nothing
        ' A row without 3D geometry is still read when transformed actors are requested and the
        ' row has a transformation.
        If row.HasReferenceGeometry3D OrElse (returnTransformationActors AndAlso row.HasTransformation3D) Then
            actorKeys = row.ReferenceGeometry3D.ActorKeys
            For Each actorKey In actorKeys
                ' Reset before each lookup so the ByRef argument never carries over an actor from
                ' the previous key.
                actor = Nothing
                ' Keys that don't resolve in the model are skipped without error.
                If model.ReferenceGeometry3D.Actors.TryGetActor(actorKey, actor) Then
                    actorsList.Add(actor)
                End If
            Next
        End If
        ' Returns False whenever no key resolved, even if the row had keys. In that case actors is
        ' not assigned and keeps whatever the caller passed in.
        If actorsList.Count > 0 Then
            actors = actorsList
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Check if a row has actors and returns them if so.
    ''' </summary>
    ''' <param name="row">Row to chack.</param>
    ''' <param name="model">Model to search for actors.</param>
    ''' <param name="returnTransformationActors">
    ''' If <c>True</c> and row has actors whic returns transformed actors.
    ''' </param>
    ''' <param name="actors">The returned actors if any.</param>
    ''' <returns><c>True</c> if row had actors; <c>False</c> otherwise.</returns>
    ''' <remarks>If <c>False</c> then actors is <c>Nothing</c>.</remarks>
    Public Shared Function TryGetActors(
            row As Row,
            model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model,
            returnTransformationActors As Boolean,
            ByRef actors As List(Of Actor2D)
    ) As Boolean
        Dim actorsList As New List(Of Actor2D)
        Dim actorKeys As IEnumerable(Of Actor2DKey) = Nothing
        Dim actor As Actor2D = Nothing
        ' Same rule as the 3D overload: a row without 2D geometry is read only when transformed
        ' actors are requested and the row has a transformation.
        If row.HasReferenceGeometry2D OrElse (returnTransformationActors AndAlso row.HasTransformation3D) Then
            actorKeys = row.ReferenceGeometry2D.ActorKeys
            For Each actorKey In actorKeys
                actor = Nothing
                If model.ReferenceGeometry2D.Actors.TryGetActor(actorKey, actor) Then
                    actorsList.Add(actor)
                End If
            Next
        End If
        ' On False, actors is left unassigned.
        If actorsList.Count > 0 Then
            actors = actorsList
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Check if a row has actors and returns them if so.
    ''' </summary>
    ''' <param name="row">Row to check.</param>
    ''' <param name="model">Model to search for actors.</param>
    ''' <param name="actors">The returned actors if any.</param>
    ''' <returns><c>True</c> if row had actors; <c>False</c> otherwise.</returns>
    ''' <remarks>If <c>False</c> then actors is <c>Nothing</c>.</remarks>
    Public Shared Function TryGetActors(
            row As Row,
            model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model,
            ByRef actors As List(Of Actor2D)
    ) As Boolean

        Dim actorsList As New List(Of Actor2D)
        Dim actorKeys As IEnumerable(Of Actor2DKey) = Nothing
        Dim actor As Actor2D = Nothing
        ' This overload has no transformation option, so rows without 2D geometry are never
        ' read.
        If row.HasReferenceGeometry2D Then
            actorKeys = row.ReferenceGeometry2D.ActorKeys
            For Each actorKey In actorKeys
                actor = Nothing
                If model.ReferenceGeometry2D.Actors.TryGetActor(actorKey, actor) Then
                    actorsList.Add(actor)
                End If
            Next
        End If
        ' On False, actors is left unassigned.
        If actorsList.Count > 0 Then
            actors = actorsList
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Face related helpers."

#Region "Transformation related helpers."

    ''' <summary>
    ''' Transforms a face with a 4 by 4 matrix and returns
    ''' the transformed face and the z coordinate of the transformed face.
    ''' </summary>
    ''' <param name="face">The face to transform.</param>
    ''' <param name="transformationMatrix">The 4 by 4 matrix of the transformation to apply to the face.</param>
    ''' <param name="checkClockwise"><c>True</c> to check clock wise orientation.</param>
    ''' <param name="transformedFace">The transformed face.</param>
    ''' <param name="zCoordinate"> The z coordinate of the transformed face.</param>
    ''' <remarks>
    ''' If checkClockwise = True and the transformed outer boundary is clockwise, then the order is reversed.
    ''' </remarks>
    Public Shared Sub GetTransformedFace(
            face As ReferenceGeometry.Face,
            transformationMatrix As Matrix4,
            checkClockwise As Boolean,
            ByRef transformedFace As ReferenceGeometry.Face,
            ByRef zCoordinate As Double
    )
        Dim point3d As Vector3
        Dim transformedPoint As Vector3
        Dim normal As Vector3
        Dim transformedVerticesArray() As Double
        ' The output array has exactly the input's length, so each value is written back at the
        ' same index it was read from.
        ReDim transformedVerticesArray(face.OuterBoundaries.Length - 1)
        Dim vIndex, vDimensions As Integer
        Dim normalTransformationMatrix As Matrix4
        Dim transformedVerticesList As List(Of Double())
        ' Stride per vertex: 6 doubles (position plus normal) when the face carries normals,
        ' otherwise 3. For example, 4 vertices with normals take 24 doubles, read at 0, 6, 12 and
        ' 18.
        vDimensions = 6
        If face.HasNormals Then
            vDimensions = 6
        Else
            vDimensions = 3
        End If
        ' Normals are transformed with a matrix built from the same transformation, separately
        ' from the vertex positions.
        normalTransformationMatrix = New Matrix4(transformationMatrix.Get())

        '0 is x
        '1 is y
        '2 is z
        '3 is normal x
        '4 is normal y
        '5 is normal z

        For vIndex = 0 To face.OuterBoundaries.Length - 1 Step vDimensions
            point3d = New Vector3(
                face.OuterBoundaries(vIndex),
                face.OuterBoundaries(vIndex + 1),
                face.OuterBoundaries(vIndex + 2))
            transformedPoint = point3d

            transformedPoint = transformedPoint.Transform(transformationMatrix)

            ' This is overwritten for every vertex. The result is the z of the last vertex
            ' processed: the last vertex of the last inner boundary if there is one, otherwise the
            ' last outer vertex. If no vertex is processed, the caller's value is left unchanged.
            zCoordinate = transformedPoint.Z

            transformedVerticesArray(vIndex) =
                transformedPoint.X
            transformedVerticesArray(vIndex + 1) =
                transformedPoint.Y
            transformedVerticesArray(vIndex + 2) =
                transformedPoint.Z

            If face.HasNormals Then
                normal = New Vector3(
                    face.OuterBoundaries(vIndex + 3),
                    face.OuterBoundaries(vIndex + 4),
                    face.OuterBoundaries(vIndex + 5))
                normal = TransformNormal(normal, normalTransformationMatrix)
                ' Rescaled to unit length after transforming, because a scaling matrix changes a
                ' normal's length.
                normal = normal.Normalize()
                transformedVerticesArray(vIndex + 3) = normal.X
                transformedVerticesArray(vIndex + 4) = normal.Y
                transformedVerticesArray(vIndex + 5) = normal.Z
            End If
        Next vIndex

        ' Runs only after all vertices are transformed, because a mirroring matrix flips the
        ' winding of the original points.
        If checkClockwise Then
            transformedVerticesArray =
                MakeClockWisePolygon2D(
                    transformedVerticesArray,
                    True,
                    True,
                    face.HasNormals)
        End If
        transformedVerticesList = New List(Of Double())
        Dim bInnerList As Double()
        ' Inner boundaries use the same stride and the same matrices as the outer boundary.
        If face.InnerBoundaries.Count > 0 Then
            'If the input face has inner boundaries, then, transform each of them and 
            'create tranformed inner boundaries vector list.
            'Reminder : face has only one outer boundary but can have many inner boundaries.

            For Each innerBoundary As Double() In face.InnerBoundaries
                Dim inPoint3D As Vector3
                Dim inTransformedPoint As Vector3
                Dim inNormal As Vector3

                bInnerList = New Double(innerBoundary.Length - 1) {}

                '0 is x
                '1 is y
                '2 is z
                '3 is normal x
                '4 is normal y
                '5 is normal z
                For vIndex = 0 To innerBoundary.Length - 1 Step vDimensions
                    inPoint3D = New Vector3(innerBoundary(vIndex), innerBoundary(vIndex + 1), innerBoundary(vIndex + 2))
                    inTransformedPoint = inPoint3D.Transform(transformationMatrix)
                    zCoordinate = inTransformedPoint.Z
                    bInnerList(vIndex) = inTransformedPoint.X
                    bInnerList(vIndex + 1) = inTransformedPoint.Y
                    bInnerList(vIndex + 2) = inTransformedPoint.Z
                    If face.HasNormals Then
                        inNormal = New Vector3(innerBoundary(vIndex + 3), innerBoundary(vIndex + 4), innerBoundary(vIndex + 5))
                        inNormal = TransformNormal(inNormal, normalTransformationMatrix)
                        inNormal = inNormal.Normalize()
                        bInnerList(vIndex + 3) = inNormal.X
                        bInnerList(vIndex + 4) = inNormal.Y
                        bInnerList(vIndex + 5) = inNormal.Z
                    End If
                Next vIndex

                ' Each inner boundary is passed through the orientation check on its own,
                ' independently of the outer boundary.
                If checkClockwise Then
                    bInnerList = MakeClockWisePolygon2D(bInnerList, True, True, face.HasNormals)
                End If
                transformedVerticesList.Add(bInnerList)
            Next
        End If

        ' The constructor that takes inner boundaries is used only when at least one exists.
        If transformedVerticesList.Count > 0 Then
            transformedFace = New ReferenceGeometry.Face(
                transformedVerticesArray,
                transformedVerticesList,
                face.HasNormals)
        Else
            transformedFace = New ReferenceGeometry.Face(
                transformedVerticesArray,
                face.HasNormals)
        End If
    End Sub

    ''' <summary>
    ''' Applies the inverse-transpose of the linear part of an affine matrix to a normal.
    ''' The result is not normalized.
    ''' </summary>
    Private Shared Function TransformNormal(normal As Vector3, m As Matrix4) As Vector3
        Dim o As Vector3 = New Vector3(0.0, 0.0, 0.0).Transform(m)
        Dim a As Vector3 = New Vector3(1.0, 0.0, 0.0).Transform(m)
        Dim b As Vector3 = New Vector3(0.0, 1.0, 0.0).Transform(m)
        Dim c As Vector3 = New Vector3(0.0, 0.0, 1.0).Transform(m)
        Dim ax As Double = a.X - o.X, ay As Double = a.Y - o.Y, az As Double = a.Z - o.Z
        Dim bx As Double = b.X - o.X, by As Double = b.Y - o.Y, bz As Double = b.Z - o.Z
        Dim cx As Double = c.X - o.X, cy As Double = c.Y - o.Y, cz As Double = c.Z - o.Z
        Dim bcX As Double = by * cz - bz * cy, bcY As Double = bz * cx - bx * cz, bcZ As Double = bx * cy - by * cx
        Dim caX As Double = cy * az - cz * ay, caY As Double = cz * ax - cx * az, caZ As Double = cx * ay - cy * ax
        Dim abX As Double = ay * bz - az * by, abY As Double = az * bx - ax * bz, abZ As Double = ax * by - ay * bx
        Dim det As Double = ax * bcX + ay * bcY + az * bcZ
        Dim s As Double = If(det < 0, -1.0, 1.0)
        Return New Vector3(
            s * (normal.X * bcX + normal.Y * caX + normal.Z * abX),
            s * (normal.X * bcY + normal.Y * caY + normal.Z * abY),
            s * (normal.X * bcZ + normal.Y * caZ + normal.Z * abZ))
    End Function

#End Region

#Region "TryGetFaces"

    ''' <summary>
    ''' Returns faces defined as mesh in an actor at highest LOD.
    ''' </summary>
    ''' <param name="actor">The actor to evaluate.</param>
    ''' <param name="includeNormalsToFaces"><c>True</c> to include normals to faces</param>
    ''' <param name="faces">The faces.</param>
    ''' <returns><c>True</c> for success; <c>False</c> otherwise.</returns>
    ''' <remarks>If actor has faces then faces are returned.</remarks>
    Public Shared Function TryGetFaceObjectsFromActor(
            actor As Actor3D,
            includeNormalsToFaces As Boolean,
            ByRef faces As List(Of ReferenceGeometry.Face)
    ) As Boolean
        Dim faceVertices() As Double = Nothing
        Dim faceVertexCountPerFace() As Long = Nothing
        Dim facesList As List(Of ReferenceGeometry.Face)
        ' The flag chooses the array layout. The same flag is passed on below so TryGetFaceObjects
        ' reads the vertex array with the stride that matches it.
        If includeNormalsToFaces Then
            actor.GetFaceArraysWithNormals(faceVertices, faceVertexCountPerFace)
        Else
            actor.GetFaceArrays(faceVertices, faceVertexCountPerFace)
        End If
        facesList = New List(Of ReferenceGeometry.Face)
        ' faces is assigned only on success. Otherwise the caller's list is left as it was.
        If ActorHelper.TryGetFaceObjects(
                            faceVertices,
                            faceVertexCountPerFace,
                            includeNormalsToFaces,
                            facesList) Then
            faces = facesList
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns faces defined as mesh in a geometry 3D node at highest LOD.
    ''' </summary>
    ''' <param name="node">The node to evaluate.</param>
    ''' <param name="includeNormalsToFaces"><c>True</c> to include normals to faces</param>
    ''' <param name="faces">The returned faces</param>
    ''' <returns><c>True</c> for success; <c>False</c> otherwise.</returns>
    ''' <remarks>If node has faces then faces is non-empty.</remarks>
    <CLSCompliant(False)>
    Public Shared Function TryGetFaceObjectsFromNode(
            node As Geometry3DLeafNode,
            includeNormalsToFaces As Boolean,
            ByRef faces As List(Of ReferenceGeometry.Face)
    ) As Boolean
        Dim faceVertices() As Double = Nothing
        Dim faceVertexCountPerFace() As Long = Nothing
        Dim facesList As List(Of ReferenceGeometry.Face)
        ' The same includeNormalsToFaces value must go to both this call and TryGetFaceObjects so
        ' the vertex layout and its reading agree.
        node.GetFaceArrays(includeNormalsToFaces, faceVertices, faceVertexCountPerFace)
        facesList = New List(Of ReferenceGeometry.Face)
        ' faces is assigned only when TryGetFaceObjects succeeds.
        If ActorHelper.TryGetFaceObjects(
                faceVertices,
                faceVertexCountPerFace,
                includeNormalsToFaces,
                facesList) Then
            faces = facesList
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#End Region

End Class
End Namespace
