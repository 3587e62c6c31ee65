' Represents a branch in a 3D reference-geometry node tree whose children are other branches or
' leaf nodes, and combines their geometry. Most operations recurse through the child set: the
' hash, bounding-box, leaf-collection and usage walks visit each child in turn. The mesh getters
' concatenate child arrays, shift child indices by the running vertex count, and then apply this
' branch's transformation once to the combined result. Loading from a stream is done in two steps.
' The reading constructor keeps the child keys, and SetPaired3DContent later turns them into node
' references. AppendToStreamSectionInternal writes the same count-then-keys layout back out.
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports System.Runtime.InteropServices
Imports System.Linq

Namespace ReferenceGeometry
    <CLSCompliant(False)>
    Partial Public Class Geometry3DBranchNode : Inherits Geometry3DNodeBase : Implements IEnumerable(Of Geometry3DNodeBase)

        ''' <summary>
        ''' Child set shared by every recursive walk below. Because it is a HashSet, adding a node
        ''' that is already present has no effect, and enumeration order is not insertion-defined.
        ''' It is set to Nothing by SetDisposedInternal, after which any member that touches it
        ''' throws.
        ''' </summary>
        Private m_nodes As HashSet(Of Geometry3DNodeBase)
        ''' <summary>
        ''' Child keys read from a stream that are not yet resolved. This is non-Nothing only
        ''' between the reading constructor and the first SetPaired3DContent call; the other
        ''' constructors leave it Nothing.
        ''' </summary>
        Private m_paired3DContent As List(Of Integer)

        ' Constructors written for part 010 from the calls of Geometry3DNodeCollection and of this
        ' class (the first commit holds none); modelled on Geometry3DLeafNode's.

        ''' <summary>
        ''' An empty branch of the collection, connected.
        ''' </summary>
        Friend Sub New(ByVal keyValue As Integer, ByVal referenceGeometry As ReferenceGeometry3D)
            MyBase.New(keyValue, True, referenceGeometry)
            m_nodes = New HashSet(Of Geometry3DNodeBase)
        End Sub

        ''' <summary>
        ''' An empty standalone branch with a new key, not connected to the collection.
        ''' </summary>
        Friend Sub New(ByVal referenceGeometry As ReferenceGeometry3D)
            MyBase.New(Geometry3DNodeCollection.GetNewKey(), False, referenceGeometry)
            m_nodes = New HashSet(Of Geometry3DNodeBase)
        End Sub

        ''' <summary>
        ''' Reads what AppendToStreamSectionInternal writes: the child count and the child keys, kept
        ''' until SetPaired3DContent resolves them.
        ''' </summary>
        Friend Sub New(ByVal keyValue As Integer, ByVal reader As Belritro.Simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader, ByVal referenceGeometry As ReferenceGeometry3D)
            MyBase.New(keyValue, reader, referenceGeometry)
            m_nodes = New HashSet(Of Geometry3DNodeBase)
            ' The section layout is an Int32 child count followed by one Int32 key per child, the
            ' same order AppendToStreamSectionInternal writes. A count of 0 yields an empty
            ' pending list.
            Dim count As Integer = reader.ReadInt32()
            m_paired3DContent = New List(Of Integer)(count)
            For i As Integer = 1 To count
                m_paired3DContent.Add(reader.ReadInt32())
            Next
        End Sub
        ''' <summary>
        ''' Uses LINQ First, so it throws InvalidOperationException on a branch with no children.
        ''' Which child counts as first depends on HashSet enumeration order.
        ''' </summary>
        Public ReadOnly Property First As Geometry3DNodeBase
            Get
                Return m_nodes.First
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return m_nodes.Count
            End Get
        End Property
        ''' <summary>
        ''' Compares child sets regardless of order. Each child of this branch must match a distinct
        ''' child of the other branch. The keys set records which of the other's children are
        ''' already claimed. Matching is greedy: the first unclaimed identical child is taken and
        ''' the search for that child stops. DirectCast throws if other is not a branch node.
        ''' </summary>
        Protected Overrides Function IsIdenticalInternal(other As Geometry3DNodeBase) As Boolean
            Dim otherBranch = DirectCast(other, Geometry3DBranchNode)
            Dim keys As HashSet(Of Integer)
            ' Unequal child counts end the comparison at once, and the keys set is sized to the
            ' count when the counts agree.
            If Me.Count = otherBranch.Count Then
                keys = New HashSet(Of Integer)(Me.Count)
            Else
                Return False
            End If
            For Each node In m_nodes
                Dim found As Boolean = False
                For Each otherNode In otherBranch.m_nodes
                    ' Skipping claimed keys stops two identical children here from both matching
                    ' one child there. For example, children {A, A'} against {B} fail on the count
                    ' check, while {A, A'} against {B, B'} need both B and B' to be claimed.
                    If keys.Contains(otherNode.KeyValue) Then Continue For
                    If (node.IsIdentical(otherNode)) Then
                        keys.Add(otherNode.KeyValue)
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Refreshes every child's hash first and then folds it in. The result starts from this
        ''' branch's transformation hash and XORs in each child's hash. XOR does not depend on
        ''' order, which suits the unordered child set and the order-free IsIdenticalInternal.
        ''' </summary>
        Public Overrides Sub UpdateIsIdenticalHash()
            Dim isIdenticalHash As Integer = Me.TransformationIsIdenticalHash
            For Each node In m_nodes
                node.UpdateIsIdenticalHash()
                isIdenticalHash = isIdenticalHash Xor node.IsIdenticalHash
            Next
            SetIsIdenticalHash(isIdenticalHash)
        End Sub

        ''' <summary>
        ''' Propagates connection to every current child. Children added later through AddChildNode
        ''' are connected as they are added.
        ''' </summary>
        Protected Overrides Sub ConnectInternal()
            For Each node In m_nodes
                node.Connect()
            Next
        End Sub
        ''' <summary>
        ''' The node is connected before insertion, even when this branch itself is not connected.
        ''' The identical-hash is not recomputed here.
        ''' </summary>
        Public Sub AddChildNode(ByVal node As Geometry3DNodeBase)
            node.Connect()
            m_nodes.Add(node)
        End Sub
        ''' <summary>
        ''' A connected branch obtains its new child from the collection's CreateAddBranchNode. A
        ''' standalone branch builds an unconnected child with a fresh key. The hash is refreshed
        ''' only in the connected case, so a standalone branch keeps whatever hash it had.
        ''' </summary>
        Public Function AddChildBranchNode() As Geometry3DBranchNode
            Dim branchNode As Geometry3DBranchNode
            If IsConnected Then
                branchNode = Me.ReferenceGeometry.Nodes.CreateAddBranchNode()
            Else
                branchNode = New Geometry3DBranchNode(Me.ReferenceGeometry)
            End If
            m_nodes.Add(branchNode)
            If IsConnected Then
                Me.UpdateIsIdenticalHash()
            End If
            Return branchNode
        End Function
        ''' <summary>
        ''' Same connected/standalone split as AddChildBranchNode. A connected branch asks the
        ''' collection to create and register a leaf for the item key. Otherwise a local leaf is
        ''' built on that key.
        ''' </summary>
        Public Function AddChildLeafNode(ByVal itemKey As Geometry3DItemKey) As Geometry3DLeafNode
            Dim leafNode As Geometry3DLeafNode
            If IsConnected Then
                leafNode = Me.ReferenceGeometry.Nodes.CreateAddLeafGeometry3DNode(itemKey)
            Else
                leafNode = New Geometry3DLeafNode(itemKey, Me.ReferenceGeometry)
            End If
            m_nodes.Add(leafNode)
            If IsConnected Then
                Me.UpdateIsIdenticalHash()
            End If
            Return leafNode
        End Function

        ''' <summary>
        ''' Takes raw mesh arrays with explicit counts, a bounding box and a hash code. A connected
        ''' branch has the collection create the leaf directly. Otherwise the collection creates
        ''' only the triangle item, and a standalone leaf is keyed on that item's KeyValue. No
        ''' identical-hash refresh happens in either case.
        ''' </summary>
        Public Function AddChildLeafNode(
                ByVal vertices() As Double, ByVal triangles() As Integer, ByVal faceIndices() As Integer, ByVal conceptualFaceIndices() As Integer, ByVal faceVertices() As Double,
                ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal faceIndicesCount As Integer, ByVal conceptualFaceIndicesCount As Integer, ByVal faceVerticesCount As Integer,
                ByVal verticesHaveNormals As Boolean, ByVal aabb As AxisAlignedBoundingBox, ByVal hashcode As Long) As Geometry3DLeafNode
            Dim leafNode As Geometry3DLeafNode
            If IsConnected Then
                leafNode = Me.ReferenceGeometry.Nodes.CreateTriangleLeafNode(vertices, triangles, faceIndices, conceptualFaceIndices, faceVertices, vertexCount, triangleCount, faceIndicesCount, conceptualFaceIndicesCount, faceVerticesCount, verticesHaveNormals, aabb, hashcode)
            Else
                Dim component = Me.ReferenceGeometry.Nodes.CreateTriangleItem(vertices, triangles, faceIndices, conceptualFaceIndices, faceVertices, vertexCount, triangleCount, faceIndicesCount, conceptualFaceIndicesCount, faceVerticesCount, verticesHaveNormals, aabb, hashcode)
                leafNode = New Geometry3DLeafNode(New Geometry3DItemKey(component.KeyValue), Me.ReferenceGeometry)
            End If
            m_nodes.Add(leafNode)
            Return leafNode
        End Function

        ''' <summary>
        ''' Lets each child contribute its storage details into the one shared info object.
        ''' </summary>
        Protected Friend Overrides Sub FillGeometryStorageInfo(info As Geometry3DItemInfo)
            For Each node In m_nodes
                node.FillGeometryStorageInfo(info)
            Next
        End Sub

        ''' <summary>
        ''' Starts the transformed walk with Nothing as the parent, so this branch's own
        ''' Transformation is not applied here. Each child begins from its own transformation. AABB
        ''' and first are passed ByRef, so all children update one box and one flag.
        ''' </summary>
        Protected Friend Overrides Sub AdjustAABB(ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
            For Each node In m_nodes
                node.AdjustAABBTransformed(Nothing, AABB, first)
            Next
        End Sub

        ''' <summary>
        ''' With no parent matrix this branch's own Transformation is used as is. Otherwise it is
        ''' combined with the parent's, and the result becomes the parent matrix for every child.
        ''' Transformations thus accumulate down the tree.
        ''' </summary>
        Protected Friend Overrides Sub AdjustAABBTransformed(ByVal parentTransformation() As Double, ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
            Dim combinedTransformation() As Double
            If parentTransformation Is Nothing Then
                combinedTransformation = Me.Transformation
            Else
                combinedTransformation = Me.GetCombinedTransformation(parentTransformation)
            End If
            For Each node In m_nodes
                node.AdjustAABBTransformed(combinedTransformation, AABB, first)
            Next
        End Sub

        ''' <summary>
        ''' Concatenates child face arrays in two passes. The first pass gathers non-Nothing results
        ''' and totals their lengths. The second copies the vertices and the index arrays, shifting
        ''' non-negative indices by the vertices already emitted. Negative entries are copied
        ''' unchanged.
        ''' </summary>
        Protected Overrides Sub GetFaceArraysInternal(ByVal withNormals As Boolean, ByVal withBranchTransformation As Boolean, ByRef faceVertices() As Double, ByRef faceIndices() As Long)
            Dim vertexCount As Integer
            Dim faceIndicesCount As Integer
            Dim childFaceVerticesList As List(Of Double())
            Dim childFaceIndexArraysList As List(Of Long())
            Dim nodeIndex As Integer

            childFaceVerticesList = New List(Of Double())(m_nodes.Count)
            childFaceIndexArraysList = New List(Of Long())(m_nodes.Count)
            For Each node In m_nodes
                Dim childFaceVertices() As Double
                Dim childFaceIndices() As Long
                node.GetFaceArrays(withNormals, childFaceVertices, childFaceIndices)
                ' Children that return Nothing vertices are skipped entirely, and their index
                ' array is ignored. With no contributing child, both ReDims below produce
                ' zero-length arrays.
                If childFaceVertices IsNot Nothing Then
                    childFaceVerticesList.Add(childFaceVertices)
                    childFaceIndexArraysList.Add(childFaceIndices)
                    vertexCount += childFaceVertices.Length
                    faceIndicesCount += childFaceIndices.Length
                End If
            Next

            ' Vertex doubles are copied child by child in list order, and the index pass below
            ' follows that same order, so each index lands on its own child's vertices.
            ReDim faceVertices(vertexCount - 1)
            For faceVerticesIndex = 0 To childFaceVerticesList.Count - 1
                Dim childFaceVertices() As Double = childFaceVerticesList.Item(faceVerticesIndex)
                For sourceIndex = 0 To childFaceVertices.Length - 1
                    faceVertices(nodeIndex) = childFaceVertices(sourceIndex)
                    nodeIndex += 1
                Next
            Next

            ReDim faceIndices(faceIndicesCount - 1)
            Dim faceIndex = 0
            Dim startVertexIndex As Integer
            ' Offsets are counted in vertices, not doubles. For example, without normals, a first
            ' child of 12 doubles (4 vertices) with indices [0,1,2,3,-1] is copied unchanged. A
            ' second child's [0,1,2,-1] becomes [4,5,6,-1].
            For faceIndicesIndex = 0 To childFaceVerticesList.Count - 1
                Dim childFaceIndices() As Long = childFaceIndexArraysList.Item(faceIndicesIndex)
                For sourceIndex = 0 To childFaceIndices.Length - 1
                    Dim sourceFaceIndex As Long = childFaceIndices(sourceIndex)
                    If sourceFaceIndex >= 0 Then
                        faceIndices(faceIndex) = sourceFaceIndex + startVertexIndex
                    Else
                        faceIndices(faceIndex) = sourceFaceIndex
                    End If
                    faceIndex += 1
                Next
                If withNormals Then
                    ' With normals each vertex takes 6 doubles, so the vertex count is length/6;
                    ' without normals it is length/3.
                    startVertexIndex += CInt(childFaceVerticesList.Item(faceIndicesIndex).Length / 6)
                Else
                    startVertexIndex += CInt(childFaceVerticesList.Item(faceIndicesIndex).Length / 3)
                End If
            Next

            ' Children already applied their own transformations inside GetFaceArrays. This step
            ' applies only the branch's transformation, and only when the caller asks for it.
            If withBranchTransformation Then
                If withNormals Then
                    TransformVerticesWithNormals(faceVertices, Nothing)
                Else
                    MyBase.TransformVertices(faceVertices, Nothing)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Concatenates the child vertex, normal, triangle, face-index and feature arrays. Triangle
        ''' and face indices are shifted by the number of vertices emitted before each child. The
        ''' offset and the branch transformation are applied once, at the end.
        ''' </summary>
        <CLSCompliant(False)>
        Protected Overrides Sub GetTriangleAndFaceArraysWithNormalsInternal(ByVal offset As Math.[Double].Vector3, ByRef vertices() As Single, ByRef normals() As Single, ByRef triangleIndices() As UInteger, ByRef faceIndices() As Integer, ByRef features() As UInteger)
            Dim vertexCount As Integer
            Dim normalCount As Integer
            Dim triangleCount As Integer
            Dim faceIndexCount As Integer
            Dim featureCount As Integer
            Dim vertexList As List(Of Tuple(Of Single(), Single(), UInteger(), Integer(), UInteger()))
            Dim nodeIndex As Integer

            vertexList = New List(Of Tuple(Of Single(), Single(), UInteger(), Integer(), UInteger()))(m_nodes.Count)
            For Each node In m_nodes
                Dim childVertices() As Single
                Dim childNormals() As Single
                Dim childTriangleIndices() As UInteger
                Dim childFaceIndices() As Integer
                Dim childFeatures() As UInteger
                ' Children receive Nothing as the offset, so the caller's offset is applied only
                ' once, at this level, after concatenation.
                node.GetTriangleAndFaceArraysWithNormals(Nothing, childVertices, childNormals, childTriangleIndices, childFaceIndices, childFeatures)
                If childVertices IsNot Nothing Then
                    vertexList.Add(New Tuple(Of Single(), Single(), UInteger(), Integer(), UInteger())(childVertices, childNormals, childTriangleIndices, childFaceIndices, childFeatures))
                    vertexCount += childVertices.Length
                    normalCount += childNormals.Length
                    triangleCount += childTriangleIndices.Length
                    ' Face indices are optional per child: a Nothing or empty array adds nothing
                    ' to the total. The other four arrays are read without a Nothing check once
                    ' childVertices is non-Nothing.
                    If childFaceIndices IsNot Nothing AndAlso childFaceIndices.Count() > 0 Then
                        faceIndexCount += childFaceIndices.Length
                    End If
                    featureCount += childFeatures.Length
                End If
            Next

            ReDim vertices(vertexCount - 1)
            For vertexIndex = 0 To vertexList.Count - 1
                Dim childVertices() As Single = vertexList.Item(vertexIndex).Item1
                For childVertexIndex = 0 To childVertices.Length - 1
                    vertices(nodeIndex) = childVertices(childVertexIndex)
                    nodeIndex += 1
                Next
            Next

            ' The same running write index is reused for each output array, so it is reset before
            ' every copy pass.
            nodeIndex = 0
            ReDim normals(normalCount - 1)
            For normalIndex = 0 To vertexList.Count - 1
                Dim childNormals() As Single = vertexList.Item(normalIndex).Item2
                For childNormalIndex = 0 To childNormals.Length - 1
                    normals(nodeIndex) = childNormals(childNormalIndex)
                    nodeIndex += 1
                Next
            Next

            ReDim triangleIndices(triangleCount - 1)
            Dim unionVertexIndexOffset As Integer
            nodeIndex = 0
            For triangleIndicesIndex = 0 To vertexList.Count - 1
                Dim childTriangleIndices() As UInteger = vertexList.Item(triangleIndicesIndex).Item3
                For childTriangleIndex = 0 To childTriangleIndices.Length - 1
                    triangleIndices(nodeIndex) = CUInt(childTriangleIndices(childTriangleIndex) + unionVertexIndexOffset)
                    nodeIndex += 1
                Next
                ' Vertices here are 3 singles each, so the offset grows by length/3. For example,
                ' a 9-single child (3 vertices) shifts the next child's triangle index 0 to 3.
                unionVertexIndexOffset += CInt(vertexList.Item(triangleIndicesIndex).Item1.Length / 3)
            Next

            ' When no child supplied face indices, faceIndices is returned as Nothing rather than
            ' as an empty array.
            If faceIndexCount > 0 Then
                ReDim faceIndices(faceIndexCount - 1)
            Else
                faceIndices = Nothing
            End If
            nodeIndex = 0
            Dim unionFaceIndexOffset As Integer
            For faceIndexIndex = 0 To vertexList.Count - 1
                Dim childFaceIndices() As Integer = vertexList.Item(faceIndexIndex).Item4
                ' The face offset grows by the child's vertex count even when the child has no
                ' face indices, so later children stay aligned with their vertices.
                If childFaceIndices IsNot Nothing Then
                    For childFaceIndexIndex = 0 To childFaceIndices.Length - 1
                        Dim childFaceIndex As Long = childFaceIndices(childFaceIndexIndex)
                        ' Non-negative face indices are shifted by the offset, while negative ones
                        ' are copied unchanged, as in GetFaceArraysInternal.
                        If childFaceIndex >= 0 Then
                            faceIndices(nodeIndex) = CInt(childFaceIndex + unionFaceIndexOffset)
                        Else
                            faceIndices(nodeIndex) = CInt(childFaceIndex)
                        End If
                        nodeIndex += 1
                    Next
                End If
                unionFaceIndexOffset += CInt(vertexList.Item(faceIndexIndex).Item1.Length / 3)
            Next

            ReDim features(featureCount - 1)
            nodeIndex = 0
            For featureIndex = 0 To vertexList.Count - 1
                Dim childFeatures() As UInteger = vertexList.Item(featureIndex).Item5
                For childFeatureIndex = 0 To childFeatures.Length - 1
                    features(nodeIndex) = childFeatures(childFeatureIndex)
                    nodeIndex += 1
                Next
            Next

            ' Both a Nothing offset and a zero vector count as no offset. In that case only the
            ' branch transformation is applied, or Nothing when the branch has none.
            If offset Is Nothing OrElse (offset.mX = 0 AndAlso offset.mY = 0 AndAlso offset.mZ = 0) Then
                If Me.Transformation Is Nothing Then
                    MyBase.TransformVerticesWithNormals(vertices, normals, Nothing, Nothing)
                Else
                    MyBase.TransformVerticesWithNormals(vertices, normals, Nothing, Me.Transformation)
                End If
            Else
                ' Entries 12 to 14 of a new Matrix4 receive the negated offset. It is then used
                ' alone, or multiplied as offsetTransformation * branchTransformation, so both are
                ' applied in one pass.
                Dim offsetTransformation As New Math.[Double].Matrix4
                offsetTransformation.Get()(12) = -offset.mX
                offsetTransformation.Get()(13) = -offset.mY
                offsetTransformation.Get()(14) = -offset.mZ
                If Me.Transformation Is Nothing Then
                    MyBase.TransformVerticesWithNormals(vertices, normals, Nothing, offsetTransformation.Get())
                Else
                    Dim branchTransformation As New Math.[Double].Matrix4(Me.Transformation)
                    Dim combinedTransformation As Math.[Double].Matrix4 = offsetTransformation * branchTransformation
                    MyBase.TransformVerticesWithNormals(vertices, normals, Nothing, combinedTransformation.Get())
                End If
            End If
        End Sub
        ''' <summary>
        ''' Same gather-then-copy concatenation as above, for plain positions: vertices are 3
        ''' doubles each and triangle indices are shifted by the vertices already emitted.
        ''' </summary>
        Protected Overrides Sub GetTriangleArraysInternal(ByRef vertices() As Double, ByRef triangleIndices() As Integer)
            Dim vertexCount As Integer
            Dim triangleIndexCount As Integer
            Dim vertexArraysList As List(Of Tuple(Of Double(), Integer()))
            Dim nodeIndex As Integer

            vertexArraysList = New List(Of Tuple(Of Double(), Integer()))(m_nodes.Count)
            For Each node In m_nodes
                Dim childVertices() As Double
                Dim childTriangleIndices() As Integer
                node.GetTriangleArrays(childVertices, childTriangleIndices)
                If childVertices IsNot Nothing Then
                    vertexArraysList.Add(New Tuple(Of Double(), Integer())(childVertices, childTriangleIndices))
                    vertexCount += childVertices.Length
                    triangleIndexCount += childTriangleIndices.Length
                End If
            Next

            ReDim vertices(vertexCount - 1)
            For vertexArrayIndex = 0 To vertexArraysList.Count - 1
                Dim childVertices() As Double = vertexArraysList.Item(vertexArrayIndex).Item1
                For vertexIndex = 0 To childVertices.Length - 1
                    vertices(nodeIndex) = childVertices(vertexIndex)
                    nodeIndex += 1
                Next
            Next

            ReDim triangleIndices(triangleIndexCount - 1)
            Dim unionVertexIndexOffset As Integer
            nodeIndex = 0
            For triangleIndexArrayIndex = 0 To vertexArraysList.Count - 1
                Dim childTriangleIndices() As Integer = vertexArraysList.Item(triangleIndexArrayIndex).Item2
                For triangleIndexIndex = 0 To childTriangleIndices.Length - 1
                    triangleIndices(nodeIndex) = childTriangleIndices(triangleIndexIndex) + unionVertexIndexOffset
                    nodeIndex += 1
                Next
                ' For example, child one with 6 doubles (2 vertices) and triangles [0,1,0] is
                ' copied unchanged. Child two's index 0 becomes 2.
                unionVertexIndexOffset += CInt(vertexArraysList.Item(triangleIndexArrayIndex).Item1.Length / 3)
            Next

            ' The branch transformation is applied once to the combined array, here with a zero
            ' offset vector.
            TransformVertices(vertices, New Math.[Double].Vector3(0, 0, 0))
        End Sub

        ''' <summary>
        ''' Identical to GetTriangleArraysInternal except that each vertex carries a normal and
        ''' takes 6 doubles. The index shift therefore uses length/6.
        ''' </summary>
        Protected Overrides Sub GetTriangleArraysWithNormalsInternal(ByRef vertices() As Double, ByRef triangleIndices() As Integer)
            Dim vertexCount As Integer
            Dim triangleIndexCount As Integer
            Dim vertexArraysList As List(Of Tuple(Of Double(), Integer()))
            Dim nodeIndex As Integer

            vertexArraysList = New List(Of Tuple(Of Double(), Integer()))(m_nodes.Count)
            For Each node In m_nodes
                Dim childVertices() As Double
                Dim childTriangleIndices() As Integer
                node.GetTriangleArraysWithNormals(childVertices, childTriangleIndices)
                If childVertices IsNot Nothing Then
                    vertexArraysList.Add(New Tuple(Of Double(), Integer())(childVertices, childTriangleIndices))
                    vertexCount += childVertices.Length
                    triangleIndexCount += childTriangleIndices.Length
                End If
            Next

            ReDim vertices(vertexCount - 1)
            For vertexArrayIndex = 0 To vertexArraysList.Count - 1
                Dim childVertices() As Double = vertexArraysList.Item(vertexArrayIndex).Item1
                For vertexIndex = 0 To childVertices.Length - 1
                    vertices(nodeIndex) = childVertices(vertexIndex)
                    nodeIndex += 1
                Next
            Next

            ReDim triangleIndices(triangleIndexCount - 1)
            Dim unionVertexIndexOffset As Integer
            nodeIndex = 0
            For triangleIndexArrayIndex = 0 To vertexArraysList.Count - 1
                Dim childTriangleIndices() As Integer = vertexArraysList.Item(triangleIndexArrayIndex).Item2
                For triangleIndexIndex = 0 To childTriangleIndices.Length - 1
                    triangleIndices(nodeIndex) = childTriangleIndices(triangleIndexIndex) + unionVertexIndexOffset
                    nodeIndex += 1
                Next
                ' For example, child one with 18 doubles is 3 vertices, so child two's triangle
                ' index 1 becomes 4.
                unionVertexIndexOffset += CInt(vertexArraysList.Item(triangleIndexArrayIndex).Item1.Length / 6)
            Next

            TransformVerticesWithNormals(vertices, Nothing)
        End Sub

        ''' <summary>
        ''' Appends every leaf under this branch to the caller's list, depth first in HashSet order.
        ''' Branches themselves are not added.
        ''' </summary>
        Friend Overrides Sub CollectLeafNodes(items As List(Of Geometry3DLeafNode))

            For Each node In m_nodes
                node.CollectLeafNodes(items)
            Next

        End Sub

        Friend Overrides Sub CollectTransformedLeafNodeCopies(parentTransformation As Math.[Double].Matrix4, items As List(Of Geometry3DLeafNode), leafNodeKeyMap As Dictionary(Of Geometry3DNodeKey, Geometry3DNodeKey))
            'Geometry3DLeafnodes are expanded to a list of copies of the leafNodes with combined Transformation
            Dim combinedTransformation As Math.[Double].Matrix4 = Nothing

            ' Children always receive a non-Nothing matrix. When there is neither a parent nor a
            ' branch transformation, a new Matrix4 is passed down. Otherwise the branch's own
            ' matrix is used, or the one combined with the parent.
            If parentTransformation Is Nothing Then
                If Me.Transformation Is Nothing Then
                    combinedTransformation = New Math.[Double].Matrix4
                Else
                    combinedTransformation = New Math.[Double].Matrix4(Me.Transformation)
                End If
            Else
                combinedTransformation = Me.GetCombinedTransformationMatrix(parentTransformation)
            End If

            For Each node In m_nodes
                node.CollectTransformedLeafNodeCopies(combinedTransformation, items, leafNodeKeyMap)
            Next
        End Sub

        ''' <summary>
        ''' Passes the same dictionary to each child so that usage is recorded for the whole subtree
        ''' in one map.
        ''' </summary>
        Protected Overrides Sub ResolveNodeUsageInternal(item As Dictionary(Of Geometry3DNodeBase, Boolean))
            For Each node In m_nodes
                node.ResolveNodeUsage(item)
            Next
        End Sub

        Friend Overrides ReadOnly Property StreamSectionType As Cube.SectionType
            Get
                Return Cube.SectionType.Geometry3DBranchNode
            End Get
        End Property

        ''' <summary>
        ''' Writes the child count and then each child's key, the layout the reading constructor
        ''' expects. A branch read from a stream but not yet resolved by SetPaired3DContent writes a
        ''' count of 0.
        ''' </summary>
        Friend Overrides Sub AppendToStreamSectionInternal(ByVal writer As Belritro.Simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter)
            writer.WriteInt32(m_nodes.Count)
            For Each node In m_nodes
                writer.WriteInt32(node.KeyValue)
            Next
        End Sub

        ''' <summary>
        ''' Turns the keys kept by the reading constructor into child references. When paired, each
        ''' key is first translated through pairedCube. Keys with no node in the collection at call
        ''' time are skipped. Clearing the list afterwards makes later calls return at once, and
        ''' constructors that read no stream make the first call a no-op.
        ''' </summary>
        Friend Sub SetPaired3DContent(ByVal paired As Boolean, ByVal pairedCube As Cube)
            If m_paired3DContent Is Nothing Then Return
            Dim nodeKeyValue As Integer
            For Each nodeKeyValue In m_paired3DContent
                If paired Then
                    nodeKeyValue = pairedCube.TranslateNodeKey(nodeKeyValue)
                End If
                ' Lookup uses the collection's indexer on the key, so only nodes already present
                ' in ReferenceGeometry.Nodes can be attached.
                Dim node As Geometry3DNodeBase = Me.ReferenceGeometry.Nodes(nodeKeyValue)
                If node IsNot Nothing Then
                    m_nodes.Add(node)
                End If
            Next
            m_paired3DContent = Nothing
        End Sub

        ''' <summary>
        ''' Enumerates the live child set, so adding children while enumerating invalidates the
        ''' enumerator.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Geometry3DNodeBase) Implements IEnumerable(Of Geometry3DNodeBase).GetEnumerator
            Return m_nodes.GetEnumerator
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' Empties the child set and then drops it. After disposal, Count, First, enumeration and
        ''' the recursive walks all fail with a null reference. The Nothing check lets this run
        ''' again without failing.
        ''' </summary>
        Protected Overrides Sub SetDisposedInternal()
            If m_nodes IsNot Nothing Then
                m_nodes.Clear()
            End If
            m_nodes = Nothing
        End Sub
    End Class


End Namespace
