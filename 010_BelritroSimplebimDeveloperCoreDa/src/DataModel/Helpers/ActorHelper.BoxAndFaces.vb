' Builds geometry-kernel instances for a parametric box and reads triangulated face data back out
' of a computed instance into shared buffers. TryCreateBox creates a box from its three dimensions
' and, when a transformation array is given, wraps it in a placement. TryGetFaces asks the kernel
' to compute an instance, then walks its conceptual faces and gathers their triangle and
' face-polygon indices into the buffers reached through the Get*Buffer and Resize*Buffer helpers.
' CreatePointList turns a flat coordinate array into a point-list instance holding one point
' instance per vertex.
Imports System.Runtime.CompilerServices

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Geometry
Imports Belritro.simplebim.Developer.Core.Maths
Imports Belritro.simplebim.Developer.DataCube.DataModel.Geometry

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

#Region "Construction"

#Region "Parametric working profiles: IFC Objects"

        ''' <summary>
        ''' Creates a box instance in the given model and returns it through instance; the result is
        ''' True on every path through this code. Of the ByRef outputs, only instance is assigned,
        ''' so volume, area, the counts and the arrays keep whatever the caller passed in.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function TryCreateBox(ByVal owlModel As Int64, ByVal geometryName As String, ByVal loadNormals As Boolean, ByVal length As Double, ByVal width As Double, ByVal height As Double,
                                         ByVal transformation As Double(), ByVal getGeometry As Boolean, ByVal calculateVolume As Boolean, ByVal calculateArea As Boolean,
                                         ByRef volume As Double, ByRef area As Double,
                                         ByRef numberOfIndices As Integer, ByRef numberOfVertices As Integer, ByRef numberOfFaces As Integer,
                                         ByRef instanceVertices As Double(), ByRef instanceIndices As Int32(), ByRef instanceFaces As Int32(),
                                         ByRef instance As Int64) As Boolean

            ' Class and property handles are looked up by name on every call rather than cached.
            Dim conceptBoxClass As Int64 = GeometryKernel.GetClassByName(owlModel, "Geometry_ConceptBox")
            Dim heightProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_Height")
            Dim lengthProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_Length")
            Dim widthProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_Width")
            ' An empty string is passed as the instance name, so the box is created unnamed.
            Dim conceptBoxInstance As Int64 = GeometryKernel.CreateInstance(conceptBoxClass, String.Empty)

            ' The count argument 1 stores each dimension as a single value.
            GeometryKernel.SetDataTypeProperty(conceptBoxInstance, heightProp, height, 1)
            GeometryKernel.SetDataTypeProperty(conceptBoxInstance, lengthProp, length, 1)
            GeometryKernel.SetDataTypeProperty(conceptBoxInstance, widthProp, width, 1)

            ' With no transformation the bare box is the result and no placement or extrusion
            ' instances are created.
            If transformation Is Nothing Then
                instance = conceptBoxInstance
                Return True
            End If

            Dim placementClass As Int64 = GeometryKernel.GetClassByName(owlModel, "Geometry_Placement")
            Dim orientedExtrusionClass As Int64 = GeometryKernel.GetClassByName(owlModel, "Geometry_OrientedExtrusion")

            Dim placementConceptProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_PlacementConcept")
            Dim placementTransformationMatrixProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_TransformationMatrix")

            Dim rowXProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_RowX")
            Dim rowYProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_RowY")
            Dim rowZProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_RowZ")
            Dim rowsXProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_RowsX")
            Dim rowsYProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_RowsY")
            Dim rowsZProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_RowsZ")
            Dim extrusionProfileProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_ExtrusionProfile")
            Dim extrusionDirectionProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_ExtrusionDirection")
            Dim scalingInYDirectionProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_ScalingInYDirection")
            Dim rowOProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_RowO")
            Dim scalingInZDirectionProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_ScalingInZDirection")
            Dim xYFactorProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_XYFactor")

            ' The placement becomes the returned instance and holds the box, so callers receive
            ' the positioned box rather than the box itself.
            Dim placementInstance As Int64 = GeometryKernel.CreateInstance(placementClass, String.Empty)
            Dim orientedExtrusionInstance As Int64 = GeometryKernel.CreateInstance(orientedExtrusionClass, String.Empty)

            ' Reads slots 0–2, 4–6, 8–10 and 12–14 of transformation and skips 3, 7 and 11, so the
            ' array needs at least 15 elements or an IndexOutOfRangeException is thrown.
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, rowXProp, transformation(0), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, rowYProp, transformation(1), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, rowZProp, transformation(2), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, rowsXProp, transformation(4), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, rowsYProp, transformation(5), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, rowsZProp, transformation(6), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, extrusionProfileProp, transformation(8), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, extrusionDirectionProp, transformation(9), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, scalingInYDirectionProp, transformation(10), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, rowOProp, transformation(12), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, scalingInZDirectionProp, transformation(13), 1)
            GeometryKernel.SetDataTypeProperty(orientedExtrusionInstance, xYFactorProp, transformation(14), 1)

            ' Object-type properties take arrays of instance handles, so each single reference is
            ' wrapped in a one-element array and stored with a count of 1.
            Dim seftPlaceement As Int64() = New Int64(0) {}
            seftPlaceement(0) = orientedExtrusionInstance
            Dim spatialElements As Int64() = New Int64(0) {}
            spatialElements(0) = conceptBoxInstance
            GeometryKernel.SetObjectTypeProperty(placementInstance, placementTransformationMatrixProp, seftPlaceement, 1)
            GeometryKernel.SetObjectTypeProperty(placementInstance, placementConceptProp, spatialElements, 1)

            instance = placementInstance

            Return True

        End Function

