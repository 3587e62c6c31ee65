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
        Public Shared Overloads Function TryCreateShadow(owlModel As Long, instances As Long(), geometryName As String, useFaces As Boolean, includeNormalsToFaces As Boolean, plane As Plane, getGeometry As Boolean, frontSide As Boolean, ByRef faces As List(Of Face)) As Boolean
            ' A zero model handle returns before any kernel instance is created, so nothing is
            ' left behind in the model on this path.
            If owlModel = 0 Then Return False

            ' Scans for the first non-zero handle and stops there. An empty array never enters the
            ' loop, so it also ends with hasInstance False.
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

            ' Classes and properties are looked up by name in the given model on every call, and
            ' the handles are only valid for that model.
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
            direction(0) = -plane.Normal.Xn
            direction(1) = -plane.Normal.Yn
            direction(2) = -plane.Normal.Zn

            ' The plane, shadow and direction instances are created first and filled in
            ' afterwards. The collection is created further down, once the instance handles are
            ' wrapped.
            Dim planeInstance As Long = GeometryKernel.CreateInstance(classPlane, String.Empty)
            Dim shadowInstance As Long = GeometryKernel.CreateInstance(classShadow, String.Empty)
            Dim directionInstance As Long = GeometryKernel.CreateInstance(classVector, String.Empty)

            ' The plane is described to the kernel by its normal components and its shortest
            ' distance to the origin. Each scalar is passed with a count of 1.
            GeometryKernel.SetDataTypeProperty(planeInstance, propertyNormalX, CObj(plane.Normal.Xn), 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, propertyNormalY, CObj(plane.Normal.Yn), 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, propertyNormalZ, CObj(plane.Normal.Zn), 1)
            GeometryKernel.SetDataTypeProperty(planeInstance, propertyDistance, CObj(plane.GetShortestDistanceToOrigin()), 1)
            ' The direction is written as one three-element array with a count of 3, unlike the
            ' scalar properties above.
            GeometryKernel.SetDataTypeProperty(directionInstance, propertyCoordinates, direction, 3)
            GeometryKernel.SetDataTypeProperty(shadowInstance, propertySolidType, CObj(1L), 1)

            ' SolidType 1 projects the front side of the geometry and 2 projects the back side.
            ' This value is the one the kernel keeps.
            If frontSide Then
                GeometryKernel.SetDataTypeProperty(shadowInstance, propertySolidType, CObj(1L), 1)
            Else
                GeometryKernel.SetDataTypeProperty(shadowInstance, propertySolidType, CObj(2L), 1)
            End If

            ' Object-type properties take arrays of handles, so each single handle is wrapped in a
            ' one-element array that matches the count of 1 passed with it.
            Dim planeInstances(0) As Long
            planeInstances(0) = planeInstance
            Dim directionInstances(0) As Long
            directionInstances(0) = directionInstance

            Dim collectionInstance As Long = GeometryKernel.CreateInstance(classCollection, String.Empty)
            ' The collection receives the caller's whole array with its full length. For example,
            ' handles (7, 0, 9) are stored as three objects.
            GeometryKernel.SetObjectTypeProperty(collectionInstance, propertyObjects, instances, instances.Length)

            Dim collectionInstances(0) As Long
            collectionInstances(0) = collectionInstance

            ' The shadow links to its projection plane, its source geometry through the
            ' collection, and its projection direction. With these in place the kernel can produce
            ' the shadow's faces.
            GeometryKernel.SetObjectTypeProperty(shadowInstance, propertyPlane, planeInstances, 1)
            GeometryKernel.SetObjectTypeProperty(shadowInstance, propertyGeometry, collectionInstances, 1)
            GeometryKernel.SetObjectTypeProperty(shadowInstance, propertyDirection, directionInstances, 1)

            Dim numberOfIndices As Integer = 0
            Dim numberOfVertices As Integer = 0
            Dim numberOfFaces As Integer = 0

            ' The three counts are ByRef outputs. If TryGetFaces fails, the method returns False
            ' and faces keeps the caller's value.
            If Not TryGetFaces(shadowInstance, owlModel, True, numberOfIndices, numberOfVertices, numberOfFaces) Then Return False

            ' Create faces.
            Dim outFaces As List(Of Face) = Nothing
            ' Only the face count from TryGetFaces is passed on, with True for the normals flag.
            ' includeNormalsToFaces decides whether normals are kept in the built faces.
            outFaces = CreateFacesFromGeometryArrays(numberOfFaces, True, includeNormalsToFaces)

            ' A Nothing result and an empty list both return False, and faces is left unchanged in
            ' either case.
            If outFaces IsNot Nothing AndAlso outFaces.Count > 0 Then
                faces = outFaces
                Return True
            End If
            Return False
        End Function


        ''' <summary>
        ''' Accumulates into the ByRef totals rather than assigning them. An empty list leaves them
        ''' unchanged.
        ''' </summary>
        Private Shared Sub SetFaceAreas(faces As List(Of Face), ByRef grossArea As Double, ByRef netArea As Double, ByRef openingArea As Double)

            ' Every face adds to all three totals in the same pass. For example, totals of 10, 8
            ' and 2 with one face of gross 4, net 3 and opening 1 end at 14, 11 and 3.
            For Each faceA As Face In faces

                grossArea += faceA.GetGrossArea
                netArea += faceA.GetNetArea
                openingArea += faceA.GetOpeningArea
            Next
        End Sub

#End Region




    End Class

End Namespace
