' Turns IFC instances into reference-geometry actors in the data cube. BuildInstancedActor works
' out a placement matrix and looks for geometry it can reuse: first a cached mapped item, then
' earlier geometry with the same bounds, vertex count and hash. Only when neither matches does it
' triangulate through IfcEngine and GeometryKernel into the SharedGeometryArrays buffers,
' optionally simplify with the polygon cruncher, and record the new geometry key in both caches.
' BuildGeometryForInstance is a simpler path that triangulates into caller-supplied arrays,
' transforms the vertices and adds an actor without any caching. The shared buffers and
' MaxIndexCount keep their state between calls, so buffer contents from one call hold only until
' the next call.
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Imports PolygonCruncherWrapper

Namespace CubeImport
Partial Friend Class ClassificationWriter

    ''' <summary>
    ''' High-water mark of index counts across all calls. The shared instance buffers are resized
    ''' only when an instance needs more indices than this, so this check only ever grows them.
    ''' </summary>
    Friend Shared MaxIndexCount As Int64

    ''' <summary>
    ''' Returns True when an actor was placed, either new or sharing cached geometry. Returns False
    ''' on a missing mapping, too little geometry, a kernel result that is not a single instance,
    ''' failed bounds, or no actor. geometryCache and mappedItemCache are updated in place, and
    ''' actor is both an output and, with handleVoids, the object that receives the named geometry.
    ''' </summary>
    Friend Shared Function BuildInstancedActor(ByVal instance As Int64, ByVal sourceTable As Table, ByVal cacheKey As Int64, ByRef actor As Actor3D, ByVal dataModel As Model, ByVal ifcModel As Int64, _
                                     ByVal withNormals As Boolean, ByVal vertexStride As Int32, ByVal checkMapping As Boolean, _
                                     ByRef geometryCache() As Dictionary(Of Int64, Dictionary(Of SimilarReferenceGeometry, ReferenceGeometryItemKey)), _
                                     ByRef mappedItemCache As Dictionary(Of SimilarMappedItem, ReferenceGeometryItemKey), _
                                     ByVal allowSimplification As Boolean, _
                                     ByVal cruncher As MyPolygonCruncher, ByVal handleVoids As Boolean, ByRef extra1 As Double, ByRef extra2 As Double, ByRef extra3 As Double, ByVal withFaces As Boolean, ByVal expressId As Int64, _
                                     ByVal fromObjectType As Boolean) As Boolean

        '// Variables
        Dim bounds(5) As Double
        Dim placement As Matrix4 = Nothing
        Dim isMappedItem As Boolean = False
        Dim mappedItem As SimilarMappedItem = Nothing
        Dim voidElements As New List(Of Int64)
        Dim optimizeOption As Boolean = False

        IfcEngine.setFilter(ifcModel, 0, 0)

        ' Voids are collected up front so the mapped-item hit, the cache hit and the build exits
        ' can all hand them to AssignVoidReferences.
        If (handleVoids = True) Then
            CollectVoidElements(instance, voidElements)
        End If

        '// placement of the object
        Dim placementInstance As Int64 = 0

        ' With fromObjectType the placement comes from the Clockwork attribute of the related
        ' IfcObjectTypeOID instance, not from the instance's own ObjectPlacement. Any missing link
        ' falls back to a default Matrix4.
        If (fromObjectType = True) Then

            Dim relatedInstance As Int64 = 0

            If (IfcEngine.sdaiGetAttrBN(instance, "IfcObjectTypeOID", IfcEngine.sdaiINSTANCE, relatedInstance) <> 0) Then

                If (IfcEngine.sdaiGetAttrBN(relatedInstance, "Clockwork", IfcEngine.sdaiINSTANCE, placementInstance) <> 0) Then

                    placement = ComputeLocalPlacement(placementInstance)
                    ' Copies the sixteen values into a new Matrix4 instead of keeping the object
                    ' that ComputeLocalPlacement returned.
                    placement = New Matrix4(placement.Get()(0), placement.Get()(1), _
                                            placement.Get()(2), placement.Get()(3), _
                                            placement.Get()(4), placement.Get()(5), _
                                            placement.Get()(6), placement.Get()(7), _
                                            placement.Get()(8), placement.Get()(9), _
                                            placement.Get()(10), placement.Get()(11), _
                                            placement.Get()(12), placement.Get()(13), _
                                            placement.Get()(14), placement.Get()(15))

                Else

                    placement = New Matrix4()

                End If

            Else

                placement = New Matrix4()

            End If

        Else

            If (IfcEngine.sdaiGetAttrBN(instance, "ObjectPlacement", IfcEngine.sdaiINSTANCE, placementInstance) <> 0) Then

                placement = ComputeLocalPlacement(placementInstance)
                placement = New Matrix4(placement.Get()(0), placement.Get()(1), _
                                        placement.Get()(2), placement.Get()(3), _
                                        placement.Get()(4), placement.Get()(5), _
                                        placement.Get()(6), placement.Get()(7), _
                                        placement.Get()(8), placement.Get()(9), _
                                        placement.Get()(10), placement.Get()(11), _
                                        placement.Get()(12), placement.Get()(13), _
                                        placement.Get()(14), placement.Get()(15))

            Else

                placement = New Matrix4()

            End If

        End If

        '// lookup if the mapped item is already there and reuse it
        Dim hasMappedItem As Boolean = False

        ' Object-type instances must have a mapping source. They never set isMappedItem, so their
        ' geometry is cached only by similarity, never by mapped item.
        If (fromObjectType = True) Then

            ProbeMappingSource(instance, mappedItem, checkMapping, hasMappedItem)

            If (hasMappedItem = False) Then
                Return False
            End If

        ElseIf (CollectMappedItems(ifcModel, instance, mappedItem, checkMapping, hasMappedItem) = True) Then

            ' Marks the instance so the geometry built below is also stored under mappedItem in
            ' mappedItemCache.
            isMappedItem = True

            ' A hit reuses the geometry of the first instance built for this mapped item, so only
            ' the placement differs. No modelling has started yet, so there is no memory to clean.
            If (mappedItemCache.ContainsKey(mappedItem) = True) Then

                Dim sharedKey As ReferenceGeometryItemKey = mappedItemCache(mappedItem)
                actor = dataModel.ReferenceGeometry.Actors.Add(sharedKey)
                actor.SetTransformationMatrix(placement.Get())

                If (handleVoids = True) Then
                    AssignVoidReferences(instance, voidElements)
                End If

                Return True

            End If

        ElseIf (hasMappedItem = False) Then

            ' Reached when CollectMappedItems returned False and left hasMappedItem False. If it
            ' returned False with hasMappedItem True, the instance is still triangulated, just
            ' without a mapped-item cache entry.
            Return False

        End If

        '// triangulate the instance
        Dim vertexCount As Int64 = 0
        Dim indexCount As Int64 = 0

        ' This first engine pass only reports vertex and index counts, so the buffers can be sized
        ' before finalizeModelling fills them.
        IfcEngine.initializeModellingInstance(ifcModel, vertexCount, indexCount, 0.0, instance)

        ' The instance is rejected only when both counts are 3 or less. For example, 3 vertices
        ' and 3 indices is rejected, but 4 vertices and 3 indices passes.
        If (vertexCount <= 3 AndAlso indexCount <= 3) Then

            CleanInstanceMemory(ifcModel, sourceTable)
            ReportWarning(String.Format("UNREADABLE_TEXT_5880 ({0}, {1})", expressId, sourceTable.Name))
            Return False

        End If

        ' All four buffers are sized from the index count: vertices at indexCount × vertexStride
        ' and normals at three per index. For example, 9000 indices with stride 6 needs 54000
        ' doubles.
        If (indexCount > MaxIndexCount) Then

            SharedGeometryArrays.SetInstanceVerticesSize(CInt(indexCount * vertexStride))
            SharedGeometryArrays.SetInstanceNormalsSize(CInt(indexCount * 3))
            SharedGeometryArrays.SetInstanceIndicesIntegerSize(CInt(indexCount))
            SharedGeometryArrays.SetInstanceIndicesUIntegerSize(CInt(indexCount))
            MaxIndexCount = indexCount

        End If

        ' Only the last argument differs between the two calls, and withNormals is passed on to
        ' bounds and actor creation so the vertex layout is read the same way.
        If (withNormals = True) Then

            IfcEngine.finalizeModelling(ifcModel, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), 18)

        Else

            IfcEngine.finalizeModelling(ifcModel, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), 2)

        End If

        '// instance calculation
        Dim owlInstance As Int64 = 0
        Dim sourceVertexCount As Int64 = 0
        Dim sourceIndexCount As Int64 = 0
        Dim sourceTransformationCount As Int64 = 0
        Dim arrayPointer As IntPtr
        Dim arrayCount As Int64 = 0
        Dim instances() As Int64

        ' Moves from the IFC instance to its geometry-kernel instance and reads its object-type
        ' property as an array of kernel instances.
        IfcEngine.owlGetInstance(ifcModel, instance, owlInstance)
        GeometryKernel.GetObjectTypeProperty(owlInstance, ObjectTypeProperty, arrayPointer, arrayCount)
        instances = ReadLongArray(arrayPointer, arrayCount)

        ' For object types, the chain of ClassHandle1 instances is followed until an instance of
        ' another class appears. instances(0) is then set back to the last ClassHandle1 instance;
        ' for example, A(ClassHandle1) → B(ClassHandle1) → C(other) ends with B.
        If (fromObjectType = True) Then

            '// follow the type definitions
            If (GeometryKernel.GetInstanceClass(instances(0)) = ClassHandle1) Then

                Dim previousInstance As Int64

                Do
                    previousInstance = instances(0)
                    GeometryKernel.GetObjectTypeProperty(instances(0), ObjectTypeProperty, arrayPointer, arrayCount)
                    instances = ReadLongArray(arrayPointer, arrayCount)
                Loop While (GeometryKernel.GetInstanceClass(instances(0)) = ClassHandle1)

                instances(0) = previousInstance

            End If

        End If

        ' arrayCount comes from the last property read, so in the chain case it is the count of
        ' the deepest lookup. Anything other than exactly one kernel instance is skipped.
        If (arrayCount <> 1) Then
            CleanInstanceMemory(ifcModel, sourceTable)
            Return False
        End If

        ' Recomputes the geometry on the kernel instance and overwrites what finalizeModelling
        ' wrote. From here on, the counts describe the kernel result, not the first engine pass.
        GeometryKernel.CalculateInstance(instances(0), sourceVertexCount, sourceIndexCount, sourceTransformationCount)
        SharedGeometryArrays.SetInstanceVerticesSize(CInt(sourceVertexCount) * 6)
        SharedGeometryArrays.SetInstanceIndicesIntegerSize(CInt(sourceIndexCount) * 3)
        GeometryKernel.UpdateInstanceVertexBuffer(instances(0), SharedGeometryArrays.InstanceVertices())
        GeometryKernel.UpdateInstanceIndexBuffer(instances(0), SharedGeometryArrays.InstanceIndicesInteger())

        ' Convert.ToInt32 throws OverflowException if a kernel count exceeds Int32.MaxValue.
        indexCount = Convert.ToInt32(sourceIndexCount)
        vertexCount = Convert.ToInt32(sourceVertexCount)
        Dim faceCount As Int32 = 0

        ' Face mode rebuilds the index buffer face by face: each face's triangle indices go to the
        ' helper array and its polygon indices to InstanceFacesInteger. Simplification is switched
        ' off so both buffers are used exactly as collected.
        If (withFaces = True) Then

            allowSimplification = False

            '// collect the triangles and the face polygons
            Dim facesCapacity As Int32 = SharedGeometryArrays.InstanceFacesInteger().Length
            ' Both capacities are read once, so every later growth check compares against these
            ' starting lengths.
            Dim indicesCapacity As Int32 = SharedGeometryArrays.InstanceIndicesInteger().Length
            Dim triangleStart As Int64 = 0
            Dim triangleIndexCnt As Int64 = 0
            Dim polygonStart As Int64 = 0
            Dim polygonIndexCnt As Int64 = 0
            Dim indexTotal As Int32 = 0
            Dim helperPos As Int32 = 0
            Dim facePos As Int32 = 0
            Dim j As Int32

            Dim faceCnt As Int64 = GeometryKernel.GetConceptualFaceCnt(instances(0))

            For faceIndex As Int64 = 0 To faceCnt - 1

                Dim lineStart As Int64 = 0
                Dim lineIndexCnt As Int64 = 0
                Dim pointStart As Int64 = 0
                Dim pointIndexCnt As Int64 = 0
                Dim conceptualStart As Int64 = 0
                Dim conceptualIndexCnt As Int64 = 0

                GeometryKernel.GetConceptualFaceEx(instances(0), faceIndex, triangleStart, triangleIndexCnt, lineStart, lineIndexCnt, pointStart, pointIndexCnt, polygonStart, polygonIndexCnt, conceptualStart, conceptualIndexCnt)

                j = 0
                ' faceCount and indexTotal are running totals across faces. Once a total passes
                ' its starting capacity, the buffer is resized to that total plus 1000.
                faceCount = faceCount + CInt(polygonIndexCnt)
                indexTotal = indexTotal + CInt(triangleIndexCnt)

                If (facesCapacity < faceCount) Then
                    SharedGeometryArrays.SetInstanceFacesIntegerSize(faceCount + 1000)
                End If

                If (indicesCapacity < indexTotal) Then
                    SharedGeometryArrays.SetInstanceIndicesIntegerSize(indexTotal + 1000)
                End If

                Dim triangleOffset As Int32 = CInt(triangleStart)

                ' Reads triangle indices from triangleStart in the kernel index buffer and writes
                ' them one after another. For example, faces with 6 and 9 triangle indices fill
                ' helper positions 0–5 and 6–14.
                While (j < triangleIndexCnt)
                    SharedGeometryArrays.InstanceIndicesIntegerHelper()(helperPos) = SharedGeometryArrays.InstanceIndicesInteger()(triangleOffset + j)
                    j = j + 1
                    helperPos = helperPos + 1
                End While

                Dim polygonOffset As Int32 = CInt(polygonStart)
                j = 0

                ' Polygon indices are appended the same way, so facePos ends as the total polygon
                ' index count of all faces.
                While (j < polygonIndexCnt)
                    SharedGeometryArrays.InstanceFacesInteger()(facePos) = SharedGeometryArrays.InstanceIndicesInteger()(polygonOffset + j)
                    facePos = facePos + 1
                    j = j + 1
                End While

            Next

            ' Copies the regrouped triangles back over the start of InstanceIndicesInteger, which
            ' every later step reads.
            For k As Int32 = 0 To helperPos - 1
                SharedGeometryArrays.InstanceIndicesInteger()(k) = CInt(SharedGeometryArrays.InstanceIndicesIntegerHelper()(k))
            Next

            ' The counts now come from what was copied, replacing the kernel totals.
            indexCount = helperPos
            faceCount = facePos

        End If

        '// bounds and cache lookup
        Dim geometryHash As Int64 = 0

        ' Fills the six bounds values and a vertex hash. Together with vertexCount, these form the
        ' similarity key for the geometry cache.
        If (ComputeDoubleBounds(dataModel, SharedGeometryArrays.InstanceVertices(), vertexCount, bounds, geometryHash, withNormals) = False) Then

            CleanInstanceMemory(ifcModel, sourceTable)
            ReportWarning("UNREADABLE_TEXT_5996")
            Return False

        End If

        Dim similarGeometry As New SimilarReferenceGeometry(bounds, vertexCount, geometryHash)
        Dim itemKey As ReferenceGeometryItemKey = Nothing

        ' A match means equivalent geometry was already built under this cacheKey. The new actor
        ' shares its item key and gets only its own placement.
        If (TryGetCachedItem(cacheKey, geometryHash, similarGeometry, geometryCache, itemKey) = True) Then

            actor = dataModel.ReferenceGeometry.Actors.Add(itemKey)
            actor.SetTransformationMatrix(placement.Get())

            If (handleVoids = True) Then
                AssignVoidReferences(instance, voidElements)
            End If

            ' Modelling memory is released here, as on every exit after triangulation started.
            CleanInstanceMemory(ifcModel, sourceTable)
            Return True

        End If

        '// create a new actor
        Dim triangleCount As Int32 = CInt(indexCount / 3)
        Dim ratio As Double = 0.0
        Dim targetCount As Int64 = 0
        Dim boundingBox As AxisAlignedBoundingBox

        ' TryGetSimplificationRatio returns True for every count, so with allowSimplification set
        ' the cruncher is always called. It receives targetCount 0 and, for 2000 triangles or
        ' fewer, a ratio of 0.0.
        If (allowSimplification = True AndAlso TryGetSimplificationRatio(triangleCount, instance, checkMapping, dataModel, ratio) = True) Then

            Dim simplified As Boolean = True
            Dim optimizedVertexCount As Int32 = CInt(vertexCount)

            ' A False result, or zero triangles afterwards, sends the instance back through the
            ' whole method with simplification off.
            If (cruncher.OptimizeGeometry(SharedGeometryArrays.InstanceIndicesInteger(), SharedGeometryArrays.InstanceVertices(), triangleCount, optimizedVertexCount, CInt(targetCount), ratio, withNormals, optimizeOption) = True) Then

                boundingBox = New AxisAlignedBoundingBox(bounds(0), bounds(1), bounds(2), bounds(3), bounds(4), bounds(5))

                If (triangleCount > 0) Then

                    If (handleVoids = True) Then

                        ' With voids, the geometry is added as named geometry to the actor the
                        ' caller passed in, instead of creating a new actor through Actors.Add.
                        actor.AddNamedGeometry("3d viewer", SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), CInt(vertexCount), CInt(indexCount \ 3), withNormals)

                    ElseIf (withFaces = True) Then

                        actor = dataModel.ReferenceGeometry.Actors.Add(SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), SharedGeometryArrays.InstanceFacesInteger(), optimizedVertexCount, triangleCount, faceCount, withNormals, boundingBox, geometryHash)

                    Else

                        actor = dataModel.ReferenceGeometry.Actors.Add(SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), optimizedVertexCount, triangleCount, withNormals, boundingBox, geometryHash)

                    End If

                Else

                    simplified = False

                End If

            Else

                simplified = False

            End If

            ' The recursive call repeats placement, mapping lookup and triangulation from scratch.
            ' It cannot recurse again because allowSimplification is False.
            If (simplified = False) Then

                '// try again without simplification
                Return BuildInstancedActor(instance, sourceTable, cacheKey, actor, dataModel, ifcModel, withNormals, vertexStride, checkMapping, geometryCache, mappedItemCache, False, cruncher, handleVoids, extra1, extra2, extra3, withFaces, expressId, fromObjectType)

            End If

        Else

            boundingBox = New AxisAlignedBoundingBox(bounds(0), bounds(1), bounds(2), bounds(3), bounds(4), bounds(5))

            If (handleVoids = True) Then

                actor.AddNamedGeometry("3d viewer", SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), CInt(vertexCount), CInt(indexCount \ 3), withNormals)

            ElseIf (withFaces = True) Then

                actor = dataModel.ReferenceGeometry.Actors.Add(SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), SharedGeometryArrays.InstanceFacesInteger(), CInt(vertexCount), CInt(indexCount \ 3), faceCount, withNormals, boundingBox, geometryHash)

            Else

                actor = dataModel.ReferenceGeometry.Actors.Add(SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger(), CInt(vertexCount), CInt(indexCount \ 3), withNormals, boundingBox, geometryHash)

            End If

        End If

        CleanInstanceMemory(ifcModel, sourceTable)

        ' Without an actor nothing can be cached or placed, but voids are still assigned before
        ' returning False.
        If (actor Is Nothing) Then

            If (handleVoids = True) Then
                AssignVoidReferences(instance, voidElements)
            End If

            Return False

        End If

        actor.SetTransformationMatrix(placement.Get())

        ' Uses the same bucket rule as TryGetCachedItem, so later lookups find this entry; for
        ' example, hash -1000 goes to bucket 1000 mod 255 = 235. geometryCache(bucket) must
        ' already hold cacheKey. Add throws on a duplicate key, which the earlier miss rules out.
        Dim bucket As Int32 = CInt(Math.Abs(geometryHash) Mod 255L)
        geometryCache(bucket)(cacheKey).Add(similarGeometry, actor.GeometryItemkey)

        ' Later instances of the same mapped item then take the early cache-hit path and skip
        ' triangulation.
        If (isMappedItem = True) Then

            '// write the shared key of the mapped item
            mappedItemCache.Add(mappedItem, actor.GeometryItemkey)

        End If

        If (handleVoids = True) Then
            AssignVoidReferences(instance, voidElements)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Narrows each of the sixteen double entries with CSng into the single-precision Matrix4 of
    ''' Core.Math. Values beyond single precision lose digits.
    ''' </summary>
    Private Shared Function ToSingleMatrix(ByVal matrix As Matrix4) As Belritro.simplebim.Developer.Core.Math.Matrix4

        Return New Belritro.simplebim.Developer.Core.Math.Matrix4(CSng(matrix.Get()(0)), CSng(matrix.Get()(1)), CSng(matrix.Get()(2)), CSng(matrix.Get()(3)), _
                                                                    CSng(matrix.Get()(4)), CSng(matrix.Get()(5)), CSng(matrix.Get()(6)), CSng(matrix.Get()(7)), _
                                                                    CSng(matrix.Get()(8)), CSng(matrix.Get()(9)), CSng(matrix.Get()(10)), CSng(matrix.Get()(11)), _
                                                                    CSng(matrix.Get()(12)), CSng(matrix.Get()(13)), CSng(matrix.Get()(14)), CSng(matrix.Get()(15)))

    End Function

    ''' <summary>
    ''' cache needs at least 255 buckets, and the chosen bucket must already contain cacheKey, or
    ''' the indexer throws KeyNotFoundException. Only the inner similarity lookup is allowed to
    ''' miss.
    ''' </summary>
    Private Shared Function TryGetCachedItem(ByVal cacheKey As Int64, ByVal geometryHash As Int64, ByVal geometry As SimilarReferenceGeometry, _
                                             ByVal cache() As Dictionary(Of Int64, Dictionary(Of SimilarReferenceGeometry, ReferenceGeometryItemKey)), _
                                             ByRef itemKey As ReferenceGeometryItemKey) As Boolean

        Dim bucket As Int32 = CInt(Math.Abs(geometryHash) Mod 255L)
        Dim items As Dictionary(Of SimilarReferenceGeometry, ReferenceGeometryItemKey) = cache(bucket)(cacheKey)

        If (items.TryGetValue(geometry, itemKey) = True) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Triangulates into the caller's own arrays, bakes placement and representation into the
    ''' vertices, and returns the new actor's key. This path reads and writes neither geometry
    ''' cache.
    ''' </summary>
    Friend Shared Function BuildGeometryForInstance(ByVal instance As Int64, ByRef actorKey As ActorKey, _
                                         ByVal dataModel As Model, ByVal ifcModel As Int64, ByRef vertices As Double(), ByRef indices() As Int32, _
                                         ByVal withNormals As Boolean, ByVal vertexStride As Int32) As Boolean

        Dim actor As Actor3D
        Dim vertexCount As Int64 = 0
        Dim indexCount As Int64 = 0
        Dim matrix() As Double

        Dim placementMatrix As Matrix4
        Dim representationMatrix As Matrix4

        placementMatrix = Nothing
        representationMatrix = Nothing
        matrix = New Double(15) {}

        IfcEngine.initializeModellingInstance(ifcModel, vertexCount, indexCount, 0.0, instance)

        ' Returns early only when both counts are zero or below.
        If (vertexCount <= 0 AndAlso indexCount <= 0) Then
            Return False
        End If

        ' ReDim without Preserve drops the old contents, and finalizeModelling refills the arrays.
        ' The larger arrays go back to the caller through ByRef, so they can be reused.
        If (vertices.Length < vertexCount * vertexStride) Then
            ReDim vertices(CInt(vertexCount * vertexStride - 1))
        End If

        If (indices.Length < indexCount) Then
            ReDim indices(CInt(indexCount - 1))
            ' The shared normals buffer is grown together with indices, at three entries per
            ' index.
            SharedGeometryArrays.SetInstanceNormalsSize(CInt(indexCount * 3))
        End If

        If (withNormals = True) Then

            IfcEngine.finalizeModelling(ifcModel, vertices, indices, 18)

        Else

            IfcEngine.finalizeModelling(ifcModel, vertices, indices, 2)

        End If

        ' Fills matrix with the actor transformation, and returns the placement and representation
        ' matrices that TransformVertices applies to the vertex data.
        GetInstanceTransformation(ifcModel, instance, matrix, placementMatrix, representationMatrix)

        TransformVertices(vertexCount, placementMatrix, representationMatrix, withNormals, vertexStride, vertices, indices)

        ' CInt of a Double rounds to the nearest integer. For example, 7 indices gives 2.33, which
        ' becomes 2 triangles.
        Dim triangleCount As Int32 = CInt(indexCount / 3)
        Dim listSize As Int64 = vertexCount

        If (triangleCount <= 0) Then

            ReportInformation("UNREADABLE_TEXT_6136")
            Return False

        End If

        actor = dataModel.ReferenceGeometry.Actors.Add(vertices, indices, CInt(listSize), triangleCount, withNormals)

        actor.SetTransformationMatrix(matrix)
        actorKey = actor.Key

        Return True

    End Function

    ''' <summary>
    ''' Picks a keep ratio from triangle-count thresholds, each a strict greater-than. For example,
    ''' 300000 gives 0.2 and exactly 6000 gives 0.7. It returns True on every path, with 0.0 for
    ''' 2000 triangles or fewer.
    ''' </summary>
    Private Shared Function TryGetSimplificationRatio(ByVal triangleCount As Int32, ByVal instance As Int64, ByVal checkMapping As Boolean, ByVal dataModel As Model, ByRef ratio As Double) As Boolean

        '// the more triangles the stronger the simplification
        If (triangleCount > 400000) Then
            ratio = 0.15
            Return True
        End If

        If (triangleCount > 200000) Then
            ratio = 0.2
            Return True
        End If

        If (triangleCount > 50000) Then
            ratio = 0.3
            Return True
        End If

        If (triangleCount > 6000) Then
            ratio = 0.5
            Return True
        End If

        If (triangleCount > 2000) Then
            ratio = 0.7
            Return True
        End If

        ratio = 0.0
        Return True

    End Function

End Class
End Namespace
