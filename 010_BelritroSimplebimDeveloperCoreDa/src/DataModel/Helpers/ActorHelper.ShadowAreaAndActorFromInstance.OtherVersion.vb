' Builds shadow faces of kernel instances on a plane and sums their areas, and turns one
' instance's triangulated faces into a scene actor. The shadow path takes the rim faces from
' TryCreateShadow, maps them with the inverse of a matrix built from the plane normal when that
' normal is not (0, 0, 1), and then reads the areas from one face or from a 2D union. The actor
' path fills vertex and index data through TryGetFaces, derives a bounding box and hash code from
' the vertices, and passes all of it to the scene's actor collection.
Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

' Members of ActorHelper.ShadowFaceAreas.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

        Public Shared Function TryCalculateShadowArea(owlModel As Long, instances As Long(), plane As Plane, ByRef grossArea As Double, ByRef netArea As Double, ByRef openingArea As Double) As Boolean
            Dim shadowFaces As New List(Of Face)
            Dim translationMatrix As Matrix4 = CType(plane.Normal.Translate, Matrix4)
            ' The inverse of the matrix built from the normal is the one applied to each face.
            Dim projectionMatrix As Matrix4 = CType(translationMatrix.Inverse(), Matrix4)

            TryCreateShadow(owlModel, instances, String.Empty, True, True, plane, True, True, shadowFaces)

            If shadowFaces.Count <= 0 Then Return False

            Dim shadow As New List(Of Face)

            ' The comparison is exact, so any normal other than exactly (0, 0, 1), even (0, 0,
            ' -1), takes the transform branch.
            If plane.Normal.Xn <> 0 OrElse plane.Normal.Yn <> 0 OrElse plane.Normal.Zn <> 1 Then
                For Each shadowFace As Face In shadowFaces
                    Dim transformedFace As Face = Nothing
                    Dim offset As Double = 0
                    GetTransformedFace(shadowFace, projectionMatrix, False, transformedFace, offset)
                    shadow.Add(transformedFace)
                Next
            Else
                shadow = shadowFaces
            End If

            ' A single face needs no union, so its areas are read directly.
            If shadowFaces.Count = 1 Then
                SetFaceAreas(shadowFaces, grossArea, netArea, openingArea)
                Return True
            End If

            Dim holesUnion As List(Of Face) = Nothing
            ' The first face becomes the subject of the union and is removed from the list, so if
            ' the union fails the areas come from the remaining faces without it.
            Dim grassFace As Face = shadowFaces(0)
            shadowFaces.RemoveAt(0)

            If TryBooleanOperation2DClipper(grassFace, shadowFaces, True, True, BooleanOperationType.Union, BooleanOperationType.Union, holesUnion) Then
                SetFaceAreas(holesUnion, grossArea, netArea, openingArea)
            Else
                SetFaceAreas(shadowFaces, grossArea, netArea, openingArea)
            End If
            Return True
        End Function

        Public Shared Function TryGetActorFromInstance(instance As Long, owlModel As Long, model As Model, decimals As Integer, hasNormals As Boolean, includeNormalsToFaces As Boolean, ByRef actor As Actor3D) As Boolean
            Dim nIndicies As Integer = 0
            Dim nVertices As Integer = 0
            Dim nFaces As Integer = 0

            ' When TryGetFaces fails, the function returns False and leaves actor unassigned.
            If Not TryGetFaces(instance, owlModel, True, nIndicies, nVertices, nFaces) Then Return False

            ' The array has seven elements, and only indices 0 to 5 feed the bounding box.
            Dim aabbValues(6) As Double
            Dim hashcode As Long = 0

            getAABBAndHashcode(model, decimals, CType(Vertices, Double()), nVertices, aabbValues, hashcode, hasNormals)

            Dim boundingBox As New AxisAlignedBoundingBox(aabbValues(0), aabbValues(1), aabbValues(2), aabbValues(3), aabbValues(4), aabbValues(5))

            ' The triangle count is the index count divided by three, so 36 indices give 12
            ' triangles.
            actor = CType(model.Scene.Actors.CreateActor(Vertices, Indices, Normals, nVertices, CInt(nIndicies / 3), nFaces, hasNormals, boundingBox, hashcode), Actor3D)

            Return True
        End Function

End Class
End Namespace