#End Region

#End Region

#Region "Retrieval"

        ''' <summary>
        ''' Returns False only when the kernel reports no indices for the instance. Otherwise it
        ''' returns True and leaves the shared index buffer holding every face's triangle indices
        ''' packed from position 0, and the face buffer holding every face's polygon indices.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function TryGetFaces(ByVal instance As Int64, ByVal owlModel As Int64,
                                            ByVal includeNormals As Boolean, ByRef numberOfIndices As Int32,
                                            ByRef numberOfVertices As Int32, ByRef numberOfFaces As Int32) As Boolean
            Dim vertexCount As Int64 = 0
            Dim indexCount As Int64 = 0
            Dim transformationCount As Int64 = 0

            ' The format is set before CalculateInstance so the counts and buffers it produces
            ' follow the chosen normals setting.
            If includeNormals Then
                SetFormatForOwlModelWithConceptualFaces(owlModel, True)
            Else
                SetFormatForOwlModelWithConceptualFaces(owlModel, False)
            End If

            GeometryKernel.CalculateInstance(instance, vertexCount, indexCount, transformationCount)
            If indexCount = 0 Then
                Return False
            End If

            ' The vertex buffer is sized at six doubles per vertex whatever includeNormals is.
            ' CInt throws OverflowException if a count, or count times six, exceeds the Int32
            ' range.
            ResizeVertexBuffer(CInt(vertexCount) * 6)
            ResizeIndexBuffer(CInt(indexCount) * 4)
            GeometryKernel.UpdateInstanceVertexBuffer(instance, GetVertexBuffer())
            GeometryKernel.UpdateInstanceIndexBuffer(instance, GetIndexBuffer())

            ' These are provisional; numberOfIndices is overwritten below with the total of the
            ' per-face triangle indices.
            numberOfIndices = CInt(indexCount)
            numberOfVertices = CInt(vertexCount)

            Dim requiredFaceCount As Integer = 0
            Dim faceCount As Int64 = 0
            Dim startIndexTriangles As Int64 = 0
            Dim triangleOffset As Integer = 0
            Dim noIndicesTriangles As Int64 = 0
            Dim startIndexFacePolygons As Int64 = 0
            Dim facePolygonOffset As Integer = 0
            Dim noIndicesFacePolygons As Int64 = 0
            Dim faceBufferLength As Integer = 0
            Dim indexBufferLength As Integer = 0
            Dim faceIndexCount As Integer = 0
            Dim triangleIndexCount As Integer = 0
            Dim requiredIndexCount As Integer = 0
            Dim position As Integer
            Dim i As Integer

            ' Both lengths are taken once, before the loop, and the growth checks inside the loop
            ' compare against them.
            faceBufferLength = DirectCast(GetFaceBuffer(), Array).Length
            indexBufferLength = DirectCast(GetIndexBuffer(), Array).Length
            ' With zero conceptual faces the loop is skipped, both totals stay 0 and the method
            ' still returns True.
            faceCount = GeometryKernel.GetConceptualFaceCnt(instance)

            For faceNumber As Int64 = 0 To faceCount - 1
                Dim startIndexLines As Int64 = 0
                Dim noIndicesLines As Int64 = 0
                Dim startIndexPoints As Int64 = 0
                Dim noIndicesPoints As Int64 = 0
                Dim startIndexConceptualFacePolygons As Int64 = 0
                Dim noIndicesConceptualFacePolygons As Int64 = 0
                ' Only the triangle and face-polygon ranges are used; the line, point and
                ' conceptual-polygon ranges are fetched and discarded.
                GeometryKernel.GetConceptualFaceEx(instance, faceNumber, startIndexTriangles, noIndicesTriangles,
                                                   startIndexLines, noIndicesLines, startIndexPoints, noIndicesPoints,
                                                   startIndexFacePolygons, noIndicesFacePolygons,
                                                   startIndexConceptualFacePolygons, noIndicesConceptualFacePolygons)

                position = 0
                ' Running totals across all faces, checked against the buffer sizes before any
                ' copying happens for this face.
                requiredFaceCount += CInt(noIndicesFacePolygons)
                requiredIndexCount += CInt(noIndicesTriangles)

                If faceBufferLength < requiredFaceCount Then
                    ' The extra 1000 entries of headroom mean later faces usually fit without
                    ' another resize.
                    ResizeFaceBuffer(requiredFaceCount + 1000)
                End If
                If indexBufferLength < requiredIndexCount Then
                    ResizeIndexBuffer(requiredIndexCount + 1000)
                End If
                ' The face-index buffer gets the same check, against the number of triangle
                ' indices collected so far plus this face's.
                If DirectCast(GetFaceIndexBuffer(), Array).Length < triangleIndexCount + noIndicesTriangles Then
                    ResizeFaceIndexBuffer(CInt(triangleIndexCount + noIndicesTriangles + 1000))
                End If

                ' Triangle indices are staged in the face-index buffer rather than written
                ' straight back into the index buffer, because later faces still read their source
                ' ranges from the index buffer. For example, faces with 6 triangle indices at
                ' start 0 and 6 at start 6 give 12 staged entries and triangleIndexCount 12.
                triangleOffset = CInt(startIndexTriangles)
                While position < noIndicesTriangles
                    GetFaceIndexBuffer()(triangleIndexCount) = GetIndexBuffer()(triangleOffset + position)
                    position += 1
                    triangleIndexCount += 1
                End While

                ' Face-polygon indices are appended after those of earlier faces, with
                ' faceIndexCount as the shared write position.
                facePolygonOffset = CInt(startIndexFacePolygons)
                position = 0
                While position < noIndicesFacePolygons
                    GetFaceBuffer()(faceIndexCount) = GetIndexBuffer()(facePolygonOffset + position)
                    faceIndexCount += 1
                    position += 1
                End While
            Next

            ' Once every face has been read, the staged triangle indices can safely overwrite the
            ' index buffer from position 0.
            If DirectCast(GetIndexBuffer(), Array).Length < triangleIndexCount Then
                ResizeIndexBuffer(triangleIndexCount)
            End If

            i = 0
            While i < triangleIndexCount
                GetIndexBuffer()(i) = CInt(GetFaceIndexBuffer()(i))
                i += 1
            End While

            numberOfIndices = triangleIndexCount
            ' This is the total number of face-polygon indices, not the number of conceptual
            ' faces.
            numberOfFaces = faceIndexCount

            Return True

        End Function

