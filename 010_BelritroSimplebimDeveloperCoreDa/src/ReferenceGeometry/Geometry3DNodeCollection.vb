Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace ReferenceGeometry
''' <summary>
''' Represents the collection of all <see cref="Geometry3DNodeBase"/>-derived nodes that belong to a specific reference geometry <see cref="Actor3D"/>.
''' </summary>
Public Class Geometry3DNodeCollection
    Implements IEnumerable(Of Geometry3DNodeBase)
    ''' <summary>
    ''' The reference geometry that holds this collection.
    ''' </summary>
    Private ReferenceGeometry As ReferenceGeometry3D
    ''' <summary>
    ''' The dictionary holding all nodes.
    ''' </summary>
    Private NodeDictionary As Dictionary(Of Integer, Geometry3DNodeBase)
    ''' <summary>
    ''' The dictionary that holds a hashset for each <see cref="Geometry3DNodeBase.IsIdenticalHash"/>.
    ''' Used for finding identical nodes.
    ''' </summary>
    Private HashCheckDictionary As Dictionary(Of Integer, HashSet(Of Integer))

    ''' <summary>
    ''' Creates a new instance of the class <see cref="Geometry3DNodeCollection"/>.
    ''' </summary>
    ''' <param name="parent">The reference geometry that holds this collection.</param>
    Friend Sub New(parent As ReferenceGeometry3D)
        ReferenceGeometry = parent
        NodeDictionary = New Dictionary(Of Integer, Geometry3DNodeBase)()
        HashCheckDictionary = New Dictionary(Of Integer, HashSet(Of Integer))()
    End Sub
    ''' <summary>
    ''' The reference geometry that holds this collection.
    ''' </summary>
    Friend Function GetReferenceGeometry() As ReferenceGeometry3D
        Return ReferenceGeometry
    End Function
    ''' <summary>
    ''' Gets the node corresponding to the given key value.
    ''' </summary>
    ''' <param name="keyValue">The key of the node to be returned.</param>
    ''' <exception cref="ArgumentOutOfRangeException">
    '''  Thrown when a node with the given <paramref name="keyValue"/> cannot be found within the reference geometry.
    ''' </exception>
    <CLSCompliant(False)>
    Default Public ReadOnly Property Item(keyValue As Integer) As Geometry3DNodeBase
        Get
            ' Looks up by raw key value. A missing key throws instead of returning Nothing, so use
            ' TryGetNode when the key may be absent.
            Return NodeDictionary(keyValue)
        End Get
    End Property

    ''' <summary>
    ''' Returns the <see cref="Geometry3DNodeBase"/> associated with the given node key.
    ''' </summary>
    ''' <param name="key">The key of the node to be returned.</param>
    ''' <exception cref="ArgumentOutOfRangeException">
    '''  Thrown when a node with the given <paramref name="key"/> cannot be found within the reference geometry.
    ''' </exception>
	<CLSCompliant(False)>
    Public Function GetItem(key As Geometry3DNodeKey) As Geometry3DNodeBase
        Return NodeDictionary(key.Value)
    End Function
    ''' <summary>
    ''' Gets the node corresponding to the given key value.
    ''' </summary>
    ''' <param name="key">The key of the node to be returned.</param>
    ''' <param name="node">
	'''   When this method returns <c>true</c>, thenthis parameter holds the requested node. This parameter is passed uninitialized.
	''' </param>
	''' <returns>
	'''   <c>true</c>, when a node with the given <paramref name="key"/> was found;
	'''   <c>false</c>, otherwise.
	''' </returns>
	<CLSCompliant(False)> 
	Public Function TryGetNode(key As Geometry3DNodeKey, ByRef node As Geometry3DNodeBase) As Boolean
		' Returns False for a missing key instead of throwing.
		Return NodeDictionary.TryGetValue(key.Value, node)
	End Function
    ''' <summary>
    ''' Returns a value indicating, whether a node with the given key value is contained in this collection.
    ''' </summary>
    ''' <param name="keyValue">The key of the node in question.</param>
    Public Function Contains(keyValue As Integer) As Boolean
        Return NodeDictionary.ContainsKey(keyValue)
    End Function
    ''' <summary>
    ''' Returns a value indicating, whether a node with the given key is contained in this collection.
    ''' </summary>
    ''' <param name="key">The key of the node in question.</param>
    Public Function Contains(key As Geometry3DNodeKey) As Boolean
        Return NodeDictionary.ContainsKey(key.Value)
    End Function
    ''' <summary>
    ''' Returns the number of nodes contained in this collection.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return NodeDictionary.Count
        End Get
    End Property

    ''' <summary>
    ''' Removes all nodes from this reference geometry that are not connected to
    ''' any of the <see cref="Actor3D"/> nodes.
    ''' </summary>
    Public Function Purge() As Integer
        ' Every node starts marked False. The actors then set the entries they keep, and whatever
        ' is still False afterwards is removed.
        Dim candidates As Dictionary(Of Geometry3DNodeBase, Boolean) = New Dictionary(Of Geometry3DNodeBase, Boolean)(Me.NodeDictionary.Count)

        Dim node As Geometry3DNodeBase
        Dim removedCount As Integer = 0
        For Each item As KeyValuePair(Of Integer, Geometry3DNodeBase) In Me.NodeDictionary
            ' Same node as item.Value, fetched again by key.
            node = Me.NodeDictionary(item.Key)
            candidates.Add(node, False)
        Next

        ' With no actors nothing is marked, so every node of this collection is removed.
        For Each act In ReferenceGeometry.Actors
            act.CollectGeometryNodes(candidates)
        Next

        ' The loop runs over the separate candidates dictionary and not NodeDictionary, so
        ' removing from NodeDictionary inside it does not invalidate the enumeration.
        For Each item As KeyValuePair(Of Geometry3DNodeBase, Boolean) In candidates
            If item.Value = False Then
                ' The node leaves the hash check groups as well as the node dictionary. Otherwise
                ' TryGetIdenticalNode would still hold its key value.
                Me.UnwireHashCheck(item.Key.IsIdenticalHash, item.Key.KeyValue)
                Me.NodeDictionary.Remove(item.Key.KeyValue)
                removedCount += 1
            End If
        Next
        ' The engine collection receives the same map, including the entries marked as retained.
        Me.ReferenceGeometry.GeometryItems.DoPurge(candidates)
        ' Only nodes removed from this collection are counted, not whatever DoPurge removes.
        Return removedCount 
    End Function
	
    ''' <summary>
    ''' Shared by every collection in the process, so node keys are unique across all reference
    ''' geometries and not only within this one. Two collections never hand out the same key while
    ''' this counter is only raised.
    ''' </summary>
    Private Shared SharedCounter As Integer
    ''' <summary>
    ''' Only raises the counter and ignores smaller or equal values. After a saved node with key 50
    ''' is loaded, the next GetNewKey returns at least 51, so new nodes cannot take a loaded key.
    ''' </summary>
    Friend Shared Sub SetCounter(val As Integer)
            If val > Geometry3DNodeCollection.SharedCounter Then
			Dim isTaken As Boolean = False
			Dim spinlock As New Threading.SpinLock()

			Try
				spinlock.Enter(isTaken)

				Dim current As Integer = Geometry3DNodeCollection.SharedCounter
				Do While val > current
					Dim seen As Integer = Threading.Interlocked.CompareExchange(Geometry3DNodeCollection.SharedCounter, val, current)
					If seen = current Then Exit Do
					current = seen
				Loop

			Finally
				If isTaken Then spinlock.Exit()
			End Try
		End If
	End Sub

    ''' <summary>
    ''' Increments the shared counter and returns the new value. A fresh counter gives 1 first, and
    ''' after SetCounter(10) the next key is 11.
    ''' </summary>
    Friend Shared Function GetNewKey() As Integer
        Dim val As Integer
		Dim isTaken As Boolean = False
		Dim spinlock As New Threading.SpinLock()

		Try
			spinlock.Enter(isTaken)
			val = Threading.Interlocked.Increment(Geometry3DNodeCollection.SharedCounter)
		Finally
			If isTaken Then spinlock.Exit()
		End Try
		Return val
	End Function

    Friend Sub AddNode(n As Geometry3DNodeBase)
        ' Nodes whose IsConnected is True are skipped without notice. Otherwise a key value
        ' already present makes Dictionary.Add throw before the hash check is wired.
        If Not n.IsConnected Then
            NodeDictionary.Add(n.KeyValue, n)
            WireHashCheck(n)
        End If
    End Sub

    ''' <summary>
    ''' Groups node key values by IsIdenticalHash. Equal hashes do not prove identical geometry, so
    ''' a group only narrows the search and IsIdentical decides. HashSet.Add ignores a key value
    ''' that is already in the group.
    ''' </summary>
    ''' <summary>
    ''' Stores a mesh (vertices with or without normals, triangles, face loops and face vertices)
    ''' as a new geometry item of the reference geometry and returns it (written for part 010 from
    ''' Geometry3DBranchNode.AddChildLeafNode). Conceptual face indices are not kept.
    ''' </summary>
    Friend Function CreateTriangleItem(vertices As Double(), triangles As Integer(), faceIndices As Integer(), conceptualFaceIndices As Integer(), faceVertices As Double(),
                                       vertexCount As Integer, triangleCount As Integer, faceIndicesCount As Integer, conceptualFaceIndicesCount As Integer, faceVerticesCount As Integer,
                                       verticesHaveNormals As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Long) As ReferencePnTNGeometry
        Dim item As New ReferencePnTNGeometry()
        If verticesHaveNormals Then
            item.SetGeometryWithNormals(vertices, triangles, faceIndices, faceVertices, vertexCount, triangleCount, faceIndicesCount, faceVerticesCount, aabb, hashcode)
        Else
            item.SetGeometry(vertices, triangles, faceIndices, faceVertices, vertexCount, triangleCount, faceIndicesCount, faceVerticesCount, aabb, hashcode)
        End If
        Me.ReferenceGeometry.GeometryItems.Add(item, -1)
        Return item
    End Function

    ''' <summary>
    ''' A connected leaf node of this collection showing a new geometry item made from the mesh.
    ''' </summary>
    Friend Function CreateTriangleLeafNode(vertices As Double(), triangles As Integer(), faceIndices As Integer(), conceptualFaceIndices As Integer(), faceVertices As Double(),
                                           vertexCount As Integer, triangleCount As Integer, faceIndicesCount As Integer, conceptualFaceIndicesCount As Integer, faceVerticesCount As Integer,
                                           verticesHaveNormals As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Long) As Geometry3DLeafNode
        Dim item As ReferencePnTNGeometry = CreateTriangleItem(vertices, triangles, faceIndices, conceptualFaceIndices, faceVertices, vertexCount, triangleCount,
                                                               faceIndicesCount, conceptualFaceIndicesCount, faceVerticesCount, verticesHaveNormals, aabb, hashcode)
        Return Me.CreateAddLeafGeometry3DNode(New Geometry3DItemKey(item.KeyValue))
    End Function

    ''' <summary>
    ''' Adds a node that connects itself (Geometry3DNodeBase.Connect), as the Create* functions add
    ''' theirs (written for part 010 from that call).
    ''' </summary>
    Friend Sub Add(n As Geometry3DNodeBase)
        NodeDictionary.Add(n.KeyValue, n)
        Me.WireHashCheck(n)
    End Sub

    Friend Sub WireHashCheck(n As Geometry3DNodeBase)
        Dim h As HashSet(Of Integer) = Nothing
        If HashCheckDictionary.TryGetValue(n.IsIdenticalHash, h) = False Then
            h = New HashSet(Of Integer)()
            HashCheckDictionary.Add(n.IsIdenticalHash, h)
        End If
        h.Add(n.KeyValue)

    End Sub

    ''' <summary>
    ''' An empty group is removed so the dictionary holds no hash without nodes. An unknown hash or
    ''' key value is ignored.
    ''' </summary>
    Friend Sub UnwireHashCheck(isIdenticalHash As Integer, keyValue As Integer)
        Dim h As HashSet(Of Integer) = Nothing
        If HashCheckDictionary.TryGetValue(isIdenticalHash, h) = True Then
            h.Remove(keyValue)
            If h.Count = 0 Then
                Me.HashCheckDictionary.Remove(isIdenticalHash)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Tries to find a node from this collection holds identical <see cref="Geometry3D"/> as the one given.
    ''' </summary>
    ''' <param name="node">The node the find the identical node for.</param>
    ''' <param name="identicalNode">When this method returns <c>true</c>, thenthis parameter holds the requested node. This parameter is passed uninitialized.</param>
    ''' <returns>
    '''   <c>true</c>, when a node with an identical geometry (no property or attribute comparison) 
    '''          was found;
    '''   <c>false</c>, otherwise.
    ''' </returns>
    <CLSCompliant(False)>
    Public Function TryGetIdenticalNode(node As Geometry3DNodeBase, ByRef identicalNode As Geometry3DNodeBase) As Boolean
        'We take the identical hash of the node.
        'We then check whether other nodes exist in the hash check dictionary, i.e. 
        'whether this hash has previously been used.
        'If so, we run through these previous nodes and check identity.
        'If identity matches, then we have a match.
        'Otherwise we do not have a match.
        Dim ret As Boolean = False
        Dim nodeHashSet As HashSet(Of Integer) = Nothing
        Dim candidate As Geometry3DNodeBase = Nothing
        ' Only nodes in the same hash group are compared, which avoids testing every node. A group
        ' key value with no node in NodeDictionary is skipped.
        If Me.HashCheckDictionary.TryGetValue(node.IsIdenticalHash, nodeHashSet) = True Then
            For Each keyValue As Integer In nodeHashSet
                If Me.NodeDictionary.TryGetValue(keyValue, candidate) = True Then
                    ' The first match in HashSet enumeration order wins. That order is not
                    ' defined, so with several identical nodes which one is returned can vary.
                    If node.IsIdentical(candidate) Then
                        identicalNode = candidate
                        ret = True
                        Exit For
                    End If
                End If
            Next
        End If
        ' On False, identicalNode is not assigned and keeps whatever the caller passed.
        Return ret
    End Function

    ''' <summary>
    ''' Adds a new and empty <see cref="Geometry3DBranchNode"/> to this collection and returns it.
    ''' </summary>
    Friend Function CreateAddBranchNode() As Geometry3DBranchNode
        ' Branch nodes are created empty, and each gets a new key from the shared counter.
        Dim n As Geometry3DBranchNode = New Geometry3DBranchNode(GetNewKey(), Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        Me.WireHashCheck(n)
        Return n
    End Function
    ''' <summary>
    ''' Adds a new <see cref="Geometry3DTransformationNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="values">The <see cref="Matrix3D"/> values to be used for the node.</param>
    Friend Function CreateAddTransformationGeometry3DNode(values As Double()) As Geometry3DTransformationNode
        Dim n As Geometry3DTransformationNode = New Geometry3DTransformationNode(GetNewKey(), values, Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        Me.WireHashCheck(n)
        Return n
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="key">The <see cref="Geometry3DItemKey"/> to be used for the node.</param>
    Friend Function CreateAddLeafGeometry3DNode(key As Geometry3DItemKey) As Geometry3DLeafNode
        Dim n As Geometry3DLeafNode = New Geometry3DLeafNode(GetNewKey(), key.Value, Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        Me.WireHashCheck(n)
        Return n
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="vertices">The vertices of the geometry to be added.</param>
    ''' <param name="indices">The indices of the geometry to be added.</param>
    ''' <param name="vertexCount">The number of vertices.</param>
    ''' <param name="indexCount">The number of indices.</param>
    ''' <param name="isPolyFace">A flag indicating, whether "IsPolyFace".</param>
    Friend Function CreateAddLeafGeometry3DNode(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer, isPolyFace As Boolean) As Geometry3DLeafNode
        ' The geometry is stored first, and the leaf node refers to it through the storage key
        ' value. If validation throws, no node key is taken and nothing is added.
        Dim key As Geometry3DItemKey = GeometryItemCreator(vertices, indices, vertexCount, indexCount, isPolyFace)
        Dim n As Geometry3DLeafNode = New Geometry3DLeafNode(GetNewKey(), key.Value, Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        Me.WireHashCheck(n)
        Return n
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="vertices">The vertices of the geometry to be added.</param>
    ''' <param name="indices">The indices of the geometry to be added.</param>
    ''' <param name="vertexCount">The number of vertices.</param>
    ''' <param name="indexCount">The number of indices.</param>
    ''' <param name="isPolyFace">A flag indicating, whether "IsPolyFace".</param>
    ''' <param name="aabb">The axis-aligned bounding box of the geometry to be added.</param>
    ''' <param name="aabbHash">The hash-code of the axis-aligned bounding box of the geometry to be added.</param>
    Friend Function CreateAddLeafGeometry3DNode(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer, isPolyFace As Boolean, aabb As AxisAlignedBoundingBox, aabbHash As Long) As Geometry3DLeafNode
        Dim n As Geometry3DLeafNode
        Dim key As Geometry3DItemKey = GeometryItemCreator(vertices, indices, vertexCount, indexCount, isPolyFace, aabb, aabbHash)
        n = New Geometry3DLeafNode(GetNewKey(), key.Value, Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        Me.WireHashCheck(n)
        Return n
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="vertices">The vertices of the geometry to be added.</param>
    ''' <param name="indices">The indices of the geometry to be added.</param>
    ''' <param name="indicesAlt">The alternative indices of the geometry to be added.</param>
    ''' <param name="vertexCount">The number of vertices.</param>
    ''' <param name="indexCount">The number of indices.</param>
    ''' <param name="indexCountAlt">The number of alternative indices.</param>
    ''' <param name="isPolyFace">A flag indicating, whether "IsPolyFace".</param>
    ''' <param name="aabb">The axis-aligned bounding box of the geometry to be added.</param>
    ''' <param name="aabbHash">The hash-code of the axis-aligned bounding box of the geometry to be added.</param>
    Friend Function CreateAddLeafGeometry3DNode(vertices As Double(), indices As Integer(), indicesAlt As Integer(), _
                                              vertexCount As Integer, indexCount As Integer, _
                                              indexCountAlt As Integer, _
                                              isPolyFace As Boolean, aabb As AxisAlignedBoundingBox, aabbHash As Long) As Geometry3DLeafNode
        Dim n As Geometry3DLeafNode
        Dim key As Geometry3DItemKey = GeometryItemCreator(vertices, indices, indicesAlt, _
                                                           vertexCount, indexCount, _
                                                           indexCountAlt, _
                                                           isPolyFace, aabb, aabbHash)
        n = New Geometry3DLeafNode(GetNewKey(), key.Value, Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        Me.WireHashCheck(n)

        Return n
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="vertices">The vertices of the geometry to be added.</param>
    ''' <param name="indices">The indices of the geometry to be added.</param>
    ''' <param name="indicesAlt">The alternative indices of the geometry to be added.</param>
    ''' <param name="vertexNormals">The vertex normals of the geometry to be added.</param>
    ''' <param name="vertexCount">The number of vertices.</param>
    ''' <param name="indexCount">The number of indices.</param>
    ''' <param name="indexCountAlt">The number of alternative indices.</param>
    ''' <param name="normalCount">The number of normals.</param>
    ''' <param name="isPolyFace">A flag indicating, whether "IsPolyFace".</param>
    ''' <param name="aabb">The axis-aligned bounding box of the geometry to be added.</param>
    ''' <param name="aabbHash">The hash-code of the axis-aligned bounding box of the geometry to be added.</param>
    Friend Function CreateAddLeafGeometry3DNode(vertices As Double(), indices As Integer(), indicesAlt As Integer(), _
                                              vertexNormals As Double(), _
                                              vertexCount As Integer, indexCount As Integer, _
                                              indexCountAlt As Integer, normalCount As Integer, _
                                              isPolyFace As Boolean, aabb As AxisAlignedBoundingBox, aabbHash As Long) As Geometry3DLeafNode
        Dim n As Geometry3DLeafNode
        ' The storage from GeometryCreator is reduced to its key value, and the leaf node holds
        ' only that value.
        Dim key As Geometry3DItemKey = New Geometry3DItemKey(GeometryCreator(vertices, indices, indicesAlt, _
                                                                             vertexNormals, _
                                                                             vertexCount, indexCount, _
                                                                             indexCountAlt, normalCount, _
                                                                             isPolyFace, aabb, aabbHash).GetKeyValue())
        n = New Geometry3DLeafNode(GetNewKey(), key.Value, Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        Me.WireHashCheck(n)

        Return n
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="vertices">The vertices of the geometry to be added.</param>
    ''' <param name="indices">The indices of the geometry to be added.</param>
    ''' <param name="indicesAlt">The alternative indices of the geometry to be added.</param>
    ''' <param name="polyFaceIndices">The poly face indices of the geometry to be added.</param>
    ''' <param name="vertexNormals">The vertex normals of the geometry to be added.</param>
    ''' <param name="vertexCount">The number of vertices.</param>
    ''' <param name="indexCount">The number of indices.</param>
    ''' <param name="indexCountAlt">The number of alternative indices.</param>
    ''' <param name="polyFaceCount">The number of poly faces.</param>
    ''' <param name="normalCount">The number of normals.</param>
    ''' <param name="isPolyFace">A flag indicating, whether "IsPolyFace".</param>
    ''' <param name="aabb">The axis-aligned bounding box of the geometry to be added.</param>
    ''' <param name="aabbHash">The hash-code of the axis-aligned bounding box of the geometry to be added.</param>
    Friend Function CreateAddLeafGeometry3DNode(vertices As Double(), indices As Integer(), indicesAlt As Integer(), _
                                              polyFaceIndices As Integer(), vertexNormals As Double(), _
                                              vertexCount As Integer, indexCount As Integer, _
                                              indexCountAlt As Integer, polyFaceCount As Integer, normalCount As Integer, _
                                              isPolyFace As Boolean, aabb As AxisAlignedBoundingBox, aabbHash As Long) As Geometry3DLeafNode
        Dim n As Geometry3DLeafNode
        ' The storage from GeometryCreator is reduced to its key value, and the leaf node holds
        ' only that value.
        Dim key As Geometry3DItemKey = New Geometry3DItemKey(GeometryCreator(vertices, indices, indicesAlt, _
                                                                             polyFaceIndices, vertexNormals, _
                                                                             vertexCount, indexCount, _
                                                                             indexCountAlt, polyFaceCount, normalCount, _
                                                                             isPolyFace, aabb, aabbHash).GetKeyValue())
        n = New Geometry3DLeafNode(GetNewKey(), key.Value, Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        Me.WireHashCheck(n)

        Return n
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="triangleEnumerable">An enumerable of <see cref="Triangle3D"/> to be added.</param>
    ''' <param name="triangleOffset">The triangle offset.</param>
    Friend Function CreateAddLeafGeometry3DNode(triangleEnumerable As IEnumerable(Of Triangle3D), triangleOffset As Integer) As Geometry3DLeafNode
        ' Forwards with -1 as the expected triangle count and passes triangleOffset unchanged.
        Return CreateAddLeafGeometry3DNode(-1, triangleEnumerable, triangleOffset)
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="expectedTriangleCount">The expected number of triangles.</param>
    ''' <param name="triangleEnumerable">An enumerable of <see cref="Triangle3D"/> to be added.</param>
    ''' <param name="triangleOffset">The triangle offset.</param>
    Friend Function CreateAddLeafGeometry3DNode(expectedTriangleCount As Integer, triangleEnumerable As IEnumerable(Of Triangle3D), triangleOffset As Integer) As Geometry3DLeafNode
        Dim n As Geometry3DLeafNode
        Dim key As Geometry3DItemKey = GeometryItemCreator(triangleEnumerable, triangleOffset)
        n = New Geometry3DLeafNode(GetNewKey(), key.Value, Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        WireHashCheck(n)

        Return n
    End Function


    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="triangleEnumerable">An enumerable of <see cref="Triangle3DWithNormals"/> to be added.</param>
    ''' <param name="triangleOffset">The triangle offset.</param>
    Friend Function CreateAddLeafGeometry3DNode(triangleEnumerable As IEnumerable(Of Triangle3DWithNormals), triangleOffset As Integer) As Geometry3DLeafNode
        ' Forwards with -1 as the expected triangle count and passes triangleOffset unchanged.
        Return CreateAddLeafGeometry3DNode(-1, triangleEnumerable, triangleOffset)
    End Function

    ''' <summary>
    ''' Adds a new <see cref="Geometry3DLeafNode"/> to this collection and returns it.
    ''' </summary>
    ''' <param name="expectedTriangleCount">The expected number of triangles.</param>
    ''' <param name="triangleEnumerable">An enumerable of <see cref="Triangle3DWithNormals"/> to be added.</param>
    ''' <param name="triangleOffset">The triangle offset.</param>
    Friend Function CreateAddLeafGeometry3DNode(expectedTriangleCount As Integer, triangleEnumerable As IEnumerable(Of Triangle3DWithNormals), triangleOffset As Integer) As Geometry3DLeafNode
        Dim n As Geometry3DLeafNode
        Dim key As Geometry3DItemKey = GeometryItemCreator(triangleEnumerable, triangleOffset)
        n = New Geometry3DLeafNode(GetNewKey(), key.Value, Me.ReferenceGeometry)
        NodeDictionary.Add(n.KeyValue, n)
        WireHashCheck(n)

        Return n
    End Function
    ''' <summary>
    ''' Adds a new <see cref="Geometry3DNodeBase"/>-derived node to this collection.
    ''' </summary>
    ''' <param name="br">The stream reader to be used for reading.</param>
    ''' <param name="hasTriggered">
    '''   A value indicating, whether the geometry is part of a (nested) reference (i.e. that
    '''   at least is triggered once).
    ''' </param>
    ''' <param name="targetCube">The target model/cube instance.</param>
    ''' <param name="nodeKeyMapping">The collection of node keys that is being populated during reading.</param>
    Friend Function DoReadNodes(br As StreamSectionReader, hasTriggered As Boolean, targetCube As Cube, nodeKeyMapping As Dictionary(Of Integer, Integer)) As Geometry3DNodeBase
		Dim ret As Geometry3DNodeBase = Nothing
		Dim nodeKey As Integer = br.ReadInt32()
		Dim tmpNodeType As Cube.SectionType = CType(br.ReadByte(), Cube.SectionType)
		Select Case tmpNodeType
			Case Cube.SectionType.Geometry3DBranchNode
				' The stream holds the node key as an Int32, then the node type as one byte, then
				' the Int64 section length, skipped here. Each branch must consume exactly this
				' layout before the node constructor reads its own data.
				br.ReadInt64()
				' Nodes of a triggered (nested) reference get a fresh key, because their saved
				' keys may already be in use in the target cube. The saved-to-new key pair is
				' recorded on the target cube so later references to the saved key can be
				' translated.
				If hasTriggered = True Then
					ret = New Geometry3DBranchNode(Geometry3DNodeCollection.GetNewKey(), br, ReferenceGeometry)
					targetCube.AddNodeKeyMapping(nodeKey, ret.KeyValue)
				Else
					Geometry3DNodeCollection.SetCounter(nodeKey)
					ret = New Geometry3DBranchNode(nodeKey, br, ReferenceGeometry)
				End If
			Case Cube.SectionType.Geometry3DLeafNode
				br.ReadInt64()
				If hasTriggered = True Then
					ret = New Geometry3DLeafNode(Geometry3DNodeCollection.GetNewKey(), br, ReferenceGeometry, hasTriggered, nodeKeyMapping)
					targetCube.AddNodeKeyMapping(nodeKey, ret.KeyValue)
				Else
					Geometry3DNodeCollection.SetCounter(nodeKey)
					ret = New Geometry3DLeafNode(nodeKey, br, ReferenceGeometry, hasTriggered, nodeKeyMapping)
				End If
			Case CType(65, Cube.SectionType)
				br.ReadInt64()
				If hasTriggered = True Then
					ret = New Geometry3DTransformationNode(Geometry3DNodeCollection.GetNewKey(), br, ReferenceGeometry)
					targetCube.AddNodeKeyMapping(nodeKey, ret.KeyValue)
				Else
					Geometry3DNodeCollection.SetCounter(nodeKey)
					ret = New Geometry3DTransformationNode(nodeKey, br, ReferenceGeometry)
				End If
		End Select

		' An unrecognised node type byte leaves ret as Nothing. The node is then not added, its
		' section is skipped by its stored length, and Nothing is returned to the caller.
		If ret Is Nothing Then
			br.SkipValue()
			Return ret
		Else
			' Dictionary.Add throws when the key is already present. A non-triggered stream that
			' repeats a saved key therefore fails here.
			Me.NodeDictionary.Add(ret.KeyValue, ret)
			Return ret
		End If

    End Function

    ''' <summary>
    ''' Returns the filled storage itself rather than a key, unlike the GeometryItemCreator
    ''' overloads.
    ''' </summary>
    Friend Function GeometryCreator(vertices As Double(), indices As Integer(), indicesAlt As Integer(), _
                                    vertexNormals As Double(), _
                                    vertexCount As Integer, indexCount As Integer, _
                                    indexCountAlt As Integer, normalCount As Integer, _
                                    isPolyFace As Boolean, aabb As AxisAlignedBoundingBox, _
                                    aabbHash As Long) As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage

        Dim tri As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage
        ' Validation runs before GetNewTriangleStorage, so invalid input throws before a storage
        ' is registered with the engine collection.
        CheckValidity(vertices.Length, indices.Length, indexCount, isPolyFace)
        tri = GetNewTriangleStorage()

        ' isPolyFace selects both the validity rule in CheckValidity and the storage method, so
        ' the flag must match how the arrays are laid out.
        If isPolyFace = False Then
            tri.AddTriangles(vertices, indices, indicesAlt, vertexNormals, _
                             vertexCount, indexCount, _
                             indexCountAlt, normalCount, _
                             aabb, aabbHash)
        Else
            tri.AddPolyFaces(vertices, indices, indicesAlt, vertexNormals, _
                             vertexCount, indexCount, _
                             indexCountAlt, normalCount, _
                             aabb, aabbHash)
        End If

        Return tri
    End Function

    Friend Function GeometryCreator(vertices As Double(), indices As Integer(), indicesAlt As Integer(), _
                                    polyFaceIndices As Integer(), vertexNormals As Double(), _
                                    vertexCount As Integer, indexCount As Integer, _
                                    indexCountAlt As Integer, polyFaceCount As Integer, normalCount As Integer, _
                                    isPolyFace As Boolean, aabb As AxisAlignedBoundingBox, aabbHash As Long) As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage

        Dim tri As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage
        ' Validation runs before GetNewTriangleStorage, so invalid input throws before a storage
        ' is registered with the engine collection.
        CheckValidity(vertices.Length, indices.Length, indexCount, isPolyFace)
        tri = GetNewTriangleStorage()

        If isPolyFace = False Then
            tri.AddTriangles(vertices, indices, indicesAlt, vertexNormals, _
                             vertexCount, indexCount, _
                             indexCountAlt, normalCount, _
                             aabb, aabbHash)
        Else
            ' Only the poly face path receives polyFaceIndices and polyFaceCount. The triangle
            ' path ignores them.
            tri.AddPolyFaces(vertices, indices, indicesAlt, _
                             polyFaceIndices, vertexNormals, _
                             vertexCount, indexCount, _
                             indexCountAlt, polyFaceCount, normalCount, _
                             aabb, aabbHash)
        End If

        Return tri
    End Function

    Private Function GeometryItemCreator(vertices As Double(), indices As Integer(), _
                                         vertexCount As Integer, indexCount As Integer, _
                                         isPolyFace As Boolean) As Geometry3DItemKey
        Dim tri As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage
        ' Validation runs before GetNewTriangleStorage, so invalid input throws before a storage
        ' is registered with the engine collection.
        CheckValidity(vertices.Length, indices.Length, indexCount, isPolyFace)
        tri = GetNewTriangleStorage()
        If isPolyFace = False Then
            tri.AddTriangles(vertices, indices, vertexCount, indexCount)
        Else
            tri.AddPolyFaces(vertices, indices, vertexCount, indexCount)
        End If
        Return New Geometry3DItemKey(tri.GetKeyValue())
    End Function

    Private Function GeometryItemCreator(vertices As Double(), indices As Integer(), _
                                              vertexCount As Integer, indexCount As Integer, _
                                              isPolyFace As Boolean, _
                                              aabb As AxisAlignedBoundingBox, aabbHash As Long) As Geometry3DItemKey
        Dim tri As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage
        CheckValidity(vertices.Length, indices.Length, indexCount, isPolyFace)
        tri = GetNewTriangleStorage()

        If isPolyFace = False Then
            tri.AddTriangles(vertices, indices, _
                             vertexCount, indexCount, _
                             aabb, aabbHash)
        Else
            tri.AddPolyFaces(vertices, indices, _
                             vertexCount, indexCount, _
                             aabb, aabbHash)
        End If

        Return New Geometry3DItemKey(tri.GetKeyValue())
    End Function

    Private Function GeometryItemCreator(vertices As Double(), indices As Integer(), indicesAlt As Integer(), _
                                         vertexCount As Integer, indexCount As Integer, _
                                         indexCountAlt As Integer, _
                                         isPolyFace As Boolean, aabb As AxisAlignedBoundingBox, aabbHash As Long) As Geometry3DItemKey

        Dim tri As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage
        CheckValidity(vertices.Length, indices.Length, indexCount, isPolyFace)
        tri = GetNewTriangleStorage()

        If isPolyFace = False Then
            tri.AddTriangles(vertices, indices, indicesAlt, _
                             vertexCount, indexCount, _
                             indexCountAlt, _
                             aabb, aabbHash)
        Else
            tri.AddPolyFaces(vertices, indices, indicesAlt, _
                             vertexCount, indexCount, _
                             indexCountAlt, _
                             aabb, aabbHash)
        End If

        Return New Geometry3DItemKey(tri.GetKeyValue())
    End Function

    ''' <summary>
    ''' No CheckValidity here, because the triangles arrive as structures rather than flat arrays.
    ''' </summary>
    Private Function GeometryItemCreator(triangleEnumerable As IEnumerable(Of Triangle3D), triangleOffset As Integer) As Geometry3DItemKey
        Dim tri As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage = GetNewTriangleStorage()

        tri.AddTriangleEnumerable(triangleEnumerable, triangleOffset)

        Return New Geometry3DItemKey(tri.GetKeyValue())
    End Function

    Private Function GeometryItemCreator(triangleEnumerable As IEnumerable(Of Triangle3DWithNormals), triangleOffset As Integer) As Geometry3DItemKey
        Dim tri As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage = GetNewTriangleStorage()

        tri.AddTrianglesWithNormals(triangleEnumerable, triangleOffset)

        Return New Geometry3DItemKey(tri.GetKeyValue())
    End Function


    ''' <summary>
    ''' The storage kind follows the reference geometry's resolved storage type. Array storage is
    ''' the only kind that is given the engine collection.
    ''' </summary>
    Private Function GetNewTriangleStorage() As Geometry.ITriangleStorage
        Dim tri As Belritro.Simplebim.Developer.Core.DataCube.Geometry.ITriangleStorage = Nothing
        Select Case Me.ReferenceGeometry.GeometryStorageTypeResolved
            Case GeometryStorageType.Compressed
                tri = New Geometry.TriangleCollectionBigBundleStorage()
            Case GeometryStorageType.Native
                tri = New Geometry.TriangleCollectionNativeStorage()
            Case GeometryStorageType.Array
                tri = New Geometry.TriangleCollectionArrayStorage(Me.ReferenceGeometry.GeometryItems)
			Case Else
				'No Mapping
		End Select
        ' Every new storage is registered with the engine collection here, before the caller fills
        ' it with triangles.
        Me.ReferenceGeometry.GeometryItems.add(CType(tri, Geometry3DItemBase), -1)
        Return tri
    End Function

    ''' <summary>
    ''' Checks the array sizes before any storage is created, so a rejected mesh leaves no node
    ''' behind. A Nothing array throws NullReferenceException on .Length before the checks run.
    ''' </summary>
    Private Sub CheckValidity(verticesLength As Integer, indecesLength As Integer, indexCount As Integer, isPolyFace As Boolean)
        ' Triangle input needs a whole number of coordinate triples. Twelve doubles pass (four
        ' vertices), and ten fail.
        If (verticesLength Mod 3) <> 0 AndAlso isPolyFace = False Then
            Throw New ArgumentException("Invalid number of vertices: The total number of vertex coordinates must be divisible by 3.")
        End If
        ' Poly face input needs a length divisible by 6. Twelve passes, and nine fails.
        If (verticesLength Mod 6) <> 0 AndAlso isPolyFace = True Then
            Throw New ArgumentException("Invalid number of vertices: The total number of vertex coordinates must be divisible by 6.")
        End If
        ' The count is compared as triangles of three indices each. An indexCount of 4 needs at
        ' least 12 indices, and the array may be longer.
        If indecesLength < (indexCount * 3) Then
            Throw New ArgumentException("Invalid number of indices: The total number of indices must not be less than 3 times the number of triangles")
        End If
    End Sub

    ''' <summary>
    ''' Returns an enumerator that iterates through the <see cref="Geometry3DNodeBase"/> in this collection.
    ''' </summary>
	<CLSCompliant(False)>
    Public Function GetEnumerator() As IEnumerator(Of Geometry3DNodeBase) Implements IEnumerable(Of Geometry3DNodeBase).GetEnumerator
        ' Enumerates the node dictionary values in no defined order. Adding or removing nodes
        ' during enumeration makes the enumerator throw InvalidOperationException.
        Return NodeDictionary.Values.GetEnumerator()
    End Function

    ''' <summary>
    ''' Returns an enumerator that iterates through the collection.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Releases every node deeply and then drops all references. Any later member call on this
    ''' collection throws NullReferenceException.
    ''' </summary>
    Friend Sub DeserializeDispose()
        For Each n In Me.NodeDictionary
            n.Value.Dispose()
        Next
        Me.NodeDictionary = Nothing
        Me.HashCheckDictionary = Nothing
        Me.ReferenceGeometry = Nothing
    End Sub

End Class
End Namespace
