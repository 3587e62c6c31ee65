' Groups 2D reference-geometry nodes into a tree. A branch has no geometry of its own: it holds a
' set of child nodes and passes connection, hash, bounding-box, leaf-collection and line-array
' work down to each child recursively. Children are added either directly or through factory
' methods, which create a leaf or branch node, register it with the reference geometry's node
' collection when this branch is already connected, and then refresh the identity hash. When
' saved, a branch stores only its child keys. The reading constructor keeps these raw keys until
' ReadChildIdsFromStream turns them into child node objects.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Geometry2dNodes
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math.Double
Namespace ReferenceGeometry


    '''<summary>
    ''' A branch node is a node which contains multiple other nodes. There is no geometric data connected to
    ''' this kind of node. Its purpose is just to gather other geometric Nodes in a hierarcy. The node itself is not spatially reltated, but it can be usefull to define characteristics for its children.
    ''' </summary>
    <CLSCompliant(False)>
    Partial Public Class Geometry2DBranchNode
        Inherits Geometry2DNodeBase
        Implements IEnumerable(Of Geometry2DNodeBase)

        ''' <summary>
        ''' Direct children of this branch, with no defined order; every recursive operation below
        ''' iterates this set, and it is Nothing after SetDisposedInternal.
        ''' </summary>
        Private mChildNodes As HashSet(Of Geometry2DNodeBase)

        ''' <summary>
        ''' Child keys read from the stream, as stored; filled only by the reading constructor and
        ''' set to Nothing once ReadChildIdsFromStream has resolved them.
        ''' </summary>
        Private mStreamSectionReaderIdList As List(Of Integer)

        ' Constructors written for part 010 from the calls of Geometry2DNodeCollection and of this
        ' class (the first commit holds none); as Geometry3DBranchNode's.

        ''' <summary>
        ''' An empty branch of the collection, connected.
        ''' </summary>
        Friend Sub New(ByVal keyValue As Integer, ByVal referenceGeometry As ReferenceGeometry2D)
            ' The True flag marks the node as already connected, so it takes the key it is given
            ' rather than a new one.
            MyBase.New(keyValue, True, referenceGeometry)
            mChildNodes = New HashSet(Of Geometry2DNodeBase)
        End Sub

        ''' <summary>
        ''' An empty standalone branch with a new key, not yet connected to the collection.
        ''' </summary>
        Public Sub New(ByVal referenceGeometry As ReferenceGeometry2D)
            ' Draws a fresh key from the collection and passes False, so the node starts
            ' unconnected until Connect is called on it or on a parent.
            MyBase.New(Geometry2DNodeCollection.GetNewKeyValue(), False, referenceGeometry)
            mChildNodes = New HashSet(Of Geometry2DNodeBase)
        End Sub

        ''' <summary>
        ''' Reads what AppendToStreamSectionInternal writes: the child count and the child keys, kept
        ''' until ReadChildIdsFromStream resolves them.
        ''' </summary>
        Friend Sub New(ByVal keyValue As Integer, ByVal reader As StreamSectionReader, ByVal referenceGeometry As ReferenceGeometry2D)
            MyBase.New(keyValue, reader, referenceGeometry)
            mChildNodes = New HashSet(Of Geometry2DNodeBase)
            ' The base constructor has already consumed its part of the section, so the count and
            ' keys must be read here in the same order AppendToStreamSectionInternal writes them;
            ' a count of zero leaves an empty key list.
            Dim count As Integer = reader.ReadInt32()
            mStreamSectionReaderIdList = New List(Of Integer)(count)
            For i As Integer = 1 To count
                mStreamSectionReaderIdList.Add(reader.ReadInt32())
            Next
        End Sub

        Public ReadOnly Property First As Geometry2DNodeBase
            Get
                ' Throws when the branch has no children, and because the set has no order this
                ' can be any child.
                Return mChildNodes.First()
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mChildNodes.Count
            End Get
        End Property

        Protected Overrides Function IsIdenticalInternal(ByVal other As Geometry2DNodeBase) As Boolean

            ' Fails with a cast exception unless the caller passes another branch node.
            Dim otherBranchNode As Geometry2DBranchNode = DirectCast(other, Geometry2DBranchNode)


            'create comparison hashcode list
            If mChildNodes.Count <> otherBranchNode.mChildNodes.Count Then Return False

            ' Keys of children in the other branch already matched, so each of its children can
            ' pair with only one child here; with equal counts, every child finding a distinct
            ' match means the two sets correspond one to one.
            Dim hashList = New HashSet(Of Integer)(mChildNodes.Count)
            For Each child In Me.mChildNodes
                Dim itemIsIdentical As Boolean = False

                For Each otherChild As Geometry2DNodeBase In otherBranchNode.mChildNodes


                    ' Skips other-children already used by an earlier match, so two identical
                    ' children here cannot both match the same single child there.
                    If (hashList.Contains(otherChild.KeyValue)) Then Continue For


                    If child.IsIdentical(otherChild) Then
                        itemIsIdentical = True


                        hashList.Add(otherChild.KeyValue)
                        Exit For

                    End If

                Next

                'if a child is not identical to any child in the other branchnode, we can return false
                If (Not itemIsIdentical) Then
                    Return False
                End If

            Next

            Return True
        End Function

        Public Overrides Sub UpdateIsIdenticalHash()
            ' Starts from this node's own transformation hash and XORs in each child's freshly
            ' updated hash, so the result does not depend on the order in which the set is
            ' enumerated.
            Dim isIdenticalHash As Integer = Me.TransformationIsIdenticalHash

            For Each child In Me.mChildNodes
                child.UpdateIsIdenticalHash()
                isIdenticalHash = isIdenticalHash Xor child.IsIdenticalHash
            Next

            SetIsIdenticalHash(isIdenticalHash)
        End Sub

        Protected Overrides Sub ConnectInternal()
            ' Connecting a branch connects its entire subtree, which lets children added while
            ' unconnected be connected later.
            For Each child In Me.mChildNodes
                child.Connect()
            Next
        End Sub


        Public Sub AddChildNode(ByVal node As Geometry2DNodeBase)
            ' The node is connected before being stored, whether or not this branch itself is
            ' connected.
            node.Connect()
            mChildNodes.Add(node)
        End Sub


        '''<summary>
        ''' Creates a branch node and adds to the current node list
        ''' </summary>
        Public Function AddChildBranchNode() As Geometry2DBranchNode
            ' The new branch gets a fresh key and starts unconnected; it is registered only when
            ' this branch is already connected, otherwise registration happens through
            ' ConnectInternal later.
            Dim newNode As New Geometry2DBranchNode(Me.ReferenceGeometry)

            mChildNodes.Add(newNode)

            If Me.IsConnected Then


                Me.ReferenceGeometry.Nodes.AddConnectedNode(newNode)

                ' Recomputed because the new child changes the XOR of child hashes.
                Me.UpdateIsIdenticalHash()

            End If
            Return newNode
        End Function


        Public Function AddChildLeafNode(ByVal itemKey As Geometry2DItemKey) As Geometry2DLeafNode
            ' Wraps an item that already exists in the reference geometry, looked up by its key.
            Dim item As Geometry2DItemBase = Me.ReferenceGeometry.Items(itemKey)
            Dim newNode As New Geometry2DLeafNode(item, Me.ReferenceGeometry)

            mChildNodes.Add(newNode)

            If Me.IsConnected Then


                Me.ReferenceGeometry.Nodes.AddConnectedNode(newNode)

                Me.UpdateIsIdenticalHash()

            End If
            Return newNode
        End Function

        Public Function AddChildLineStripNode(vertexArray() As Double, featureArray() As Integer) As Geometry2DLeafNode

            ''add item to model
            Dim lineStrip As Geometry2dLineStrip = Me.ReferenceGeometry.Nodes.AddLineStrip(vertexArray, featureArray)

            ' The line strip item was just created in the model by AddLineStrip; the leaf only
            ' references it.
            Dim newNode As New Geometry2DLeafNode(lineStrip, Me.ReferenceGeometry)

            mChildNodes.Add(newNode)

            If Me.IsConnected Then


                Me.ReferenceGeometry.Nodes.AddConnectedNode(newNode)

                Me.UpdateIsIdenticalHash()

            End If
            Return newNode
        End Function

        ''' <summary>
        ''' Same as the overload above, but passes a precomputed bounding box and hash code to
        ''' AddLineStrip.
        ''' </summary>
        Public Function AddChildLineStripNode(vertexArray() As Double, featureArray() As Integer, AABB As AxisAlignedBoundingBox, hashcode As Long) As Geometry2DLeafNode

            ''add item to model
            Dim lineStrip As Geometry2dLineStrip = Me.ReferenceGeometry.Nodes.AddLineStrip(vertexArray, featureArray, AABB, hashcode)

            Dim newNode As New Geometry2DLeafNode(lineStrip, Me.ReferenceGeometry)

            mChildNodes.Add(newNode)

            If Me.IsConnected Then


                Me.ReferenceGeometry.Nodes.AddConnectedNode(newNode)

                Me.UpdateIsIdenticalHash()

            End If
            Return newNode
        End Function

        Public Function AddChildGridLineNode(label As String, vertexArray() As Double, featureArray() As Integer) As Geometry2DLeafNode

            ''add item to model
            Dim gridLine As Geometry2DGridLine = Me.ReferenceGeometry.Nodes.AddSingleGridLine(label, vertexArray, featureArray)

            ' Wraps the grid line item just created with its label.
            Dim newNode As New Geometry2DLeafNode(gridLine, Me.ReferenceGeometry)

            mChildNodes.Add(newNode)

            If Me.IsConnected Then


                Me.ReferenceGeometry.Nodes.AddConnectedNode(newNode)

                Me.UpdateIsIdenticalHash()

            End If
            Return newNode
        End Function
        ''' <summary>
        ''' Variant that passes a precomputed bounding box and hash code to AddSingleGridLine.
        ''' </summary>
        Public Function AddChildGridLineNode(label As String, vertexArray() As Double, featureArray() As Integer, AABB As AxisAlignedBoundingBox, hashcode As Long) As Geometry2DLeafNode

            ''add item to model
            Dim gridLine As Geometry2dGridLine = Me.ReferenceGeometry.Nodes.AddSingleGridLine(label, vertexArray, featureArray, AABB, hashcode)

            Dim newNode As New Geometry2DLeafNode(gridLine, Me.ReferenceGeometry)

            mChildNodes.Add(newNode)

            If Me.IsConnected Then


                Me.ReferenceGeometry.Nodes.AddConnectedNode(newNode)

                Me.UpdateIsIdenticalHash()

            End If
            Return newNode
        End Function


        Protected Friend Overrides Sub AdjustAABB(ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)

            'adjust all childnodes
            For Each child In mChildNodes

                ' AABB and first are passed ByRef through all children in turn, so every
                ' descendant leaf grows the same box and the first flag is shared across the whole
                ' subtree.
                child.AdjustAABB(AABB, first)

            Next

        End Sub

        Protected Friend Overrides Sub AdjustAABBTransformed(parentTransformation() As Double, ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)

            Dim chainTransformation() As Double

            ' Nothing means this branch is the top of the chain, so only its own transformation
            ' applies.
            If parentTransformation Is Nothing Then
                'current transformation should be applied
                chainTransformation = Me.Transformation
            Else
                ' Otherwise the parent's matrix is combined with this node's, and the result is
                ' handed down so that deeper nodes combine it again.
                chainTransformation = Me.GetCombinedTransformationMatrix(parentTransformation)
            End If

            'adjust all childnodes
            For Each child In mChildNodes

                child.AdjustAABBTransformed(chainTransformation, AABB, first)

            Next

        End Sub

        Friend Overrides Sub CollectLeafNodes(items As List(Of Geometry2DLeafNode))

            For Each child In mChildNodes


                ' Recursion ends at leaf nodes, which add themselves to the shared list.
                child.CollectLeafNodes(items)

            Next

        End Sub

        Protected Overrides Sub GetLineArraysInternal(offset As Vector3, ByRef lineVertices() As Single, ByRef lineFeatures() As UInteger)

            'collect lines of child items within this group
            Dim vertices() As Single = Nothing
            Dim lines() As UInteger = Nothing
            Dim vertexCount As Integer = 0
            Dim lineCount As Integer = 0
            ' Each child's arrays are kept whole first, so the totals are known before the single
            ' output arrays are allocated.
            Dim verticesList As New List(Of Single())(mChildNodes.Count) 'we can store one vertices array for each contained item
            Dim featureList As New List(Of UInteger())(mChildNodes.Count) 'we can store one lines array for each contained item

            For Each child In mChildNodes

                child.GetLineArrays(offset, vertices, lines)

                ' Children that yield no vertices are left out of both lists, which keeps
                ' verticesList and featureList index-aligned.
                If vertices Is Nothing Then Continue For

                vertexCount += vertices.Length
                lineCount += lines.Length
                verticesList.Add(vertices)
                featureList.Add(lines)

            Next

            ' Sized to the summed lengths; if no child contributes, both outputs are zero-length
            ' arrays. For example, children giving 6 and 4 values produce a 10-element array, the
            ' second child's values starting at index 6.
            lineVertices = New Single(vertexCount - 1) {}

            lineFeatures = New UInteger(lineCount - 1) {}

            Dim j As Integer = 0
            Dim k As Integer = 0
            'now combine the vertices and lines to one array
            Dim grow As Integer 'current array increment
            Dim nr As Integer = 0

            Dim colen As Integer = verticesList.Count - 1
            ' Copies each child's vertices and features in the same order the children were
            ' collected; k and nr are running write positions in the two outputs.
            For i As Integer = 0 To colen

                vertices = verticesList(i)
                lines = featureList(i)
                grow = vertices.Length - 1
                For j = 0 To grow

                    lineVertices(k) = vertices(j)
                    k += 1
                Next


                grow = lines.Length - 1
                For l As Integer = 0 To grow

                    lineFeatures(nr) = lines(l)
                    nr += 1
                Next

            Next

            ' Applied once to the combined array, after the children have produced their own
            ' values.
            Me.TransformVertices(lineVertices) 'eliminate the transformation matrix

        End Sub

        Friend Overrides ReadOnly Property StreamSectionType As Cube.SectionType
            Get
                Return Cube.SectionType.Geometry2DBranchNode
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSectionInternal(writer As StreamSectionWriter)


            ' Only the count and child keys are written here, and the reading constructor expects
            ' exactly this order.
            writer.WriteInt32(Me.mChildNodes.Count)

            For Each child In mChildNodes

                writer.WriteInt32(child.KeyValue)

            Next

        End Sub

        Friend Sub ReadChildIdsFromStream(readerHasStringSupport As Boolean, referenceMapping As Cube)

            For Each key As Integer In mStreamSectionReaderIdList

                ' Stored keys are mapped to the keys used in the current cube before lookup, so
                ' this must run after the referenced nodes are present in the collection.
                Dim keyValue As Integer = referenceMapping.TranslateNodeKey(key)

                Dim child As Geometry2DNodeBase = Me.ReferenceGeometry.Nodes(keyValue)

                ' A key with no node in the collection is skipped without error, so the branch can
                ' end up with fewer children than were saved.
                If child Is Nothing Then Continue For

                Me.mChildNodes.Add(child)

            Next

            ' Releases the raw key list after use.
            mStreamSectionReaderIdList = Nothing

        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Geometry2DNodeBase) Implements IEnumerable(Of Geometry2DNodeBase).GetEnumerator
            ' Enumerating the branch yields only direct children, not the whole subtree.
            Return mChildNodes.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

        Protected Overrides Sub SetDisposedInternal()

            ' Makes a repeated dispose a no-op.
            If Me.mChildNodes Is Nothing Then Return


            ' Only drops this branch's references; the child nodes themselves are not disposed
            ' here.
            Me.mChildNodes.Clear()
            Me.mChildNodes = Nothing
        End Sub

    End Class
End Namespace
