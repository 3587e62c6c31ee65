' Computes bounding boxes and geometry fingerprints for the nodes of an imported geometry item,
' and looks up items already built for a model in a shared cache. ComputeActorBounds and
' ComputeMeshBounds walk each node's flat coordinate array. Each vertex goes through the node's
' resolved transform (the local transform combined with any placement) and then through the item
' transform, and the local, placed, world and rotated boxes grow as it goes. Rounded coordinates
' feed a running hash and a six-value rounded box, and these form a SimilarReferenceGeometry key.
' For actor nodes, that key is checked against ItemKeyByGeometry so identical shapes share one 3D
' item key. Both shared fields are only read here, so they must hold instances before any method
' runs.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification
Imports Belritro.Lorrevan.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Lorrevan.Developer.Core.Math.[Double]
Imports ShapeCollections
Imports GeometryItems
Imports Contexts
Imports AppearanceBindings

Namespace GeometryPipeline
    Partial Friend Class IfcCubifier

        ''' <summary>
        ''' Array of per-model caches split into buckets; each slot maps a model key to a concurrent
        ''' map from similarity key to built item. TryGetCachedItem indexes it with the absolute
        ''' geometry key Mod 255, so the array needs at least 255 slots.
        ''' </summary>
        Private Shared GeometryCacheByModel As Dictionary(Of Long, ConcurrentDictionary(Of SimilarReferenceGeometry, GeometryItem))()

        ''' <summary>
        ''' Maps a rounded geometry fingerprint to the 3D item key already assigned to that shape.
        ''' ComputeActorBounds only reads it; a hit makes a node share the key instead of keeping
        ''' its own geometry.
        ''' </summary>
        Private Shared ItemKeyByGeometry As ConcurrentDictionary(Of SimilarReferenceGeometry, Geometry3DItemKey)

        ''' <summary>
        ''' Fills per-node bounds and similarity keys for every actor node. When all nodes carry
        ''' elements, it also sets the item's actor, world and rotated boxes and its total hash.
        ''' Returns False when the item has no nodes, or when its overall box fails
        ''' AreCoordinatesEquivalent (the item is then invalidated). Returns True otherwise,
        ''' including when some node had no elements. hasNormals doubles the vertex stride to six,
        ''' of which only the first three values are read. decimals sets the rounding used for
        ''' hashing and keys.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function ComputeActorBounds(ByVal model As Model, ByVal item As GeometryItem,
                                                   ByVal hasNormals As Boolean, ByVal decimals As Integer) As Boolean

            Dim roundedX As Double, roundedY As Double, roundedZ As Double
            Dim coordX As Double, coordY As Double, coordZ As Double
            ' Five running boxes. Local holds raw coordinates and placed holds coordinates after
            ' the node transform; both are reset per node. Actor (placed values), world (after the
            ' full item transform) and rotated (after its rotation matrix only) span every node of
            ' the item.
            Dim localMin As Vector3 = Nothing, localMax As Vector3 = Nothing
            Dim placedMin As Vector3 = Nothing, placedMax As Vector3 = Nothing
            Dim actorMin As Vector3 = Nothing, actorMax As Vector3 = Nothing
            Dim worldMin As Vector3 = Nothing, worldMax As Vector3 = Nothing
            Dim rotatedMin As Vector3 = Nothing, rotatedMax As Vector3 = Nothing
            Dim index As Integer = 0
            Dim stride As Integer = 0
            ' Sum of per-node hashes; it is stored on the item only when the item passes all
            ' checks.
            Dim totalHash As Long = 0
            ' Cleared by the pre-pass below when any GeometryContext node has no elements.
            Dim hasGeometry As Boolean = True
            Dim nodeTransform As Matrix4 = Nothing
            Dim itemTransform As Matrix4 = Nothing
            Dim placement As Matrix4 = Nothing
            Dim rotation As Matrix4 = Nothing
            Dim itemIsIdentity As Boolean = False
            Dim nodeIsIdentity As Boolean = False
            Dim isFirstVertex As Boolean
            Dim hasNodes As Boolean
            Dim roundedBounds As Double()
            Dim geometryHash As Long
            Dim similar As SimilarReferenceGeometry
            Dim point As Vector3, placed As Vector3, world As Vector3, rotated As Vector3

            ' Pre-pass over all nodes: a single empty GeometryContext suppresses the item-level
            ' results later, although every node is still processed and bounded.
            For Each node As ActorNode In item.GetActorNodes()
                If TypeOf node Is GeometryContext Then
                    If CType(node, GeometryContext).GetElementCount() = 0 Then
                        hasGeometry = False
                    End If
                End If
            Next

            ' The rotation matrix is taken once up front because every vertex is later pushed
            ' through it separately from the full transform. An identity item transform is flagged
            ' so vertices are copied instead of multiplied.
            itemTransform = item.GetTransform()
            If itemTransform IsNot Nothing Then
                rotation = itemTransform.GetRotationMatrix()
                If ActorHelper.IsIdentityMatrix(itemTransform.Get()) Then
                    itemIsIdentity = True
                End If
            End If
            ' Placement is kept only when present and not identity, so a Nothing placement below
            ' means there is nothing to prepend.
            If item.GetActorPlacement() IsNot Nothing AndAlso Not ActorHelper.IsIdentityMatrix(item.GetActorPlacement().Get()) Then
                placement = item.GetActorPlacement()
            End If

            ' With normals, each vertex occupies six slots in the coordinate array, otherwise
            ' three; positions are always the first three.
            stride = If(hasNormals, 6, 3)
            ' isFirstVertex persists across nodes, so the item-wide boxes are seeded once, by the
            ' first vertex of the first node that has elements.
            isFirstVertex = True
            hasNodes = False

            ' Per-node state is reset before the element check, so hasNodes turns True even for
            ' empty nodes. Those nodes are skipped and add nothing to totalHash.
            For Each node As ActorNode In item.GetActorNodes()
                index = 0
                roundedBounds = New Double(5) {}
                geometryHash = 0
                hasNodes = True
                If CType(node, GeometryContext).GetElementCount() = 0 Then
                    Continue For
                End If
                nodeIsIdentity = False

                ' Resolves the effective node transform. An identity local transform becomes the
                ' placement, or, without one, flags the node so vertices pass untransformed. A
                ' real local transform is prefixed by the placement when there is one. With no
                ' local transform, the placement is used alone, or the transform stays Nothing.
                nodeTransform = node.GetLocalTransform()
                If nodeTransform IsNot Nothing Then
                    If ActorHelper.IsIdentityMatrix(CType(GetMatrixValue(nodeTransform), Double())) Then
                        If placement IsNot Nothing Then
                            nodeTransform = placement
                        Else
                            nodeIsIdentity = True
                        End If
                    ElseIf placement IsNot Nothing Then
                        nodeTransform = CType(MultiplyMatrices(placement, nodeTransform), Matrix4)
                    End If
                ElseIf placement IsNot Nothing Then
                    nodeTransform = placement
                End If

                ' Vertices are fetched through the index buffer, so a vertex referenced by several
                ' indices is bounded and hashed once per reference. For example, with normals,
                ' index value 4 reads coordinate positions 24, 25 and 26.
                Do While index < node.GetIndexCount()
                    coordX = node.GetCoordinates()(node.GetIndices()(index) * stride)
                    coordY = node.GetCoordinates()(node.GetIndices()(index) * stride + 1)
                    coordZ = node.GetCoordinates()(node.GetIndices()(index) * stride + 2)
                    ' The rounded copies feed only the hash; all boxes use the raw values.
                    roundedX = Math.Round(coordX, decimals)
                    roundedY = Math.Round(coordY, decimals)
                    roundedZ = Math.Round(coordZ, decimals)
                    point = New Vector3(coordX, coordY, coordZ)

                    ' placed is the vertex after the node transform. world applies the full item
                    ' transform on top, and rotated applies only its rotation matrix. Both fall
                    ' back to copies of placed when the item transform is missing or identity.
                    If nodeTransform IsNot Nothing AndAlso Not nodeIsIdentity Then
                        placed = point * nodeTransform
                    Else
                        placed = New Vector3(coordX, coordY, coordZ)
                    End If
                    If itemTransform IsNot Nothing AndAlso Not itemIsIdentity Then
                        world = placed * itemTransform
                        rotated = CType(TransformVector(placed, rotation), Vector3)
                    Else
                        world = New Vector3(placed.mX, placed.mY, placed.mZ)
                        rotated = New Vector3(placed.mX, placed.mY, placed.mZ)
                    End If

                    ' The first index of each node seeds that node's local and placed boxes. The
                    ' first vertex of the whole item also seeds the item-wide boxes. Later
                    ' vertices only widen boxes through CheckBounds.
                    If index = 0 Then
                        localMin = New Vector3(coordX, coordY, coordZ)
                        localMax = New Vector3(coordX, coordY, coordZ)
                        placedMin = New Vector3(placed.mX, placed.mY, GetVectorZ(placed))
                        placedMax = New Vector3(placed.mX, placed.mY, placed.mZ)
                        If isFirstVertex Then
                            actorMin = New Vector3(placed.mX, placed.mY, placed.mZ)
                            actorMax = New Vector3(placed.mX, placed.mY, placed.mZ)
                            worldMin = New Vector3(world.mX, world.mY, GetVectorZ(world))
                            worldMax = New Vector3(GetVectorX(world), world.mY, world.mZ)
                            rotatedMin = New Vector3(rotated.mX, rotated.mY, rotated.mZ)
                            rotatedMax = New Vector3(rotated.mX, rotated.mY, rotated.mZ)
                            isFirstVertex = False
                        End If
                        ' Seed hash: the Xor of the three rounded-component hash codes of the
                        ' first vertex.
                        geometryHash = roundedX.GetHashCode() Xor roundedY.GetHashCode() Xor roundedZ.GetHashCode()
                    Else
                        ActorHelper.CheckBounds(point, localMin, localMax)
                        ActorHelper.CheckBounds(placed, placedMin, placedMax)
                        ActorHelper.CheckBounds(placed, actorMin, actorMax)
                        ActorHelper.CheckBounds(world, worldMin, worldMax)
                        ActorHelper.CheckBounds(rotated, rotatedMin, rotatedMax)
                        ' VB gives + higher precedence than Xor, so this computes (hash + hx) Xor
                        ' hy Xor hz. For example, a running hash of 10 with component hashes 3, 5
                        ' and 6 gives 13 Xor 5 = 8, then 8 Xor 6 = 14. The result depends on index
                        ' order, so the same shape indexed differently hashes differently.
                        geometryHash = geometryHash + roundedX.GetHashCode() Xor roundedY.GetHashCode() Xor roundedZ.GetHashCode()
                    End If
                    index += 1
                Loop

                ' A node whose raw local box fails CheckActorDimensions keeps no own geometry and
                ' loses its 3D item key, but its hash still counts toward totalHash.
                If Not CheckActorDimensions(model, localMin.mX, localMax.mX, localMin.mY, localMax.mY, GetVectorZ(localMin), localMax.mZ) Then
                    node.SetHasOwnGeometry(False)
                    CType(node, GeometryContext).SetItemKey3D(Nothing)
                Else
                    ' The rounded box (min x, y, z then max x, y, z), the node's vertex count and
                    ' the hash together form the similarity key.
                    roundedBounds(0) = Math.Round(localMin.mX, decimals)
                    roundedBounds(1) = Math.Round(localMin.mY, decimals)
                    roundedBounds(2) = Math.Round(GetVectorZ(localMin), decimals)
                    roundedBounds(3) = Math.Round(localMax.mX, decimals)
                    roundedBounds(4) = RoundValue(localMax.mY, decimals)
                    roundedBounds(5) = Math.Round(localMax.mZ, decimals)
                    similar = New SimilarReferenceGeometry(roundedBounds, node.GetVertexCount(), geometryHash)

                    Dim context As GeometryContext = CType(node, GeometryContext)
                    Dim itemKey As Geometry3DItemKey = Nothing
                    ' A hit means a shape with the same key already has a 3D item key: the node
                    ' takes that key, gives up its own geometry and gets no bounds stored. A miss
                    ' stores the node's local and placed boxes, its hash and the key itself.
                    If ItemKeyByGeometry.TryGetValue(similar, itemKey) Then
                        context.SetItemKey3D(itemKey)
                        node.SetHasOwnGeometry(False)
                    Else
                        context.SetLocalBounds(New AxisAlignedBoundingBox(localMin.mX, localMin.mY, GetVectorZ(localMin),
                                                                          localMax.mX, localMax.mY, GetVectorZ(localMax)))
                        context.SetPlacedBounds(New AxisAlignedBoundingBox(GetVectorX(placedMin), GetVectorY(placedMin), placedMin.mZ,
                                                                           placedMax.mX, placedMax.mY, placedMax.mZ))
                        context.SetGeometryHash(geometryHash)
                        context.SetSimilarGeometry(similar)
                    End If
                End If
                ' Added for every node that has elements, whether or not it passed the size check
                ' or matched an existing key.
                totalHash += geometryHash
            Next

            ' When any node lacked elements or there were no nodes, the item-level bounds are left
            ' untouched. The result is True in the first case and False in the second.
            If Not hasGeometry OrElse Not hasNodes Then
                Return hasNodes
            End If

            ' actorMin stays Nothing only if no vertex was read. That case, or an overall placed
            ' box rejected by AreCoordinatesEquivalent, invalidates the item, clears its reference
            ' geometry and returns False.
            If actorMin Is Nothing OrElse Not AreCoordinatesEquivalent(model, GetVectorX(actorMin), actorMax.mX, actorMin.mY, actorMax.mY, actorMin.mZ, actorMax.mZ) Then
                item.SetIsValid(False)
                item.SetReferenceGeometry(Nothing)
                Return False
            End If

            ' Actor bounds come from placed coordinates, world bounds from the full item transform
            ' and rotated bounds from its rotation matrix alone.
            item.SetActorBounds(New AxisAlignedBoundingBox(actorMin.mX, actorMin.mY, actorMin.mZ,
                                                           actorMax.mX, actorMax.mY, actorMax.mZ))
            item.SetWorldBounds(New AxisAlignedBoundingBox(worldMin.mX, GetVectorY(worldMin), worldMin.mZ,
                                                           worldMax.mX, GetVectorY(worldMax), worldMax.mZ))
            item.SetRotatedBounds(New AxisAlignedBoundingBox(rotatedMin.mX, GetVectorY(rotatedMin), rotatedMin.mZ,
                                                             rotatedMax.mX, rotatedMax.mY, rotatedMax.mZ))
            item.SetTotalHash(totalHash)
            ' hasNodes is necessarily True at this point.
            Return hasNodes
        End Function

        ''' <summary>
        ''' Mesh-node counterpart of ComputeActorBounds, with the same transform resolution and
        ''' hashing. It reads vertices in storage order with a fixed stride of three instead of
        ''' through indices, and skips nodes with no vertices. It checks sizes with
        ''' ActorHelper.CheckDimensions, stores results on AppearanceBinding nodes and does no
        ''' similarity lookup. It writes nothing to the item itself. The result is True whenever the
        ''' item has at least one mesh node, even if every node is empty.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function ComputeMeshBounds(ByVal model As Model, ByVal item As GeometryItem, ByVal decimals As Integer) As Boolean

            Dim roundedX As Double, roundedY As Double, roundedZ As Double
            Dim coordX As Double, coordY As Double, coordZ As Double
            Dim localMin As Vector3 = Nothing, localMax As Vector3 = Nothing
            Dim placedMin As Vector3 = Nothing, placedMax As Vector3 = Nothing
            Dim meshMin As Vector3 = Nothing, meshMax As Vector3 = Nothing
            Dim worldMin As Vector3 = Nothing, worldMax As Vector3 = Nothing
            Dim rotatedMin As Vector3 = Nothing, rotatedMax As Vector3 = Nothing
            Dim index As Integer = 0
            Dim stride As Integer = 0
            Dim totalHash As Long = 0
            Dim nodeTransform As Matrix4 = Nothing
            Dim itemTransform As Matrix4 = Nothing
            Dim placement As Matrix4 = Nothing
            Dim rotation As Matrix4 = Nothing
            Dim itemIsIdentity As Boolean = False
            Dim isFirstVertex As Boolean
            Dim hasNodes As Boolean
            Dim roundedBounds As Double()
            Dim geometryHash As Long
            Dim nodeIsIdentity As Boolean
            Dim point As Vector3, placed As Vector3, world As Vector3, rotated As Vector3

            itemTransform = item.GetTransform()
            If itemTransform IsNot Nothing Then
                rotation = itemTransform.GetRotationMatrix()
                If ActorHelper.IsIdentityMatrix(itemTransform.Get()) Then
                    itemIsIdentity = True
                End If
            End If
            ' The mesh placement plays the role the actor placement plays above and is likewise
            ' kept only when not identity.
            If item.GetMeshPlacement() IsNot Nothing AndAlso Not ActorHelper.IsIdentityMatrix(item.GetMeshPlacement().Get()) Then
                placement = item.GetMeshPlacement()
            End If

            ' Mesh coordinates are read as plain x, y, z triples with no interleaved normals.
            stride = 3
            isFirstVertex = True
            hasNodes = False

            For Each node As ActorNode In item.GetMeshNodes()
                index = 0
                roundedBounds = New Double(5) {}
                geometryHash = 0
                hasNodes = True
                ' hasNodes is already True, so an item whose mesh nodes are all empty still
                ' returns True.
                If node.GetVertexCount() = 0 Then
                    Continue For
                End If
                nodeIsIdentity = False

                nodeTransform = node.GetLocalTransform()
                If nodeTransform IsNot Nothing Then
                    If ActorHelper.IsIdentityMatrix(nodeTransform.Get()) Then
                        If placement IsNot Nothing Then
                            nodeTransform = placement
                        Else
                            nodeIsIdentity = True
                        End If
                    ElseIf placement IsNot Nothing Then
                        ' The placement is prefixed with the matrix operator, in the same order as
                        ' MultiplyMatrices(placement, local) in the actor path.
                        nodeTransform = placement * nodeTransform
                    End If
                ElseIf placement IsNot Nothing Then
                    nodeTransform = placement
                End If

                ' Each vertex is visited once in storage order, so vertex 2, for example, reads
                ' coordinate positions 6, 7 and 8.
                Do While index < node.GetVertexCount()
                    coordX = node.GetCoordinates()(index * stride)
                    coordY = node.GetCoordinates()(index * stride + 1)
                    coordZ = node.GetCoordinates()(index * stride + 2)
                    roundedX = Math.Round(coordX, decimals)
                    roundedY = Math.Round(coordY, decimals)
                    roundedZ = Math.Round(coordZ, decimals)
                    point = New Vector3(coordX, coordY, coordZ)

                    If nodeTransform IsNot Nothing AndAlso Not nodeIsIdentity Then
                        placed = point * nodeTransform
                    Else
                        placed = New Vector3(coordX, coordY, coordZ)
                    End If
                    If itemTransform Is Nothing OrElse itemIsIdentity Then
                        world = New Vector3(placed.mX, placed.mY, placed.mZ)
                        rotated = New Vector3(placed.mX, placed.mY, placed.mZ)
                    Else
                        world = placed * itemTransform
                        rotated = CType(TransformVector(placed, rotation), Vector3)
                    End If

                    If index = 0 Then
                        localMin = New Vector3(coordX, coordY, coordZ)
                        localMax = New Vector3(coordX, coordY, coordZ)
                        placedMin = New Vector3(placed.mX, placed.mY, placed.mZ)
                        placedMax = New Vector3(placed.mX, placed.mY, placed.mZ)
                        If isFirstVertex Then
                            meshMin = New Vector3(placed.mX, placed.mY, placed.mZ)
                            meshMax = New Vector3(placed.mX, placed.mY, placed.mZ)
                            worldMin = New Vector3(world.mX, GetVectorY(world), world.mZ)
                            worldMax = New Vector3(world.mX, world.mY, world.mZ)
                            rotatedMin = New Vector3(rotated.mX, rotated.mY, rotated.mZ)
                            rotatedMax = New Vector3(rotated.mX, rotated.mY, rotated.mZ)
                            isFirstVertex = False
                        End If
                        geometryHash = roundedX.GetHashCode() Xor roundedY.GetHashCode() Xor roundedZ.GetHashCode()
                    Else
                        ActorHelper.CheckBounds(point, localMin, localMax)
                        ActorHelper.CheckBounds(placed, placedMin, placedMax)
                        ActorHelper.CheckBounds(placed, meshMin, meshMax)
                        ActorHelper.CheckBounds(world, worldMin, worldMax)
                        ActorHelper.CheckBounds(rotated, rotatedMin, rotatedMax)
                        ' Same precedence as the actor path: (hash + hx) Xor hy Xor hz, so the
                        ' hash depends on vertex order.
                        geometryHash = geometryHash + roundedX.GetHashCode() Xor roundedY.GetHashCode() Xor roundedZ.GetHashCode()
                    End If
                    index += 1
                Loop

                ' A failed size check drops the node's own geometry and its 2D item key; its hash
                ' still adds to totalHash.
                If Not ActorHelper.CheckDimensions(model, GetVectorX(localMin), localMax.mX, localMin.mY, localMax.mY, GetVectorZ(localMin), GetVectorZ(localMax)) Then
                    node.SetHasOwnGeometry(False)
                    CType(node, AppearanceBinding).SetItemKey2D(Nothing)
                Else
                    roundedBounds(0) = Math.Round(localMin.mX, decimals)
                    roundedBounds(1) = Math.Round(localMin.mY, decimals)
                    roundedBounds(2) = Math.Round(localMin.mZ, decimals)
                    roundedBounds(3) = RoundValue(localMax.mX, decimals)
                    roundedBounds(4) = Math.Round(localMax.mY, decimals)
                    roundedBounds(5) = Math.Round(localMax.mZ, decimals)

                    ' Unlike actor nodes, mesh nodes always get their bounds and hash stored, with
                    ' no shared-key lookup.
                    Dim binding As AppearanceBinding = CType(node, AppearanceBinding)
                    binding.SetLocalBounds(New AxisAlignedBoundingBox(localMin.mX, localMin.mY, localMin.mZ,
                                                                      localMax.mX, localMax.mY, localMax.mZ))
                    binding.SetPlacedBounds(New AxisAlignedBoundingBox(placedMin.mX, GetVectorY(placedMin), placedMin.mZ,
                                                                       placedMax.mX, placedMax.mY, placedMax.mZ))
                    binding.SetGeometryHash(geometryHash)
                End If
                totalHash += geometryHash
            Next

            Return hasNodes
        End Function

        ''' <summary>
        ''' Looks up a previously built item for a model and similarity key. Returns True only when
        ''' the chosen bucket holds a cache for modelKey and that cache contains geometry; item is
        ''' then the cached entry.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function TryGetCachedItem(ByVal modelKey As Long, ByVal geometryKey As Long,
                                                 ByVal geometry As SimilarReferenceGeometry, ByRef item As GeometryItem) As Boolean
            Dim bucket As Integer
            Dim cache As ConcurrentDictionary(Of SimilarReferenceGeometry, GeometryItem) = Nothing

            ' The bucket lies between 0 and 254; for example, geometryKey -1000 gives 1000 Mod 255
            ' = 235. Math.Abs throws OverflowException for Long.MinValue.
            bucket = CInt(Math.Abs(geometryKey) Mod 255L)
            ' Dictionary.TryGetValue sets cache to Nothing when this bucket has no entry for the
            ' model, which the next check relies on.
            GeometryCacheByModel(bucket).TryGetValue(modelKey, cache)
            ' When the model cache is missing, item is returned unchanged. When only the geometry
            ' is missing, ConcurrentDictionary.TryGetValue sets item to Nothing.
            If cache IsNot Nothing AndAlso cache.TryGetValue(geometry, item) Then
                Return True
            End If
            Return False
        End Function

    End Class
End Namespace