#End Region

        ''' <summary>
        ''' Creates one point instance for each stride-sized group of coordinates and stores all of
        ''' them in a new point-list instance. coordinatesArray must be a Double(), or DirectCast
        ''' throws InvalidCastException.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function CreatePointList(ByVal owlModel As Int64, ByVal coordinatesArray As Object,
                                                ByVal is2D As Boolean, ByVal withNormals As Boolean) As Int64
            Dim pointListClass As Int64 = GeometryKernel.GetClassByName(owlModel, "IFC_IfcCartesianPointList2D")
            Dim pointClass As Int64 = GeometryKernel.GetClassByName(owlModel, "Geometry_Point")
            Dim coordList As Int64 = GeometryKernel.GetPropertyByName(owlModel, "IFC_CoordList")
            Dim coordinatesProp As Int64 = GeometryKernel.GetPropertyByName(owlModel, "Geometry_Coordinates")

            ' When normals are present each vertex takes six values; only the first three are used
            ' for its position and the rest are skipped.
            Dim stride As Integer = 0
            If withNormals Then
                stride = 6
            Else
                stride = 3
            End If

            Dim coordinateListInstance As Int64 = GeometryKernel.CreateInstance(pointListClass, String.Empty)
            Dim coordinateCnt As Int32 = 0
            Dim pointCnt As Integer = 0
            ' One slot per point; with normals, 12 doubles give 12 / 6 = 2 points.
            Dim newNumCoords As Int64() = New Int64(CInt(DirectCast(coordinatesArray, Array).Length / stride) - 1) {}
            Dim pointCoordinates As Double()
            Dim coordDesc As Double()

            While coordinateCnt < DirectCast(coordinatesArray, Array).Length
                Dim pointInstance As Int64 = GeometryKernel.CreateInstance(pointClass, String.Empty)
                ' For 2D input only the first two values of each group are read and z is set to 0.
                ' For example, is2D with no normals and {1, 2, 9, 3, 4, 9} gives points (1, 2, 0)
                ' and (3, 4, 0).
                If is2D Then
                    coordDesc = New Double(2) {}
                    coordDesc(0) = DirectCast(coordinatesArray, Double())(coordinateCnt)
                    coordDesc(1) = DirectCast(coordinatesArray, Double())(coordinateCnt + 1)
                    coordDesc(2) = 0
                    pointCoordinates = coordDesc
                Else
                    coordDesc = New Double(2) {}
                    coordDesc(0) = DirectCast(coordinatesArray, Double())(coordinateCnt)
                    coordDesc(1) = DirectCast(coordinatesArray, Double())(coordinateCnt + 1)
                    coordDesc(2) = DirectCast(coordinatesArray, Double())(coordinateCnt + 2)
                    pointCoordinates = coordDesc
                End If
                ' Each point stores its three coordinates, so 2D input is kept as 3D points with z
                ' of 0.
                GeometryKernel.SetDataTypeProperty(pointInstance, coordinatesProp, pointCoordinates, 3)
                newNumCoords(pointCnt) = pointInstance
                pointCnt += 1
                coordinateCnt += stride
            End While

            ' The full handle array is stored at once, so the list's order matches the order of
            ' vertices in coordinatesArray.
            GeometryKernel.SetObjectTypeProperty(coordinateListInstance, coordList, newNumCoords, newNumCoords.Length)

            Return coordinateListInstance

        End Function

    End Class

End Namespace
