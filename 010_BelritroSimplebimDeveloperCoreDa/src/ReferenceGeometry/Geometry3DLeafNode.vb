' Represents one placed instance of a 3D item in the reference geometry tree: a leaf that stores
' an integer item key and relies on the base node for its own key and transformation. Most members
' look the item up in ReferenceGeometry.Geometry3DItemCollection by that key. They then hand the
' work to the item's IGeometryStorage or IArrayGeometry implementation to produce face, triangle
' and normal arrays, and apply the node's transformation through base helpers. Bounding boxes come
' either from the item's stored box or from transforming every indexed face vertex and taking the
' minimum and maximum. Serialization writes only the item key after the base data, and tree walks
' end here by adding this node, or a transformed standalone copy, to caller-supplied lists.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

Namespace ReferenceGeometry
''' <summary>
''' Description of a 3D item instance in the reference geometry.
''' Instantiation of a node (group/ screen) from a screen with the transformation belonging to this item.
''' </summary>
<CLSCompliant(False)>
Public Class Geometry3DLeafNode
    Inherits Geometry3DNodeBase


    ''' <summary>
    ''' Creates a connected node with the given key; the item key stays at the Integer default of 0
    ''' because this constructor never sets it.
    ''' </summary>
    Friend Sub New(keyValue As Integer, referenceGeometry As ReferenceGeometry3D)
        MyBase.New(keyValue, True, referenceGeometry)
    End Sub

    ''' <summary>
    ''' A connected node referring to the item itemKeyValue (as Geometry3DNodeCollection creates them).
    ''' </summary>
    Friend Sub New(keyValue As Integer, itemKeyValue As Integer, referenceGeometry As ReferenceGeometry3D)
        MyBase.New(keyValue, True, referenceGeometry)
        m_geometry3DItemKeyValue = itemKeyValue
    End Sub

    ''' <summary>
    ''' A standalone node with a new key referring to the item itemKey, not connected to the collection.
    ''' </summary>
    Friend Sub New(itemKey As Geometry3DItemKey, referenceGeometry As ReferenceGeometry3D)
        ' Takes a fresh key from the collection and passes isConnected False, so the node stands
        ' outside the collection; CollectTransformedLeafNodeCopies builds its copies this way.
        MyBase.New(Geometry3DNodeCollection.GetNewKey(), False, referenceGeometry)
        m_geometry3DItemKeyValue = itemKey.Value
    End Sub

    ''' <summary>
    ''' Lets GetCopyWithoutTransformation reproduce the key and connection flag of an existing node
    ''' without going through the public constructor paths.
    ''' </summary>
    Private Sub New(keyValue As Integer, isConnected As Boolean, referenceGeometry As ReferenceGeometry3D)
        MyBase.New(keyValue, isConnected, referenceGeometry)
    End Sub

    Friend Sub New(
        keyValue As Integer,
        reader As StreamSectionReader,
        referenceGeometry As ReferenceGeometry3D,
        mergingToExistingCube As Boolean,
        geometryItemMap As Dictionary(Of Integer, Integer)
    )
        MyBase.New(keyValue, reader, referenceGeometry)
        ' The item key is read right after the base section data, matching
        ' AppendToStreamSectionInternal, which writes it after the base content; changing either
        ' side alone would misalign the stream.
        m_geometry3DItemKeyValue = reader.ReadInt32()
        If (mergingToExistingCube) Then
            ' When merging into an existing cube, item keys in the stream are translated to their
            ' new keys, e.g. a stored 5 mapped to 12 becomes 12; a key absent from the map makes
            ' the Dictionary indexer throw KeyNotFoundException.
            m_geometry3DItemKeyValue = geometryItemMap(m_geometry3DItemKeyValue)
        End If
    End Sub

    Private m_geometry3DItemKeyValue As Integer
    ''' <summary>
    ''' Key of the item instance in the reference geometry
    ''' </summary>
    Public ReadOnly Property [Geometry3DItemKeyValue]() As Integer
        Get
            Return m_geometry3DItemKeyValue
        End Get
    End Property

    ''' <summary>
    ''' Key of the item instance in the reference geometry, as <see cref="DataCube.Identification.Geometry3DItemKey"/> object
    ''' </summary>
    Public ReadOnly Property [Geometry3DItemKey]() As Geometry3DItemKey
        Get
            ' Wraps the stored integer in a new Geometry3DItemKey on every access, so callers get
            ' a value built from the current key each time.
            Return New Geometry3DItemKey(m_geometry3DItemKeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Descriptive <see cref="Geometry3DItemInfo"/> object. Does not include transformation information located in the leaf node.
    ''' </summary>
    ''' <remarks>Referenced 3D item must exist in the <see cref="ReferenceGeometry3D"/> since item instances are only created
    ''' if the descriptive 3D item is imported via the ReferenceGeometry3D.</remarks>
    Public ReadOnly Property [Geometry3DInfo]() As Geometry3DItemInfo
        Get
            Dim result As Geometry3DItemInfo
            Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
            ' When the lookup yields Nothing, an empty Geometry3DItemInfo is returned instead of
            ' failing.
            If (refItem IsNot Nothing) Then
                result = New Geometry3DItemInfo(refItem)
            Else
                result = New Geometry3DItemInfo()
            End If
            Return result
        End Get
    End Property

    Protected Overrides Function IsIdenticalInternal(other As Geometry3DNodeBase) As Boolean
        ' Only the item keys are compared here; the cast throws InvalidCastException if other is
        ' not a Geometry3DLeafNode.
        Return m_geometry3DItemKeyValue = CType(other, Geometry3DLeafNode).m_geometry3DItemKeyValue
    End Function

    Public Overrides Sub UpdateIsIdenticalHash()
        ' The hash combines the base transformation hash with the item key by XOR, e.g.
        ' transformation hash 16 and key 3 give 19, so nodes with equal transformation hash and
        ' equal key get equal hashes.
        MyBase.SetIsIdenticalHash(MyBase.TransformationIsIdenticalHash Xor m_geometry3DItemKeyValue)
    End Sub

    ''' <summary>
    ''' A leaf has no child nodes, so connecting needs no extra work here.
    ''' </summary>
    Protected Overrides Sub ConnectInternal()
    End Sub


    Public Sub FillFaceArraysWithNormals(
        vertices As Double(),
        faceIndices As Int32(),
        ByRef vertexCount As Integer,
        ByRef faceIndiciesCount As Integer
    )
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        ' The item must be valid and the cube must resolve to Compressed storage; any other case
        ' raises InvalidOperationException. The running counts are passed on ByRef, so any change
        ' the storage call makes to them reaches the caller.
        If (refItem.IsValid) Then
            If (ReferenceGeometry.GeometryStorageTypeResolved = GeometryStorageType.Compressed) Then
                CType(refItem, IGeometryStorage).AppendFaceArraysWithNormals(vertexCount, faceIndiciesCount, vertices, faceIndices)
            Else
                Throw New InvalidOperationException("Geometry3DItem is not convertible to Geometry3DItemCompressed object. (3DLeafNode.FillFaceArraysWithNormals)")
            End If
        Else
            Throw New InvalidOperationException("Geometry3DItem is not valid. (3DLeafNode)")
        End If
    End Sub

    Public Sub FillTriangleWithNormalsArrays(
        vertices As Double(),
        normals As Double(),
        triangles As Integer(),
        faceIndices As Integer(),
        ByRef vertexCount As Integer,
        ByRef faceIndiciesCount As Integer
    )
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        If (refItem.IsValid) Then
            ' Unlike FillFaceArraysWithNormals, both Compressed and Array storage are accepted
            ' here, each through its own interface.
            If (ReferenceGeometry.GeometryStorageTypeResolved = GeometryStorageType.Compressed) Then
                CType(refItem, IGeometryStorage).AppendTriangleAndFaceArraysWithNormals(vertexCount, faceIndiciesCount, vertices, normals, triangles, faceIndices)
            ElseIf (ReferenceGeometry.GeometryStorageTypeResolved = GeometryStorageType.Array) Then
                CType(refItem, IArrayGeometry).AppendTriangleAndFaceArraysWithNormals(vertexCount, faceIndiciesCount, vertices, normals, triangles, faceIndices)
            Else
                Throw New InvalidOperationException("Improper GeometryStorageType. (3DLeafNode.FillTriangleWithNormalsArrays)")
            End If
        Else
            Throw New InvalidOperationException("Geometry3DItem is not valid. (3DLeafNode)")
        End If
    End Sub

    Public Function UniqueVertexCountWithNormals() As Integer
        Dim result As Integer
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        ' No validity check is made here; only Compressed storage can give the count, and any
        ' other storage type raises InvalidOperationException.
        If (ReferenceGeometry.GeometryStorageTypeResolved = GeometryStorageType.Compressed) Then
            result = CType(refItem, IGeometryStorage).GetUniqueVertexCountWithNormals
        Else
            Throw New InvalidOperationException(
                "Geometry3DItem is not convertible to Geometry3DItemCompressed object. (3DLeafNode.UniqueVertexCountWithNormals)"
            )
        End If
        Return result
    End Function

    Protected Friend Overrides Sub FillGeometryStorageInfo(info As Geometry3DItemInfo)
        ' Adds this node's descriptive info, which is an empty Geometry3DItemInfo when the item
        ' cannot be found.
        info.Add(Geometry3DInfo)
    End Sub

    Protected Friend Overrides Sub AdjustAABB(ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        ' A missing item adds nothing and leaves first unchanged, so the next node that has
        ' geometry still initializes the box.
        If (refItem IsNot Nothing) Then
            Dim aabb2 As AxisAlignedBoundingBox = refItem.AABB
            ' The first contributing box replaces AABB outright and clears first; later boxes only
            ' widen it. This lets one shared AABB and flag be passed through a whole tree walk.
            If (first) Then
                AABB.SetAABB(aabb2)
                first = False
            Else
                AABB.AdjustAABB(aabb2)
            End If
        End If
    End Sub

    Protected Friend Overrides Sub AdjustAABBTransformed(parentTransformation As Double(), ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        ' Only items implementing IGeometryStorage contribute; for any other item AABB and first
        ' are left untouched.
        If (TypeOf refItem Is IGeometryStorage) AndAlso (refItem IsNot Nothing) Then
            Dim itemAABB As AxisAlignedBoundingBox = Nothing
            Dim combinedTransformation As Double() = Nothing
            If (parentTransformation IsNot Nothing) Then
                ' With a parent transformation the base combines it with this node's own
                ' transformation; without one, only the node's own transformation applies.
                combinedTransformation = GetCombinedTransformation(parentTransformation)
            Else
                combinedTransformation = Transformation
            End If

            ' With no transformation or an identity matrix, the item's stored box is already
            ' correct and the per-vertex pass is skipped.
            If (combinedTransformation IsNot Nothing) AndAlso (Not ActorHelper.IsIdentityMatrix(combinedTransformation)) Then
                Dim faceVertices As Double() = Nothing
                Dim faceIndices As Long() = Nothing
                Dim minPoint As Vector3 = Nothing
                Dim maxPoint As Vector3 = Nothing
                CType(refItem, IGeometryStorage).GetFaceArrays(faceVertices, faceIndices)
                ' Items without face vertices return before touching AABB or first.
                If (faceVertices Is Nothing) Then
                    Return
                End If
                If (faceVertices.Count = 0) Then
                    Return
                End If

                Dim combinedTransformationMx As New Matrix4(combinedTransformation)
                Dim isFirstVertex As Boolean = True
                Dim v As Vector3 = Nothing
                ' Negative entries in faceIndices are skipped. Each other entry i addresses the
                ' vertex at positions i*3, i*3+1 and i*3+2 of the flat array, e.g. index 4 reads
                ' elements 12, 13 and 14. Vertices shared by several faces are visited again,
                ' which does not change a minimum or maximum.
                For idx As Integer = 0 To (faceIndices.Length - 1)
                    If (faceIndices(idx) >= 0) Then
                        v = New Vector3(
                            faceVertices(Convert.ToInt32(faceIndices(idx) * 3)),
                            faceVertices(Convert.ToInt32(faceIndices(idx) * 3 + 1)),
                            faceVertices(Convert.ToInt32(faceIndices(idx) * 3 + 2))
                        )
                        ' Transforming each vertex before taking bounds gives the box of the
                        ' transformed shape, which can be tighter than a transformed copy of the
                        ' item's stored box.
                        v *= combinedTransformationMx
                        If (isFirstVertex) Then
                            minPoint = New Vector3(v.mX, v.mY, v.mZ)
                            maxPoint = New Vector3(v.mX, v.mY, v.mZ)
                            isFirstVertex = False
                        Else
                            ActorHelper.CheckBounds(v, minPoint, maxPoint)
                        End If
                    End If
                Next
                itemAABB = New AxisAlignedBoundingBox(
                    minPoint.mX, minPoint.mY, minPoint.mZ,
                    maxPoint.mX, maxPoint.mY, maxPoint.mZ
                )
            Else
                itemAABB = refItem.AABB
            End If

            ' Same first-box-initializes, later-boxes-widen rule as AdjustAABB.
            If (first) Then
                AABB.SetAABB(itemAABB)
                first = False
            Else
                AABB.AdjustAABB(itemAABB)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calculates the bounding box excluding transformations included in this leaf node.
    ''' </summary>
    Public Function GetAABBWithOutTransformation(parentTransformation As Double()) As AxisAlignedBoundingBox
        ' Stays Nothing when the item does not implement IGeometryStorage.
        Dim result As AxisAlignedBoundingBox = Nothing
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        If (TypeOf refItem Is IGeometryStorage) AndAlso (refItem IsNot Nothing) Then
            Dim cumulativeTransformation As Matrix4 = Nothing
            Dim itemTransformationScale As Matrix4 = Nothing
            Dim parentTransformationScale As Matrix4 = Nothing
            ' Only the scale parts of the parent and of this node's transformation are gathered,
            ' so rotation and translation are not applied. When both exist they are multiplied
            ' parent first, then item.
            ActorHelper.TryGetScaleTransformation(parentTransformation, parentTransformationScale)
            ActorHelper.TryGetScaleTransformation(Transformation, itemTransformationScale)
            If (parentTransformationScale IsNot Nothing) Then
                If (itemTransformationScale IsNot Nothing) Then
                    cumulativeTransformation = parentTransformationScale * itemTransformationScale
                Else
                    cumulativeTransformation = parentTransformationScale
                End If
            ElseIf (itemTransformationScale IsNot Nothing) Then
                cumulativeTransformation = itemTransformationScale
            End If

            ' With no scale on either side, the item's stored box is returned unchanged.
            If (cumulativeTransformation IsNot Nothing) Then
                Dim faceVertices As Double() = Nothing
                Dim faceIndices As Long() = Nothing
                CType(refItem, IGeometryStorage).GetFaceArrays(faceVertices, faceIndices)
                Dim minPoint As Vector3 = Nothing
                Dim maxPoint As Vector3 = Nothing
                If (faceVertices IsNot Nothing) AndAlso (faceVertices.Count > 0) Then
                    Dim isFirstVertex As Boolean = True
                    Dim v As Vector3 = Nothing
                    ' Same vertex walk as AdjustAABBTransformed: negative indices are skipped and
                    ' each remaining index addresses three consecutive doubles.
                    For idx As Integer = 0 To (faceIndices.Length - 1)
                        If (faceIndices(idx) >= 0) Then
                            v = New Vector3(
                                faceVertices(Convert.ToInt32(faceIndices(idx) * 3)),
                                faceVertices(Convert.ToInt32(faceIndices(idx) * 3 + 1)),
                                faceVertices(Convert.ToInt32(faceIndices(idx) * 3 + 2))
                            )
                            v *= cumulativeTransformation
                            If (isFirstVertex) Then
                                minPoint = New Vector3(v.mX, v.mY, v.mZ)
                                maxPoint = New Vector3(v.mX, v.mY, v.mZ)
                                isFirstVertex = False
                            Else
                                ActorHelper.CheckBounds(v, minPoint, maxPoint)
                            End If
                        End If
                    Next
                End If
                result = New AxisAlignedBoundingBox(
                    minPoint.mX, minPoint.mY, minPoint.mZ,
                    maxPoint.mX, maxPoint.mY, maxPoint.mZ
                )
            Else
                result = refItem.AABB
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Gets a copy of nodes from this leafnode without the transformation.
    ''' </summary>
    Public Function GetCopyWithoutTransformation() As Geometry3DLeafNode
        ' The copy keeps this node's key, connection flag and item key. Its transformation is
        ' never set, and its hash is forced to 0 rather than recomputed; a later
        ' UpdateIsIdenticalHash call would derive it again.
        Dim result As Geometry3DLeafNode = New Geometry3DLeafNode(Me.KeyValue, Me.IsConnected, Me.ReferenceGeometry)
        result.m_geometry3DItemKeyValue = Me.m_geometry3DItemKeyValue
        result.SetIsIdenticalHash(0)
        Return result
    End Function

    Protected Overrides Sub GetFaceArraysInternal(withNormals As Boolean, withBranchTransformation As Boolean, ByRef faceVertices As Double(), ByRef faceIndices As Int64())
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        ' For items without IGeometryStorage both outputs become Nothing, so callers must handle a
        ' Nothing result.
        If (TypeOf refItem Is IGeometryStorage) Then
            If withNormals Then
                CType(refItem, IGeometryStorage).GetFaceArraysWithNormals(faceVertices, faceIndices)
            Else
                CType(refItem, IGeometryStorage).GetFaceArrays(faceVertices, faceIndices)
            End If
            ' The vertices are transformed by this node's transformation after being fetched,
            ' using the normal-aware variant when normals are interleaved in the array.
            If withNormals Then
                TransformVerticesWithNormals(faceVertices, Nothing)
            Else
                MyBase.TransformVertices(faceVertices, Nothing)
            End If
        Else
            faceVertices = Nothing
            faceIndices = Nothing
        End If
    End Sub

    <CLSCompliant(False)>
    Protected Overrides Sub GetTriangleAndFaceArraysWithNormalsInternal(
        offset As Vector3,
        ByRef vertices As Single(),
        ByRef normals As Single(),
        ByRef triangleIndices As UInteger(),
        ByRef faceIndices As Int32(),
        ByRef features As UInteger()
    )
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        If (TypeOf refItem Is IGeometryStorage) Then
            ' Here the storage applies the transformation and offset itself, so no separate
            ' transform step follows.
            CType(refItem, IGeometryStorage).GetTriangleAndFaceArraysWithNormals(Transformation, offset, vertices, normals, triangleIndices, faceIndices)
            ' features holds a single entry giving the length of the triangle index array, e.g. 12
            ' triangles with 36 indices give features(0) = 36.
            features = New UInteger(0) {}
            features(0) = Convert.ToUInt32(triangleIndices.Length)
        Else
            vertices = Nothing
            normals = Nothing
            triangleIndices = Nothing
            faceIndices = Nothing
            features = Nothing
        End If
    End Sub

    Protected Overrides Sub GetTriangleArraysInternal(ByRef vertices As Double(), ByRef triangleIndices As Int32())
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        If (TypeOf refItem Is IGeometryStorage) Then
            CType(refItem, IGeometryStorage).GetTriangleArrays(vertices, triangleIndices)
            ' Plain triangle vertices are transformed with an explicit zero offset vector.
            TransformVertices(vertices, New Vector3(0, 0, 0))
        Else
            vertices = Nothing
            triangleIndices = Nothing
        End If
    End Sub

    Protected Overrides Sub GetTriangleArraysWithNormalsInternal(ByRef vertices As Double(), ByRef triangleIndices As Int32())
        Dim refItem As Geometry3DItem = ReferenceGeometry.Geometry3DItemCollection(Geometry3DItemKey)
        If (TypeOf refItem Is IGeometryStorage) Then
            ' The storage call appends to the arrays passed in, and the normal-aware transform is
            ' applied to the vertex array afterwards.
            CType(refItem, IGeometryStorage).AppendTriangleArraysWithNormals(vertices, triangleIndices)
            TransformVerticesWithNormals(vertices, Nothing)
        Else
            vertices = Nothing
            triangleIndices = Nothing
        End If
    End Sub

    Friend Overrides Sub CollectLeafNodes(items As List(Of Geometry3DLeafNode))
        ' The tree walk stops at a leaf: the node adds itself and has no children to visit.
        items.Add(Me)
    End Sub

    Friend Overrides Sub CollectTransformedLeafNodeCopies(
        parentTransformation As Matrix4,
        items As List(Of Geometry3DLeafNode),
        leafNodeKeyMap As Dictionary(Of Geometry3DNodeKey, Geometry3DNodeKey)
    )
        ' Each visit produces a new unconnected node with a fresh key that refers to the same
        ' item.
        Dim leafNode As Geometry3DLeafNode = New Geometry3DLeafNode(Geometry3DItemKey, ReferenceGeometry)
        Dim combinedTransformation As Double() = New Double(15) {}
        ' Four cases: parent times own, parent only, a copy of own only, or no transformation at
        ' all, in which case the new node keeps its default.
        If (parentTransformation IsNot Nothing) Then
            If (Transformation IsNot Nothing) Then
                Dim thisTransformation As Matrix4 = New Matrix4(Transformation)
                thisTransformation = parentTransformation * thisTransformation
                leafNode.Transformation = thisTransformation.Get
            Else
                leafNode.Transformation = parentTransformation.Get
            End If
        ElseIf (Transformation IsNot Nothing) Then
            ' Copying into a fresh 16-element array means the new node does not share the array
            ' with this node.
            Transformation.CopyTo(combinedTransformation, 0)
            For m As Integer = 0 To (Transformation.Length - 1)
                combinedTransformation(m) = Transformation(m)
            Next
            leafNode.Transformation = combinedTransformation
        End If
        ' Only the first copy made for a given original key is recorded, while every visit still
        ' adds a new copy to items, so repeated visits produce more copies than map entries.
        If (Not leafNodeKeyMap.ContainsKey(Key)) Then
            leafNodeKeyMap.Add(Key, leafNode.Key)
        End If
        items.Add(leafNode)
    End Sub

    Protected Overrides Sub ResolveNodeUsageInternal(item As Dictionary(Of Geometry3DNodeBase, Boolean))
    End Sub

    Friend Overrides ReadOnly Property [StreamSectionType]() As Cube.SectionType
        Get
            ' Tags the stream section so the reader can tell this node type apart from other node
            ' types.
            Return Cube.SectionType.Geometry3DLeafNode
        End Get
    End Property

    Friend Overrides Sub AppendToStreamSectionInternal(writer As StreamSectionWriter)
        ' Only the item key is written here; the reading constructor reads it back immediately
        ' after the base section data.
        writer.Write(m_geometry3DItemKeyValue)
    End Sub

    ''' <summary>
    ''' A leaf holds no resources of its own beyond the base, so nothing extra is released.
    ''' </summary>
    Protected Overrides Sub SetDisposedInternal()
    End Sub


End Class
End Namespace
