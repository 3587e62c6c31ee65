' Keeps the nodes of one 2D reference geometry, indexed by integer key, together with a second
' index from each node's IsIdenticalHash to the keys that share that hash, so an existing equal
' node can be found. The Add methods build a line strip or grid line, register it in the parent
' geometry's Items under the item's own key, wrap it in a leaf node with a new key, and enter that
' node in both indexes; AddBranch does the same without an item. New node keys come from
' Geometry3DNodeCollection's shared methods, so 2D and 3D nodes draw keys from the same source.
' Read rebuilds nodes from a stream, and Release marks every node disposed and drops all
' references, after which no member can be used.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace ReferenceGeometry
<CLSCompliant(False)>
Public Class Geometry2DNodeCollection
    Implements IEnumerable(Of Geometry2DNodeBase)


    Private mParentGeometry As ReferenceGeometry2D
    ''' <summary>
    ''' Primary index from node KeyValue to node; Dictionary.Add in the add paths throws
    ''' ArgumentException if a key is already present.
    ''' </summary>
    Private mNodes As Dictionary(Of Integer, Geometry2DNodeBase)
    ''' <summary>
    ''' Buckets keyed by IsIdenticalHash, each holding the KeyValues of nodes with that hash;
    ''' different nodes may share a hash, so a bucket only narrows the search.
    ''' </summary>
    Private mIsIdenticalHash As Dictionary(Of Integer, HashSet(Of Integer))

    Friend Sub New(ByVal parent As ReferenceGeometry2D)
        Me.mParentGeometry = parent

        Me.mNodes = New Dictionary(Of Integer, Geometry2DNodeBase)
        Me.mIsIdenticalHash = New Dictionary(Of Integer, HashSet(Of Integer))

    End Sub

    Friend ReadOnly Property ParentGeometry As ReferenceGeometry2D
        Get
            Return Me.mParentGeometry
        End Get
    End Property


    ''' <summary>
    ''' Throws KeyNotFoundException for an absent key; use Contains or TryGetNode when the key may
    ''' be missing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal keyValue As Integer) As Geometry2DNodeBase
        Get
            Return Me.mNodes(keyValue)
        End Get
    End Property

    Public Function GetItem(ByVal key As Geometry2DNodeKey) As Geometry2DNodeBase
        Return Me.mNodes(key.Value)
    End Function

    ''' <summary>
    ''' On a miss, Dictionary.TryGetValue sets node to Nothing and the result is False.
    ''' </summary>
    Public Function TryGetNode(ByVal key As Geometry2DNodeKey, ByRef node As Geometry2DNodeBase) As Boolean
        Return Me.mNodes.TryGetValue(key.Value, node)
    End Function

    Public Function Contains(ByVal keyValue As Integer) As Boolean
        Return Me.mNodes.ContainsKey(keyValue)
    End Function

    Public Function Contains(ByVal key As Geometry2DNodeKey) As Boolean
        Return Me.mNodes.ContainsKey(key.Value)
    End Function


    Public ReadOnly Property Count As Integer
        Get
            Return Me.mNodes.Count
        End Get
    End Property

    ''' <summary>
    ''' Forwards the stored key to Geometry3DNodeCollection.SetCounter, the same counter source that
    ''' GetNewKeyValue draws from.
    ''' </summary>
    Friend Shared Sub SetKeyValueOnDeserialization(ByVal value As Integer)
        Geometry3DNodeCollection.SetCounter(value)
    End Sub

    Friend Shared Function GetNewKeyValue() As Integer
        Return Geometry3DNodeCollection.GetNewKey()
    End Function

    ''' <summary>
    ''' A node that is already connected is ignored; otherwise it goes into both the key index and
    ''' the hash buckets.
    ''' </summary>
    Friend Sub AddConnectedNode(ByVal node As Geometry2DNodeBase)
        If Not node.IsConnected Then
            Me.mNodes.Add(node.KeyValue, node)
            Me.AddIdenticalNode(node)
        End If

    End Sub

    ''' <summary>
    ''' Creates the bucket the first time a hash is seen; adding the same key twice to one bucket is
    ''' harmless because HashSet ignores duplicates.
    ''' </summary>
    Friend Sub AddIdenticalNode(ByVal node As Geometry2DNodeBase)
        Dim nodes As HashSet(Of Integer)

        If Not Me.mIsIdenticalHash.TryGetValue(node.IsIdenticalHash, nodes) Then
            nodes = New HashSet(Of Integer)
            Me.mIsIdenticalHash.Add(node.IsIdenticalHash, nodes)
        End If

        nodes.Add(node.KeyValue)

    End Sub

    ''' <summary>
    ''' Only the hash bucket is updated, not mNodes. An emptied bucket is dropped, e.g. keys {5, 9}
    ''' under hash 42: removing 5 leaves {9}, removing 9 removes entry 42 entirely.
    ''' </summary>
    Friend Sub RemoveIdenticalNode(ByVal hash As Integer, ByVal key As Integer)
        Dim nodes As HashSet(Of Integer)

        If Me.mIsIdenticalHash.TryGetValue(hash, nodes) Then
            nodes.Remove(key)

            If nodes.Count = 0 Then
                Me.mIsIdenticalHash.Remove(hash)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the first node in the matching bucket for which node.IsIdentical holds; on False,
    ''' identicalNode keeps whatever value it had on entry.
    ''' </summary>
    Public Function TryGetIdenticalNode(ByVal node As Geometry2DNodeBase, ByRef identicalNode As Geometry2DNodeBase) As Boolean
        Dim identicalNodes As HashSet(Of Integer)
        Dim identNode As Geometry2DNodeBase
        Dim enumerator As HashSet(Of Integer).Enumerator
        Dim kV As Integer

        If Not Me.mIsIdenticalHash.TryGetValue(node.IsIdenticalHash, identicalNodes) Then
            Return False
        Else
            enumerator = identicalNodes.GetEnumerator

            Do While enumerator.MoveNext
                kV = enumerator.Current

                ' A key that is still in a bucket but no longer in mNodes is skipped rather than
                ' raising an error.
                If Me.mNodes.TryGetValue(kV, identNode) Then
                    ' The full IsIdentical check filters out nodes that only share the hash value.
                    If node.IsIdentical(identNode) Then
                        identicalNode = identNode
                        Return True
                    End If

                End If

            Loop

        End If

        Return False
    End Function

    Friend Function AddBranch() As Geometry2DBranchNode
        Dim branch As Geometry2DBranchNode

        ' A branch has no geometry item; it only receives a new key and the parent geometry.
        branch = New Geometry2DBranchNode(Geometry2DNodeCollection.GetNewKeyValue, Me.mParentGeometry)
        'last element in constructor is parent
        Me.mNodes.Add(branch.KeyValue, branch)
        Me.AddIdenticalNode(branch)

        Return branch

    End Function

    Friend Function AddLeaf(ByVal geob As Geometry2DItemBase) As Geometry2DLeafNode
        Dim node As Geometry2DLeafNode

        node = New Geometry2DLeafNode(Geometry2DNodeCollection.GetNewKeyValue, geob, Me.mParentGeometry)
        Me.mNodes.Add(node.KeyValue, node)
        Me.AddIdenticalNode(node)

        Return node

    End Function

    ''' <summary>
    ''' The line strip is registered in the parent's Items before the leaf node is built, so the
    ''' node refers to an item that is already stored.
    ''' </summary>
    Friend Function AddGridLineNode(ByVal xyz() As Double, ByVal edgesU() As Integer) As Geometry2DLeafNode

        Dim node As Geometry2DLeafNode
        Dim geob As Geometry2DLineStrip

        geob = New Geometry2DLineStrip(xyz, edgesU)
        Me.mParentGeometry.Items.Add(geob, geob.KeyValue)
        node = New Geometry2DLeafNode(Geometry2DNodeCollection.GetNewKeyValue, geob, Me.mParentGeometry)
        Me.mNodes.Add(node.KeyValue, node)
        Me.AddIdenticalNode(node)

        Return node

    End Function


    ''' <summary>
    ''' Same as the other overload, but the bounding box and timestamp are handed to the line strip
    ''' constructor as given.
    ''' </summary>
    Friend Function AddGridLineNode(ByVal xyz() As Double, ByVal edgesU() As Integer, ByVal aabba As AxisAlignedBoundingBox, ByVal ts As Long) As Geometry2DLeafNode
        Dim node As Geometry2DLeafNode
        Dim geob As Geometry2DLineStrip

        geob = New Geometry2DLineStrip(xyz, edgesU, aabba, ts)
        Me.mParentGeometry.Items.Add(geob, geob.KeyValue)
        node = New Geometry2DLeafNode(Geometry2DNodeCollection.GetNewKeyValue, geob, Me.mParentGeometry)
        Me.mNodes.Add(node.KeyValue, node)
        Me.AddIdenticalNode(node)

        Return node
    End Function


    ''' <summary>
    ''' Like AddGridLineNode, but the item is a Geometry2DGridLine that also carries gridTypeName.
    ''' </summary>
    Friend Function AddSingleGridLineNode(ByVal gridTypeName As String, ByVal xyz() As Double, ByVal edges() As Integer) As Geometry2DLeafNode

        Dim node As Geometry2DLeafNode
        Dim geo2DGridLine As Geometry2DGridLine

        geo2DGridLine = New Geometry2DGridLine(gridTypeName, xyz, edges)
        Me.mParentGeometry.Items.Add(geo2DGridLine, geo2DGridLine.KeyValue)

        node = New Geometry2DLeafNode(Geometry2DNodeCollection.GetNewKeyValue, geo2DGridLine, Me.mParentGeometry)
        Me.mNodes.Add(node.KeyValue, node)
        Me.AddIdenticalNode(node)

        Return node

    End Function

    Friend Function AddSingleGridLineNode(ByVal gridTypeName As String, ByVal xyz() As Double, ByVal edges() As Integer, ByVal aabba As AxisAlignedBoundingBox, ByVal ts As Long) As Geometry2DLeafNode
        Dim node As Geometry2DLeafNode
        Dim geo2DGridLine As Geometry2DGridLine

        geo2DGridLine = New Geometry2DGridLine(gridTypeName, xyz, edges, aabba, ts)
        Me.mParentGeometry.Items.Add(geo2DGridLine, geo2DGridLine.KeyValue)

        node = New Geometry2DLeafNode(Geometry2DNodeCollection.GetNewKeyValue, geo2DGridLine, Me.mParentGeometry)
        Me.mNodes.Add(node.KeyValue, node)
        Me.AddIdenticalNode(node)

        Return node
    End Function

    ''' <summary>
    ''' Reads one node record. With addClass the node gets a fresh key and the stored key is mapped
    ''' to it through the cube's AddNodeKeyMapping. Without it the stored key is kept. An unknown type
    ''' is skipped by its section length and leaves newNode as Nothing, so the caller receives Nothing.
    ''' </summary>
    Friend Function Read(ByVal reader As StreamSectionReader, ByVal addClass As Boolean, ByVal dataCube As Cube, ByVal keyLookupTable As Dictionary(Of Integer, Integer)) As Geometry2DNodeBase
        ' A record starts with the stored Int32 key and a one-byte section type, read in this
        ' order before the body.
        Dim keyValue As Integer
        Dim classCode As Cube.SectionType
        Dim newNode As Geometry2DNodeBase = Nothing

        keyValue = reader.ReadInt32()
        classCode = CType(reader.ReadByte(), Cube.SectionType)

        Select Case classCode
            Case Cube.SectionType.Geometry2DBranchNode
                'we have to read the data to restore the
                'stream reader position even if the write node is already in tha cube
                reader.ReadInt64()
                If addClass Then
                    'load branch wth new key, register the key
                    newNode = New Geometry2DBranchNode(Geometry2DNodeCollection.GetNewKeyValue, reader, Me.ParentGeometry)
                    ' Example: a stored key 17 that gets the new key 230 is registered as 17 →
                    ' 230, so later references can be translated.
                    dataCube.AddNodeKeyMapping(keyValue, newNode.KeyValue)
                Else
                    'simply add branch, never seen anowhere before
                    Geometry2DNodeCollection.SetKeyValueOnDeserialization(keyValue)
                    newNode = New Geometry2DBranchNode(keyValue, reader, Me.ParentGeometry)
                End If

            Case Cube.SectionType.Geometry2DLeafNode
                'we have to read the data to restore the
                'stream reader position even if the write node is already in tha cube
                reader.ReadInt64()
                If addClass Then
                    'load leaf wth new key, register the key
                    newNode = New Geometry2DLeafNode(Geometry2DNodeCollection.GetNewKeyValue, reader, Me.ParentGeometry, addClass, keyLookupTable)
                    dataCube.AddNodeKeyMapping(keyValue, newNode.KeyValue)
                Else
                    'simply add leaf, never seen anowhere before
                    Geometry2DNodeCollection.SetKeyValueOnDeserialization(keyValue)
                    newNode = New Geometry2DLeafNode(keyValue, reader, Me.ParentGeometry, addClass, keyLookupTable)
                End If

        End Select

        ' Only an unrecognised section type leaves newNode empty; the rest of that record is
        ' skipped by its length.
        If newNode Is Nothing Then
            'error or garancy...check
            reader.SkipValue()
        Else
            ' Read nodes go only into mNodes and are not put into the hash buckets, so
            ' TryGetIdenticalNode will not find them unless AddIdenticalNode is called later.
            Me.mNodes.Add(newNode.KeyValue, newNode)
        End If

        Return newNode

    End Function

    ''' <summary>
    ''' Creates and registers a line strip in the parent geometry's Items only; no node is created
    ''' and neither node index changes.
    ''' </summary>
    Friend Function AddLineStrip(ByVal xyz() As Double, ByVal edges() As Integer) As Geometry2DLineStrip
        Dim geo2DLineStrip As Geometry2DLineStrip

        geo2DLineStrip = New Geometry2DLineStrip(xyz, edges)
        Me.mParentGeometry.Items.Add(geo2DLineStrip, geo2DLineStrip.KeyValue)

        Return geo2DLineStrip

    End Function

    Friend Function AddLineStrip(ByVal xyz() As Double, ByVal edges() As Integer, ByVal aabba As AxisAlignedBoundingBox, ByVal timeStamp As Long) As Geometry2DLineStrip
        Dim geo2DLineStrip As Geometry2DLineStrip

        geo2DLineStrip = New Geometry2DLineStrip(xyz, edges, aabba, timeStamp)
        Me.mParentGeometry.Items.Add(geo2DLineStrip, geo2DLineStrip.KeyValue)

        Return geo2DLineStrip

    End Function

    ''' <summary>
    ''' Like AddLineStrip but for a grid line carrying gridTypeName; it also creates no node.
    ''' </summary>
    Friend Function AddSingleGridLine(ByVal gridTypeName As String, ByVal xyz() As Double, ByVal edges() As Integer) As Geometry2DGridLine
        Dim geo2DGridLine As Geometry2DGridLine

        geo2DGridLine = New Geometry2DGridLine(gridTypeName, xyz, edges)
        Me.mParentGeometry.Items.Add(geo2DGridLine, geo2DGridLine.KeyValue)

        Return geo2DGridLine

    End Function

    Friend Function AddSingleGridLine(ByVal gridTypeName As String, ByVal xyz() As Double, ByVal edges() As Integer, ByVal aabba As AxisAlignedBoundingBox, ByVal ts As Long) As Geometry2DGridLine
        Dim geo2DGridLine As Geometry2DGridLine

        geo2DGridLine = New Geometry2DGridLine(gridTypeName, xyz, edges, aabba, ts)
        Me.mParentGeometry.Items.Add(geo2DGridLine, geo2DGridLine.KeyValue)

        Return geo2DGridLine
    End Function

    ''' <summary>
    ''' Yields the nodes in dictionary order; adding or removing nodes while enumerating makes the
    ''' enumerator throw InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of Geometry2DNodeBase) Implements IEnumerable(Of Geometry2DNodeBase).GetEnumerator
        Return Me.mNodes.Values.GetEnumerator
    End Function

    Public Function GetEnumerator1() As IEnumerator
        Return GetEnumerator() 'calling the generic IEnumerator 
    End Function

    ''' <summary>
    ''' The non-generic IEnumerable implementation goes through GetEnumerator1 to the generic
    ''' enumerator, so both walk the same values.
    ''' </summary>
    Private Function GetEnumerator0() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator1()
    End Function

    Friend Sub Release()
        ' Every node is marked disposed before the dictionary is dropped; the items registered in
        ' the parent geometry's Items are not touched here.
        For Each keyValuePair As KeyValuePair(Of Integer, Geometry2DNodeBase) In Me.mNodes
            keyValuePair.Value.SetDisposed()
        Next


        ' With the fields set to Nothing, any later call such as Count or Item raises
        ' NullReferenceException.
        Me.mNodes = Nothing
        Me.mIsIdenticalHash = Nothing
        Me.mParentGeometry = Nothing

    End Sub

End Class
End Namespace
