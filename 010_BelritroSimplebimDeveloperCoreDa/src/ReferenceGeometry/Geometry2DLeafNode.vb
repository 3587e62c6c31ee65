' A leaf of a 2D reference geometry node tree that points to one geometry item by its integer key
' rather than holding geometry itself. The key is looked up in the owning ReferenceGeometry2D's
' Items whenever the item, its bounds or its line arrays are needed, so the leaf only yields data
' while that item is present there. Bounding boxes are accumulated into one shared box through a
' ByRef first flag handed along the tree. Serialization stores only the item key after the base
' class's data and remaps it through a key map when merging into an existing cube.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace ReferenceGeometry
<CLSCompliant(False)>
Public Class Geometry2DLeafNode
    Inherits Geometry2DNodeBase

#Region "Constructors"

    ''' <summary>
    ''' Creates a connected leaf whose item key is left at its default of zero.
    ''' </summary>
    Friend Sub New(keyValue As Integer, referenceGeometry As ReferenceGeometry2D)
        MyBase.New(keyValue, True, referenceGeometry)
    End Sub

    ''' <summary>
    ''' A connected node referring to the item (written for part 010 from Geometry2DNodeCollection's
    ''' calls).
    ''' </summary>
    Friend Sub New(keyValue As Integer, item As Geometry2DItemBase, referenceGeometry As ReferenceGeometry2D)
        MyBase.New(keyValue, True, referenceGeometry)
        m_geometry2DItemKeyValue = item.KeyValue
    End Sub

    ''' <summary>
    ''' A standalone node with a new key referring to the item, not yet connected to the collection
    ''' (written for part 010 from Geometry2DBranchNode's calls).
    ''' </summary>
    Friend Sub New(item As Geometry2DItemBase, referenceGeometry As ReferenceGeometry2D)
        ' The key comes from the collection's key generator, and isConnected is False, so the node
        ' starts detached.
        MyBase.New(Geometry2DNodeCollection.GetNewKeyValue(), False, referenceGeometry)
        m_geometry2DItemKeyValue = item.KeyValue
    End Sub

    ''' <summary>
    ''' Used by GetCopyWithoutTransformation to rebuild a node with the same key and connection
    ''' state as its source.
    ''' </summary>
    Private Sub New(keyValue As Integer, isConnected As Boolean, referenceGeometry As ReferenceGeometry2D)
        MyBase.New(keyValue, isConnected, referenceGeometry)
    End Sub

    ''' <summary>
    ''' Base-class data is read before the item key, so the leaf's only own value sits last,
    ''' matching AppendToStreamSectionInternal.
    ''' </summary>
    Friend Sub New(keyValue As Integer, reader As StreamSectionReader, referenceGeometry As ReferenceGeometry2D, mergingToExistingCube As Boolean, geometryItemMap As Dictionary(Of Integer, Integer))
        MyBase.New(keyValue, reader, referenceGeometry)
        m_geometry2DItemKeyValue = reader.ReadInt32()

        ' When merging, a stored key of 7 mapped to 42 makes the leaf point at item 42 of the
        ' target cube; a key absent from the map throws KeyNotFoundException.
        If mergingToExistingCube Then m_geometry2DItemKeyValue = geometryItemMap(m_geometry2DItemKeyValue)
    End Sub
#End Region

#Region "Private fields"

    Private m_geometry2DItemKeyValue As Integer
#End Region

#Region "Properties"

    ''' <summary>
    ''' Cache for IsGridLine; Nothing means the item type has not been checked yet.
    ''' </summary>
    Private m_isGridLine As Boolean?

    Private Sub SetGeometry2DItem(item As Geometry2DItemBase)
        m_geometry2DItemKeyValue = item.KeyValue
        If TypeOf (item) Is Geometry2DGridLine Then m_isGridLine = True
    End Sub

    Public ReadOnly Property Geometry2DItemKey As Geometry2DItemKey
        Get
            Dim key As Geometry2DItemKey = New Geometry2DItemKey(m_geometry2DItemKeyValue)
            Return key
        End Get
    End Property

    Public ReadOnly Property GeometryItem() As Geometry2DItemBase
        Get
            ' Resolved through the Items lookup on every access; nothing is cached here.
            Return ReferenceGeometry.Items(m_geometry2DItemKeyValue)
        End Get
    End Property

    Public ReadOnly Property IsGridLine As Boolean
        Get
            If Not m_isGridLine.HasValue Then
                Dim gi As Geometry2DItemBase = GeometryItem
                ' A missing item returns False without filling the cache, so a later call checks
                ' again.
                If gi Is Nothing Then Return False
                If TypeOf (gi) Is Geometry2DGridLine Then m_isGridLine = True Else m_isGridLine = False
            End If
            Return m_isGridLine.Value
        End Get
    End Property
#End Region

#Region "Geometry2DNodeBase"

    ''' <summary>
    ''' Returns True if two Geometry2DLeafNodes are identical 
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    Protected Overrides Function IsIdenticalInternal(other As Geometry2DNodeBase) As Boolean
        ' Only item keys are compared; the cast throws InvalidCastException if other is not a leaf
        ' node.
        Return m_geometry2DItemKeyValue = DirectCast(other, Geometry2DLeafNode).m_geometry2DItemKeyValue
    End Function

    ''' <summary>
    ''' Updates IsIdentiticalHash  
    ''' </summary>
    Public Overrides Sub UpdateIsIdenticalHash()
        ' Combines the base transformation hash with the item key; for example, hash 5 and key 3
        ' give 6.
        SetIsIdenticalHash(TransformationIsIdenticalHash Xor m_geometry2DItemKeyValue)
    End Sub

    ''' <summary>
    ''' A leaf has nothing further to connect.
    ''' </summary>
    Protected Overrides Sub ConnectInternal()

    End Sub

    ''' <summary>
    ''' The item's own box is used without applying any transformation. The first contributor
    ''' replaces the shared box and clears first, and later ones only enlarge it.
    ''' </summary>
    Protected Friend Overrides Sub AdjustAABB(ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
        Dim g = ReferenceGeometry.Items(Geometry2DItemKey)
        If g Is Nothing Then Exit Sub
        Dim boundingBox = g.GetAABB()
        If first Then
            AABB.SetAABB(boundingBox)
            first = False
        Else
            AABB.AdjustAABB(boundingBox)
        End If
    End Sub

    Protected Friend Overrides Sub AdjustAABBTransformed(parentTransformation As Double(), ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
        Dim g = ReferenceGeometry.Items(Geometry2DItemKey)
        If g Is Nothing Then Exit Sub
        Dim boundingBox As AxisAlignedBoundingBox = Nothing
        Dim combinedTransformationMatrix As Double() = Nothing
        ' The parent's matrix is combined with this node's matrix when one is given; otherwise
        ' only this node's own Transformation applies.
        If parentTransformation IsNot Nothing Then combinedTransformationMatrix = GetCombinedTransformationMatrix(parentTransformation) Else combinedTransformationMatrix = Transformation
        ' With no matrix or an identity matrix the item's stored box is already correct, so the
        ' per-vertex pass is skipped.
        If combinedTransformationMatrix Is Nothing OrElse ActorHelper.IsIdentityMatrix(combinedTransformationMatrix) Then
            boundingBox = g.GetAABB()
        Else
            Dim vertexArray As Double() = Nothing
            vertexArray = g.VertexArray()
            Dim min As Vector3 = Nothing
            Dim max As Vector3 = Nothing
            If vertexArray IsNot Nothing AndAlso vertexArray.Count() > 0 Then
                Dim transformationMatrix As New Matrix4(combinedTransformationMatrix)
                Dim firstVertex As Boolean = True
                Dim transformedVertex As Vector3 = Nothing
                ' Vertices are flat x, y, z triples, so six values give vertices starting at
                ' indices 0 and 3.
                For vertexIndex As Integer = 0 To vertexArray.Length - 1 Step 3
                    transformedVertex = New Vector3(vertexArray(vertexIndex), vertexArray(vertexIndex + 1), vertexArray(vertexIndex + 2))
                    transformedVertex *= transformationMatrix
                    If firstVertex Then
                        ' The first transformed vertex seeds min and max as separate objects so
                        ' CheckBounds can widen each one independently.
                        min = New Vector3(transformedVertex.mX, transformedVertex.mY, transformedVertex.mZ)
                        max = New Vector3(transformedVertex.mX, transformedVertex.mY, transformedVertex.mZ)
                        firstVertex = False
                    Else
                        ActorHelper.CheckBounds(transformedVertex, min, max)
                    End If
                Next
            End If
            boundingBox = New AxisAlignedBoundingBox(min.mX, min.mY, min.mZ, max.mX, max.mY, max.mZ)
        End If
        If first Then
            AABB.SetAABB(boundingBox)
            first = False
        Else
            AABB.AdjustAABB(boundingBox)
        End If
    End Sub

    ''' <summary>
    ''' Returns a copy of the Geometry2DLeaf node removing all transformations inserted by Geometry2DTransformator
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCopyWithoutTransformation() As Geometry2DLeafNode
        Dim g As Geometry2DLeafNode
        ' The copy keeps the key, connection state, reference geometry and item key. The
        ' transformation is not carried over, and the identity hash is set to 0.
        g = New Geometry2DLeafNode(KeyValue, IsConnected, Me.ReferenceGeometry)
        g.m_geometry2DItemKeyValue = m_geometry2DItemKeyValue
        g.SetIsIdenticalHash(0)
        Return g
    End Function

    Friend Overrides Sub CollectLeafNodes(items As List(Of Geometry2DLeafNode))
        ' Adds itself to the list, which ends the recursion at this node.
        items.Add(Me)
    End Sub

    <CLSCompliant(False)>
    Protected Overrides Sub GetLineArraysInternal(offset As Vector3, ByRef lineVertices As Single(), ByRef lineFeatures As UInt32())
        Dim g As Geometry2DItemBase = GeometryItem
        If g Is Nothing Then Exit Sub

        Dim vertexArray As Double() = g.VertexArray()
        Dim ej As Integer() = g.FeatureArray()
        ' One Single per coordinate; TransformVertices fills it after applying the offset.
        Dim result(vertexArray.Length - 1) As Single
        Dim uintej(ej.Length - 1) As UInteger
        TransformVertices(vertexArray, offset, result)
        For i As Integer = 0 To ej.Length - 1
            ' VB integer conversions are checked by default, so a negative feature index throws
            ' OverflowException here.
            uintej(i) = CType(ej(i), UInt32)
        Next
        lineVertices = result
        lineFeatures = uintej
    End Sub

#End Region

#Region "Serialization"
    Friend Overrides ReadOnly Property StreamSectionType() As Cube.SectionType
        Get
            Return Cube.SectionType.Geometry2DLeafNode
        End Get
    End Property

    Friend Overrides Sub AppendToStreamSectionInternal(writer As StreamSectionWriter)
        ' Writes only the item key; the constructor that reads the stream takes it back after the
        ' base-class data.
        writer.Write(m_geometry2DItemKeyValue)
    End Sub
#End Region

#Region "IDisposable"
    ''' <summary>
    ''' The leaf holds no resources of its own to release.
    ''' </summary>
    Protected Overrides Sub SetDisposedInternal()
    End Sub
#End Region

End Class
End Namespace
