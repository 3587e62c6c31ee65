' Builds and reads kernel geometry for actors. Mesh creation stores vertex and index arrays on a
' new kernel mesh instance. When a 4x4 matrix is given, it wraps the mesh in a transformation
' instance that points at the mesh and at a separate matrix instance, and returns that outermost
' handle. Bounding boxes are found by calculating an instance without normals, copying its vertex
' buffer into a pinned managed array and scanning one xyz triple at a time. Geometry array
' extraction first sets the model's output format from the normals flag, then hands off to the
' overload that takes only the instance.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Logging
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.Decimator

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

#Region "Create instances of abstract RepresentationItem class's subclasses"

    ''' <summary>
    ''' Create boundary representation instance for an actor.
    ''' </summary>
    ''' <param name="owlModel">Current owlModel.</param>
    ''' <param name="actor"></param>
    ''' <param name="instance">Resulting instance.</param>
    Public Overloads Shared Function TryCreateBoundaryRepresentationInstance(owlModel As Long, actor As Actor3D, ByRef instance As Long) As Boolean
        ' A zero model handle fails early, and instance is not assigned on this path, so the
        ' caller's value stays as it was.
        If owlModel = 0 Then
            Return False
        End If
        ' Delegates to the actor overload with Nothing and True as the two extra arguments,
        ' passing instance through ByRef so that overload sets the result.
        Return TryCreateBoundaryRepresentationInstance(owlModel, actor, Nothing, True, instance)
    End Function
    ''' <summary>
    ''' Create boundary representation instance, wrapped in a transformation when a transformation matrix is given.
    ''' </summary>
    ''' <param name="owlModel">Current owlModel.</param>
    ''' <param name="vertices">Array of vertex coordinates.</param>
    ''' <param name="faces">List of face indices.</param>
    ''' <param name="verticesCount">Number of vertices.</param>
    ''' <param name="faceCount">Number of face indices.</param>
    ''' <param name="transformation">4x4 transformation matrix.</param>
    ''' <param name="hasNormals">The vertices hold a normal for each vertex</param>
    ''' <param name="instance">Resulting instance.</param>
    Public Overloads Shared Function TryCreateBoundaryRepresentationInstance(owlModel As Long, vertices() As Double, faces() As Long, verticesCount As Integer, faceCount As Long, transformation() As Double, hasNormals As Boolean, ByRef instance As Long) As Boolean
        ' Builds the mesh first in every case, so that when a transformation is requested, the
        ' mesh handle already exists to be placed in the wrapper's object property.
        Dim isSuccess As Boolean = False
        Const FUNCTION_TAG = "ActorHelper.TryCreateBoundaryRepresentationInstance"

        Dim classBre As Long
        ' Class object
        Dim propertyBreVertices As Long
        ' Property vertices (BoundaryRepresentation)
        Dim propertyBreIndices As Long
        ' Property indices (BoundaryRepresentation)
        Dim classTransformation As Long
        Dim classMatrix As Long
        Dim propertyTransformationObject As Long
        Dim propertyTransformationMatrix As Long
        Dim propertyXOffset As Long
        Dim propertyXX As Long
        Dim propertyXY As Long
        Dim propertyXZ As Long
        Dim propertyYOffset As Long
        Dim propertyYX As Long
        Dim propertyYY As Long
        Dim propertyYZ As Long
        Dim propertyZOffset As Long
        Dim propertyZX As Long
        Dim propertyZY As Long
        Dim propertyZZ As Long

        ' our mesh is static
        Const ONLY_A_ONE_TIME As Long = 1
        ' Handles of the three instances this method may create; only instanceBre is created when
        ' no transformation is given.
        Dim instanceBre As Long
        Dim instanceTransformation As Long
        Dim instanceMatrix As Long
        Dim calcfacecount As Integer

        ' Class and property handles are looked up by name in the given model on each call, and
        ' the mesh instance is created with an empty name.
        classBre = GeometryKernel.GetClassByName(owlModel, "<mesh class>")
        propertyBreVertices = GeometryKernel.GetPropertyByName(owlModel, "<vertices property>")
        propertyBreIndices = GeometryKernel.GetPropertyByName(owlModel, "<indices property>")
        instanceBre = GeometryKernel.CreateInstance(classBre, String.Empty)

        ' faceCount is passed as the element count as given, so faces must hold at least that many
        ' entries; the index list is stored as supplied.
        GeometryKernel.SetDataTypeProperty(instanceBre, propertyBreIndices, faces, faceCount)

        If hasNormals Then
            calcfacecount = verticesCount * 6
        Else
            calcfacecount = verticesCount * 3
        End If

        ' Each vertex takes six doubles with normals or three without. For example, 4 vertices
        ' with normals write 24 doubles, so vertices must hold at least that many.
        If hasNormals Then
            GeometryKernel.SetDataTypeProperty(instanceBre, propertyBreVertices, vertices, verticesCount * 6)
        Else
            GeometryKernel.SetDataTypeProperty(instanceBre, propertyBreVertices, vertices, verticesCount * 3)
        End If

        If transformation Is Nothing Then
            instance = instanceBre
        Else
            ' The matrix values live on their own matrix instance, which the transformation
            ' references; the class and property handles for this are fetched only on this branch.
            classTransformation = GeometryKernel.GetClassByName(owlModel, "<transformation class>")
            classMatrix = GeometryKernel.GetClassByName(owlModel, "<matrix class>")
            propertyTransformationObject = GeometryKernel.GetPropertyByName(owlModel, "<object property>")
            propertyTransformationMatrix = GeometryKernel.GetPropertyByName(owlModel, "<matrix property>")
            propertyXX = GeometryKernel.GetPropertyByName(owlModel, "<matrix element XX>")
            propertyXY = GeometryKernel.GetPropertyByName(owlModel, "<matrix element XY>")
            propertyXZ = GeometryKernel.GetPropertyByName(owlModel, "<matrix element XZ>")
            propertyYX = GeometryKernel.GetPropertyByName(owlModel, "<matrix element YX>")
            propertyYY = GeometryKernel.GetPropertyByName(owlModel, "<matrix element YY>")
            propertyYZ = GeometryKernel.GetPropertyByName(owlModel, "<matrix element YZ>")
            propertyZX = GeometryKernel.GetPropertyByName(owlModel, "<matrix element ZX>")
            propertyZY = GeometryKernel.GetPropertyByName(owlModel, "<matrix element ZY>")
            propertyZZ = GeometryKernel.GetPropertyByName(owlModel, "<matrix element ZZ>")
            propertyXOffset = GeometryKernel.GetPropertyByName(owlModel, "<matrix element X offset>")
            propertyYOffset = GeometryKernel.GetPropertyByName(owlModel, "<matrix element Y offset>")
            propertyZOffset = GeometryKernel.GetPropertyByName(owlModel, "<matrix element Z offset>")

            instanceTransformation = GeometryKernel.CreateInstance(classTransformation, String.Empty)
            instanceMatrix = GeometryKernel.CreateInstance(classMatrix, String.Empty)

            ' Reads the 4x4 array as 16 consecutive values. Indices 0-2, 4-6 and 8-10 fill the
            ' three rows of the 3x3 part and 12-14 the offsets, while 3, 7, 11 and 15 are never
            ' read, so the array needs at least 15 elements. Each value is set with a count of 1,
            ' as a single value.
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyXX, (transformation(0)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyXY, (transformation(1)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyXZ, (transformation(2)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyYX, (transformation(4)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyYY, (transformation(5)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyYZ, (transformation(6)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyZX, (transformation(8)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyZY, (transformation(9)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyZZ, (transformation(10)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyXOffset, (transformation(12)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyYOffset, (transformation(13)), ONLY_A_ONE_TIME)
            GeometryKernel.SetDataTypeProperty(instanceMatrix, propertyZOffset, (transformation(14)), ONLY_A_ONE_TIME)

            'use arrays with instance handles to assign them to the object properties of the transformation
            Dim matrixInstances(0) As Long
            matrixInstances(0) = instanceMatrix
            Dim objectInstances(0) As Long
            objectInstances(0) = instanceBre
            ' Both object properties get one-element arrays, so the transformation points at
            ' exactly one matrix and one mesh.
            GeometryKernel.SetObjectTypeProperty(instanceTransformation, propertyTransformationMatrix, matrixInstances, ONLY_A_ONE_TIME)
            GeometryKernel.SetObjectTypeProperty(instanceTransformation, propertyTransformationObject, objectInstances, ONLY_A_ONE_TIME)

            ' The caller receives the wrapper, not the mesh; the mesh is reachable through the
            ' transformation's object property.
            instance = instanceTransformation
        End If

        ' Success depends only on the final handle being nonzero; with a transformation, that is
        ' the wrapper's handle, so in that branch it reflects the wrapper's creation.
        If instance = 0 Then
            isSuccess = False
        Else
            isSuccess = True
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Calculate the axis aligned bounding box of an instance.
    ''' </summary>
    ''' <param name="owlModel"></param>
    ''' <param name="AABB">Resulting bounding box</param>
    Public Shared Function TryGetBoundingBox(owlModel As Long, instance As Long, ByRef AABB As AxisAlignedBoundingBox) As Boolean
        ' Returns False and leaves AABB untouched when the calculated instance has no vertices;
        ' otherwise the box spans every vertex in the buffer the kernel fills for the instance.
        Dim isSuccess As Boolean = False
        Const FUNCTION_TAG = "ActorHelper.TryGetBoundingBox"

        ' Declare all variables

        Dim indexArraySize As Long
        Dim meshcoords As Long
        Dim normalIdx As Long
        Dim vertexArr() As Double
        Dim vertexArrHandle As GCHandle
        Dim index As Integer

        Dim xmin As Double
        Dim ymin As Double
        Dim zmin As Double
        Dim xmax As Double
        Dim ymax As Double
        Dim zmax As Double

        indexArraySize = 0
        meshcoords = 0
        normalIdx = 0

        ' Calculate the instance and get the triangles
        SetFormatForOwlModelWithConceptualFaces(owlModel, False)
        ' indexArraySize is used as the vertex count, since the buffer below is sized at three
        ' doubles per vertex. The format call just before this one, with False, is the same call
        ' the geometry-array method makes when normals are not wanted, which keeps that
        ' three-double stride.
        GeometryKernel.CalculateInstance(instance, indexArraySize, meshcoords, normalIdx)

        If indexArraySize = 0 Then
            isSuccess = False
        Else
            ' For example, 8 vertices give 24 doubles, indices 0 to 23.
            ReDim vertexArr(CInt(indexArraySize * 3) - 1)
            ' Pinning keeps the array at a fixed address while the kernel writes into it through
            ' the raw pointer; the handle is freed right after the copy, since the array is only
            ' read in managed code afterwards.
            vertexArrHandle = GCHandle.Alloc(vertexArr, GCHandleType.Pinned)
            GeometryKernel.UpdateInstanceVertexBuffer(instance, vertexArrHandle.AddrOfPinnedObject())
            vertexArrHandle.Free()

            index = 0
            ' Steps through the buffer one xyz triple at a time.
            While index < indexArraySize * 3
                Dim vX As Double = vertexArr(index)
                Dim vY As Double = vertexArr(index + 1)
                Dim vZ As Double = vertexArr(index + 2)

                ' The first vertex seeds both corners, so no sentinel values are needed and later
                ' vertices only widen the box. For vertices (1,2,3) and (-1,5,0), the result is
                ' min (-1,2,0) and max (1,5,3).
                If index = 0 Then
                    ' Init the BBox
                    xmin = vX
                    ymin = vY
                    zmin = vZ
                    xmax = vX
                    ymax = vY
                    zmax = vZ
                Else
                    If xmin > vX Then
                        xmin = vX
                    End If
                    If ymin > vY Then
                        ymin = vY
                    End If
                    If zmin > vZ Then
                        zmin = vZ
                    End If

                    If xmax < vX Then
                        xmax = vX
                    End If
                    If ymax < vY Then
                        ymax = vY
                    End If
                    If zmax < vZ Then
                        zmax = vZ
                    End If
                End If
                index += 3
            End While

            ' Argument order is the three minimums followed by the three maximums.
            AABB = New AxisAlignedBoundingBox(xmin, ymin, zmin, xmax, ymax, zmax)

            isSuccess = True
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Get geometry arrays for an Owl instance. 
    ''' </summary>
    ''' <param name="owlModel">Current owlmodel.</param>
    ''' <param name="owlInstance">Instance of an owl geometry.</param>
    ''' <param name="includeNormals">In this context, meaning: add a normal for each vertex.</param>
    ''' <param name="numberOfVerticesResult">Number of vertices.</param>
    ''' <param name="numberOfTriangleIndicesResult">Number of triangle indices.</param>
    ''' <param name="numberOfFaceIndicesResult">Number of face indices.</param>
    ''' <param name="numberOfConceptualFaceIndicesResult">Number of conceptual face indices.</param>
    ''' <param name="verticesResult">Result vertices.</param>
    ''' <param name="triangleIndicesResult">Result triangle indices.</param>
    ''' <param name="faceIndicesResult">Result face indices.</param>
    ''' <param name="conceptualFaceIndicesResult">Result conceptual face indices.</param>
    Public Overloads Shared Function TryGetGeometryArraysForOwlInstance(owlModel As Long, owlInstance As Long, includeNormals As Boolean, ByRef numberOfVerticesResult As Integer, ByRef numberOfTriangleIndicesResult As Integer, ByRef numberOfFaceIndicesResult As Integer, ByRef numberOfConceptualFaceIndicesResult As Integer, ByRef verticesResult As Double(), ByRef triangleIndicesResult As Integer(), ByRef faceIndicesResult As Integer(), ByRef conceptualFaceIndicesResult As Integer()) As Boolean
        ' The branch is equivalent to passing includeNormals straight to the format call. The
        ' format is set on the model before the instance-only overload runs, since that overload
        ' receives no model handle.
        If includeNormals Then
            SetFormatForOwlModelWithConceptualFaces(owlModel, True)
        Else
            SetFormatForOwlModelWithConceptualFaces(owlModel, False)
        End If

        ' Counts and arrays are filled by the instance-only overload; this overload adds only the
        ' format step.
        Return TryGetGeometryArraysForOwlInstance(owlInstance, includeNormals, numberOfVerticesResult, numberOfTriangleIndicesResult, numberOfFaceIndicesResult, numberOfConceptualFaceIndicesResult, verticesResult, triangleIndicesResult, faceIndicesResult, conceptualFaceIndicesResult)
    End Function

#End Region

End Class
End Namespace
