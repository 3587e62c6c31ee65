Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers


    Partial Public NotInheritable Class ActorHelper

#Region "Shadow"
        ''' <summary>
        ''' Returns False without touching faces when the model handle is zero, when every instance
        ''' is zero, when the kernel yields no geometry, or when no faces are built. On success
        ''' faces is replaced, not appended to.
        ''' </summary>
        Public Shared Function TryCreateShadow(owlModel As Long, instances As Long(), geometryName As String, useFaces As Boolean, includeNormalsToFaces As Boolean, plane As Plane, getGeometry As Boolean, frontSide As Boolean, ByRef faces As List(Of Face)) As Boolean
            If owlModel = 0 Then Return False

            Dim index As Integer = 0
            Dim hasInstance As Boolean = False
            Do While index < instances.Length
                If instances(index) <> 0 Then
                    hasInstance = True
                    Exit Do
                End If
                index += 1
            Loop

            ' An array holding only zero handles is treated like an empty one. Mixed arrays are
            ' passed to the collection unchanged, zero entries included.
            If Not hasInstance Then Return False

            Dim classShadow As Long = GeometryKernel.GetClassByName(owlModel, "Shadow")
            Dim classPlane As Long = GeometryKernel.GetClassByName(owlModel, "Plane")
            Dim classVector As Long = GeometryKernel.GetClassByName(owlModel, "Vector")
            Dim classCollection As Long = GeometryKernel.GetClassByName(owlModel, "Collection")

            Dim propertyObjects As Long = GeometryKernel.GetPropertyByName(owlModel, "Objects")
            Dim propertyCoordinates As Long = GeometryKernel.GetPropertyByName(owlModel, "Coordinates")
            Dim propertyDirection As Long = GeometryKernel.GetPropertyByName(owlModel, "Direction")
            Dim propertyStart As Long = GeometryKernel.GetPropertyByName(owlModel, "Start")
            Dim propertyEnd As Long = GeometryKernel.GetPropertyByName(owlModel, "End")
            Dim propertySolidType As Long = GeometryKernel.GetPropertyByName(owlModel, "SolidType")
            Dim propertyNormalX As Long = GeometryKernel.GetPropertyByName(owlModel, "NormalX")
            Dim propertyNormalY As Long = GeometryKernel.GetPropertyByName(owlModel, "NormalY")
            Dim propertyNormalZ As Long = GeometryKernel.GetPropertyByName(owlModel, "NormalZ")
            Dim propertyDistance As Long = GeometryKernel.GetPropertyByName(owlModel, "Distance")
            Dim propertyPlane As Long = GeometryKernel.GetPropertyByName(owlModel, "Plane")
            Dim propertyGeometry As Long = GeometryKernel.GetPropertyByName(owlModel, "Geometry")

            ' The projection runs along the reversed plane normal. For example, a normal of (0, 0,
            ' 1) casts along (0, 0, -1) onto the plane.
            Dim direction(2) As Double
            direction(0) = CDbl(-plane.Normal.Xn)
            direction(1) = CDbl(-plane.Normal.Yn)
            direction(2) = CDbl(-plane.Normal.Zn)

            Dim planeInstance As Long = GeometryKernel.CreateInstance(classPlane, String.Empty)
            Dim shadowInstance As Long = GeometryKernel.CreateInstance(classShadow, String.Empty)
            Dim directionInstance As Long = GeometryKernel.CreateInstance(classVector, String.Empty)

            GeometryKernel.SetDataTypeProperty(planeInstance, propertyNormalX, CObj(CDbl(plane.Normal.Xn)), 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, propertyNormalY, CObj(CDbl(plane.Normal.Yn)), 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, propertyNormalZ, CObj(CDbl(plane.Normal.Zn)), 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, propertyDistance, CObj(CDbl(plane.Distance)), 1)
            GeometryKernel.SetDataTypeProperty(directionInstance, propertyCoordinates, direction, 3)
            GeometryKernel.SetDataTypeProperty(shadowInstance, propertySolidType, CObj(1L), 1)

            ' SolidType 1 projects the front side of the geometry and 2 projects the back side.
            ' This value is the one the kernel keeps.
            If frontSide Then
                GeometryKernel.SetDataTypeProperty(shadowInstance, propertySolidType, CObj(1L), 1)
            Else
                GeometryKernel.SetDataTypeProperty(shadowInstance, propertySolidType, CObj(2L), 1)
            End If

            Dim planeInstances(0) As Long
            planeInstances(0) = planeInstance
            Dim directionInstances(0) As Long
            directionInstances(0) = directionInstance

            Dim collectionInstance As Long = GeometryKernel.CreateInstance(classCollection, String.Empty)
            GeometryKernel.SetObjectTypeProperty(collectionInstance, propertyObjects, instances, instances.Length)

            Dim collectionInstances(0) As Long
            collectionInstances(0) = collectionInstance

            GeometryKernel.SetObjectTypeProperty(shadowInstance, propertyPlane, planeInstances, 1)
            GeometryKernel.SetObjectTypeProperty(shadowInstance, propertyGeometry, collectionInstances, 1)
            GeometryKernel.SetObjectTypeProperty(shadowInstance, propertyDirection, directionInstances, 1)

            Dim numberOfIndices As Integer = 0
            Dim numberOfVertices As Integer = 0
            Dim numberOfFaces As Integer = 0

            If Not TryGetFaces(shadowInstance, owlModel, True, numberOfIndices, numberOfVertices, numberOfFaces) Then Return False

            ' Create faces.
            Dim outFaces As List(Of Face) = Nothing
            outFaces = CreateFacesFromGeometryArrays(numberOfFaces, True, includeNormalsToFaces)

            If outFaces IsNot Nothing AndAlso outFaces.Count > 0 Then
                faces = outFaces
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' The three areas are added to whatever the caller passes in, so they must start at zero.
        ''' Returns False when no shadow faces were produced.
        ''' </summary>
        Public Shared Function TryCalculateShadowArea(owlModel As Long, instances As Long(), plane As Plane, ByRef grossArea As Double, ByRef netArea As Double, ByRef openingArea As Double) As Boolean
            Dim shadowFaces As New List(Of Face)
            Dim translationMatrix As Matrix4 = CType(plane.Normal.Translate, Matrix4)
            Dim projectionMatrix As Matrix4 = CType(translationMatrix.Inverse(), Matrix4)

            ' shadowFaces is passed by reference and is replaced only on success. If the call
            ' fails, the list stays empty and the Count check below returns False.
            TryCreateShadow(owlModel, instances, String.Empty, True, True, plane, True, True, shadowFaces)

            If shadowFaces.Count <= 0 Then Return False

            Dim shadow As New List(Of Face)

            ' The exact comparison means only a normal of precisely (0, 0, 1) skips the transform.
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

            If shadowFaces.Count = 1 Then
                SetFaceAreas(shadowFaces, grossArea, netArea, openingArea)
                Return True
            End If

            Dim holesUnion As List(Of Face) = Nothing
            ' The first face is removed from shadowFaces before the union. Both the union and the
            ' fallback branch therefore see only the remaining faces in that list.
            Dim grassFace As Face = shadowFaces(0)
            shadowFaces.RemoveAt(0)

            If TryBooleanOperation2DClipper(grassFace, shadowFaces, True, True, BooleanOperationType.Union, BooleanOperationType.Union, holesUnion) Then
                SetFaceAreas(holesUnion, grossArea, netArea, openingArea)
            Else
                SetFaceAreas(shadowFaces, grossArea, netArea, openingArea)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Accumulates into the ByRef totals rather than assigning them. An empty list leaves them
        ''' unchanged.
        ''' </summary>
        Private Shared Sub SetFaceAreas(faces As List(Of Face), ByRef grossArea As Double, ByRef netArea As Double, ByRef openingArea As Double)

            For Each faceA As Face In faces

                grossArea += faceA.GetGrossArea
                netArea += faceA.GetNetArea
                openingArea += faceA.GetOpeningArea
            Next
        End Sub

#End Region


        Public Shared Function TryGetActorFromInstance(instance As Long, owlModel As Long, model As Model, decimals As Integer, hasNormals As Boolean, includeNormalsToFaces As Boolean, ByRef actor As Actor3D) As Boolean
            Dim nIndicies As Integer = 0
            Dim nVertices As Integer = 0
            Dim nFaces As Integer = 0

            If Not TryGetFaces(instance, owlModel, True, nIndicies, nVertices, nFaces) Then Return False

            Dim aabbValues(6) As Double
            Dim hashcode As Long = 0

            getAABBAndHashcode(model, decimals, CType(Vertices, Double()), nVertices, aabbValues, hashcode, hasNormals)

            Dim boundingBox As New AxisAlignedBoundingBox(aabbValues(0), aabbValues(1), aabbValues(2), aabbValues(3), aabbValues(4), aabbValues(5))

            ' nIndicies / 3 is the triangle count. For example, 36 indices give 12 triangles.
            actor = CType(model.Scene.Actors.CreateActor(Vertices, Indices, Normals, nVertices, CInt(nIndicies / 3), nFaces, hasNormals, boundingBox, hashcode), Actor3D)

            Return True
        End Function

        ''' <summary>
        ''' Coordinates are rounded before both the bounds and the hash are computed. As a result,
        ''' vertices that differ only beyond the given number of decimals give the same box and the
        ''' same hash. decimals must be 0 to 15, or Math.Round throws. AABB is written only when the
        ''' model accepts the box.
        ''' </summary>
        Public Shared Function getAABBAndHashcode(model As Model, decimals As Integer, ByRef verticies As Double(), numberOfVertices As Long, ByRef AABB As Double(), ByRef hashcode As Long, _loadNormals As Boolean) As Boolean
            Dim counter As Integer = 0
            Dim maxX As Double = 0
            Dim maxY As Double = 0
            Dim maxZ As Double = 0
            Dim minX As Double = 0
            Dim minY As Double = 0
            Dim minZ As Double = 0

            Dim currentX As Double = 0
            Dim currentY As Double = 0
            Dim currentZ As Double = 0

            Dim limit As Long = 0
            ' With normals loaded each vertex takes six doubles, position then normal. Only the
            ' first three of each group are read.
            If _loadNormals Then
                limit = numberOfVertices * 6
            Else
                limit = numberOfVertices * 3
            End If

            While counter < limit
                ' Math.Round defaults to banker's rounding. For example, 0.125 rounded to 2
                ' decimals gives 0.12, not 0.13.
                currentX = System.Math.Round(verticies(counter), decimals)
                currentY = System.Math.Round(verticies(counter + 1), decimals)
                currentZ = System.Math.Round(verticies(counter + 2), decimals)

                ' When there are zero vertices this branch never runs. The bounds then stay all
                ' zero and hashcode keeps the value passed in.
                If counter = 0 Then
                    minX = currentX
                    minY = currentY
                    minZ = currentZ
                    maxX = currentX
                    maxY = currentY
                    maxZ = currentZ

                    hashcode = currentX.GetHashCode Xor currentY.GetHashCode Xor currentZ.GetHashCode
                Else
                    If minX > currentX Then minX = currentX
                    If minY > currentY Then minY = currentY
                    If minZ > currentZ Then minZ = currentZ
                    If maxX < currentX Then maxX = currentX
                    If maxY < currentY Then maxY = currentY
                    If maxZ < currentZ Then maxZ = currentZ

                    ' The running hash is added to before the XOR, so the result depends on vertex
                    ' order. The same points in a different order generally hash differently.
                    hashcode = (hashcode + currentX.GetHashCode) Xor currentY.GetHashCode Xor currentZ.GetHashCode
                End If

                If _loadNormals Then
                    counter += 6
                Else
                    counter += 3
                End If
            End While

            If Not model.IsBoundingBoxValid(minX, maxX, minY, maxY, minZ, maxZ) Then Return False

            AABB(0) = minX
            AABB(1) = minY
            AABB(2) = minZ
            AABB(3) = maxX
            AABB(4) = maxY
            AABB(5) = maxZ

            Return True
        End Function

    End Class

End Namespace
