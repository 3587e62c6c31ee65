' Holds the state every node of the reference geometry tree shares: an integer key, an optional
' 16-value transformation, a connection flag, an owning ReferenceGeometry3D and a hash used to
' find identical nodes. Public entry points for bounding boxes, face and triangle arrays, leaf
' collection and serialization delegate to MustOverride members, so subclasses supply the geometry
' while this base handles caching, combines parent and own transformations and provides vertex
' transformation helpers. Connected nodes keep their hash registered with the owner's node
' collection and re-register it whenever the hash changes. Equality, ordering and hashing all use
' the key alone, while IsIdentical compares content.
#Region "Imports"

Imports System.Collections.ObjectModel

Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

#End Region

Namespace ReferenceGeometry

  ''' <summary>
  ''' Base class of all leaf and composite nodes in the reference geometry tree.
  ''' </summary>
  <System.CLSCompliant(False)>
  Public MustInherit Class Geometry3DNodeBase
        Implements IEquatable(Of Geometry3DNodeBase), IComparable(Of Geometry3DNodeBase)

#Region "Constructors"
        ''' <summary>
        ''' Constructor of a geometry node.
        ''' </summary>
        ''' <param name="keyValue">Key of the geometry node.</param>
        ''' <param name="isConnected">Connection state of the geometry node.</param>
        ''' <param name="referenceGeometry">Reference geometry the node is part of.</param>
        <System.Runtime.CompilerServices.MethodImpl(
    System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Friend Sub New(ByVal keyValue As Integer, _
                       ByVal isConnected As Boolean, _
                       ByVal referenceGeometry As ReferenceGeometry3D)

      ' The node starts in whatever connection state the caller passes; an unconnected node can
      ' join the owner's node collection later through Connect.
      _key = keyValue
      _isConnected = isConnected
      _referenceGeometry = referenceGeometry

      ' Bounding-box caches start empty, so the first read of each property computes it from the
      ' subclass.
      _aabb = Nothing
      _AABBTransformed = Nothing
      _AABBRotated = Nothing

    End Sub

    ''' <summary>
    ''' Constructor to initialize a geometry node instance from stream.
    ''' </summary>
    ''' <param name="keyValue">Key of the geometry node.</param>
    ''' <param name="reader">Stream reader.</param>
    ''' <param name="referenceGeometry">Reference geometry the node is part of.</param>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal keyValue As Integer, _
                   ByVal reader As StreamSectionReader, _
                   ByVal referenceGeometry As ReferenceGeometry3D)

      ' Nodes read from a stream are treated as connected at once, without going through Connect.
      _key = keyValue
      _isConnected = True

      _referenceGeometry = referenceGeometry

      ' The layout read here must match AppendToStreamSection: a Boolean presence flag, 16 Doubles
      ' only when it is True, then the Int32 hash. The key is read by the caller and passed in.
      If reader.ReadBoolean() Then
        _transformation = New Double() {reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(),
                                        reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble()}
      Else
        _transformation = Nothing
      End If

      ' The hash is restored as written rather than recomputed through UpdateIsIdenticalHash.
      _isIdenticalHash = reader.ReadInt32()

      _aabb = Nothing
      _AABBTransformed = Nothing
      _AABBRotated = Nothing

    End Sub '  End Constructor

#End Region '  Constructors

#Region "Properties"

    ''' <summary>
    ''' Content hash used as a quick first filter in IsIdentical and as the value registered with
    ''' the owner's node collection while connected.
    ''' </summary>
    Public ReadOnly Property IsIdenticalHash() As Integer
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        Return _isIdenticalHash
      End Get
    End Property

        ''' <summary>
        ''' Key of the geometry node.
        ''' </summary>
        ''' <value>Key of the geometry node.</value>
        Public ReadOnly Property KeyValue() As Integer
            <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
            Get
                Return _key
            End Get
        End Property

        ''' <summary>
        ''' Wraps the integer key in a new Geometry3DNodeKey on each read; that is the key type used
        ''' in the leaf key map.
        ''' </summary>
        Public ReadOnly Property Key() As Geometry3DNodeKey
            <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
            Get
                Return New Geometry3DNodeKey(_key)
            End Get
        End Property

        ''' <summary>
        ''' Connection state of the geometry node.
        ''' </summary>
        ''' <value>Connection state of the geometry node.</value>
        Public ReadOnly Property IsConnected() As Boolean
            <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
            Get
                Return _isConnected
            End Get
        End Property

    ''' <summary>
    ''' Owner of this node; it becomes Nothing after Dispose.
    ''' </summary>
    Public ReadOnly Property ReferenceGeometry() As ReferenceGeometry3D
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        Return _referenceGeometry
      End Get
    End Property

    ''' <summary>
    ''' True whenever an array is stored, including an identity matrix; callers that want to skip
    ''' identity matrices test that separately.
    ''' </summary>
    Public ReadOnly Property HasTransformation() As Boolean
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        Return _transformation IsNot Nothing
      End Get
    End Property

    ''' <summary>
    ''' Raw 16-element matrix array stored as given, with Nothing meaning the node has no own
    ''' transformation.
    ''' </summary>
    Public Property Transformation() As Double()
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        Return _transformation
      End Get
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Set(ByVal Value As Double())
        ' When connected, UpdateIsIdenticalHash runs after the new array is stored, so the
        ' subclass sees the new matrix; a disconnected node's hash is not touched here.
        _transformation = Value
        If IsConnected Then UpdateIsIdenticalHash()
      End Set
    End Property

    ''' <summary>
    ''' Builds a fresh Geometry3DItemInfo on every read and lets the subclass fill it.
    ''' </summary>
    Public ReadOnly Property ResolvedGeometryStorageInfo() As Geometry3DItemInfo
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        Dim info As New Geometry3DItemInfo
        Me.FillGeometryStorageInfo(info)
        Return info
      End Get
    End Property

    ''' <summary>
    ''' Lazily computed box: the subclass grows an initially empty box with first set to True, and
    ''' the result is kept in _aabb for later reads.
    ''' </summary>
    Public ReadOnly Property AABB() As AxisAlignedBoundingBox
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        If (Not _aabb.HasValue) Then
          Dim bounds As AxisAlignedBoundingBox = Nothing
          Me.AdjustAABB(bounds, True)
          _aabb = bounds
        End If
        Return _aabb
      End Get
    End Property

    ''' <summary>
    ''' Computed with a Nothing parent transformation on first read and then cached; the setter lets
    ''' callers and subclasses overwrite or seed the cached value.
    ''' </summary>
    Public Property AABBRotated() As AxisAlignedBoundingBox
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        If Not _AABBRotated.HasValue() Then
          Dim aab_rot As AxisAlignedBoundingBox = Nothing
          Me.AdjustAABBTransformed(Nothing, aab_rot, True)
          _AABBRotated = aab_rot
        End If
        Return _AABBRotated
      End Get
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Set(ByVal Value As AxisAlignedBoundingBox)
        _AABBRotated = Value
      End Set
    End Property

    ''' <summary>
    ''' Computed with a Nothing parent transformation on first read and cached; GetAABBTransformed
    ''' also stores into it when given an identity matrix.
    ''' </summary>
    Public Property AABBTransformed() As AxisAlignedBoundingBox
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        If Not _AABBTransformed.HasValue() Then
          Dim aab_trans As AxisAlignedBoundingBox = Nothing
          Me.AdjustAABBTransformed(Nothing, aab_trans, True)
          _AABBTransformed = aab_trans
        End If
        Return _AABBTransformed
      End Get
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Set(value As AxisAlignedBoundingBox)
        _AABBTransformed = value
      End Set
    End Property

#End Region '  Properties

#Region "Methods"

    ''' <summary>
    ''' Computes the box under the given matrix on every call. An identity matrix is treated like no
    ''' parent transformation, so only then is the result also stored as the AABBTransformed cache.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function GetAABBTransformed(transformationMatrix As Matrix4) As AxisAlignedBoundingBox
      Dim res As AxisAlignedBoundingBox = Nothing
      Me.AdjustAABBTransformed(transformationMatrix.Get(), res, True)
      If ActorHelper.IsIdentityMatrix(transformationMatrix.Get()) Then
        MyClass.AABBTransformed = res
      End If
      Return res
    End Function

    ''' <summary>
    ''' Array form of GetCombinedTransformationMatrix: wraps the parent array in a Matrix4 when
    ''' present and unwraps the result.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Function GetCombinedTransformation(parentTransformation As Double()) As Double()

      Dim trafo As Double() = Nothing
      Dim trafo_mat As Matrix4 = Me.GetCombinedTransformationMatrix(If(parentTransformation Is Nothing, Nothing, New Matrix4(parentTransformation)))
      ' Both "no transformation" and an identity combination come back as Nothing.
      If (trafo_mat IsNot Nothing) Then
        trafo = trafo_mat.Get()
      End If
      Return trafo
    End Function

    ''' <summary>
    ''' Combines the parent and own matrices, ignoring any that is Nothing or identity. With both
    ''' present the result is parent * own, parent on the left; with only the parent it is the
    ''' parent instance itself, not a copy; with only the own matrix a new Matrix4 over it; with
    ''' neither, Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Function GetCombinedTransformationMatrix(parentTransformation As Matrix4) As Matrix4

      Dim resultTransformation As Matrix4 = Nothing
      If Me.HasTransformation AndAlso (Not ActorHelper.IsIdentityMatrix(Me.Transformation)) Then
        resultTransformation = New Matrix4(Me.Transformation)
      End If
      If (parentTransformation IsNot Nothing) AndAlso (Not ActorHelper.IsIdentityMatrix(parentTransformation.Get())) Then
        If resultTransformation IsNot Nothing Then
          resultTransformation = parentTransformation * resultTransformation
        Else
          resultTransformation = parentTransformation
        End If
      End If
      Return resultTransformation

    End Function

    ''' <summary>
    ''' Unlike AABB, recomputes the box on every read and never caches it.
    ''' </summary>
    Public ReadOnly Property ResolvedAABB() As AxisAlignedBoundingBox
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        Dim bounds As AxisAlignedBoundingBox = Nothing
        Me.AdjustAABB(bounds, True)
        Return bounds
      End Get
    End Property

    ''' <summary>
    ''' Connecting happens once: an already connected node is left alone. The flag is set before
    ''' ConnectInternal, so members that test IsConnected during it, such as the Transformation
    ''' setter and SetIsIdenticalHash, treat the node as connected.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Friend Sub Connect()
      If (Not _isConnected) Then
        Me.ReferenceGeometry.Nodes.Add(Me)
        _isConnected = True
        Me.ConnectInternal()
      End If
    End Sub

    ''' <summary>
    ''' Keeps the owner's hash registration in step with the stored hash.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Sub SetIsIdenticalHash(value As Integer)
      If IsConnected AndAlso value <> _isIdenticalHash Then

        ' The order matters: the old hash is passed to UnwireHashCheck explicitly, the field is
        ' then changed, and WireHashCheck receives the node already carrying the new value.
        ' Unconnected nodes, or an unchanged value, skip the re-registration and only store the
        ' value below.
        With _referenceGeometry.Nodes
          .UnwireHashCheck(_isIdenticalHash, Me.KeyValue)
          _isIdenticalHash = value
          .WireHashCheck(Me)
        End With

      End If

      _isIdenticalHash = value
    End Sub

    ''' <summary>
    ''' Returns if the other node is identical.
    ''' </summary>
    ''' <param name="other">Other geometry node.</param>
    ''' <returns>If the other geometry node is identical.</returns>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function IsIdentical(other As Geometry3DNodeBase) As Boolean

      ' The same key means the same node. Otherwise the cheap hash comparison rejects most pairs
      ' before the type check, the element-wise matrix comparison and the subclass content check
      ' run, in that order.
      If _key = other._key Then
        Return True

      ElseIf Me.IsIdenticalHash = other.IsIdenticalHash Then

        '  Check if geometry node types are identical before we try to cast.
        If Me.GetType() Is other.GetType() Then

          ' Me(other) calls the default property TransformationsAreIdentical.
          If Me(other) Then  'detect identical trafos

            Return Me.IsIdenticalInternal(other)

          Else

            Return False

          End If

        Else

          Return False

        End If

      Else

        Return False

      End If

    End Function

#End Region '  Methods

#Region "Operators/Interface Implementations"

    ''' <summary>
    ''' XOR of the 16 element hash codes, or 0 without a transformation. XOR ignores element order,
    ''' so arrays holding the same values in different positions hash alike;
    ''' TransformationsAreIdentical tells such arrays apart.
    ''' </summary>
    Protected ReadOnly Property TransformationIsIdenticalHash() As Integer
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
        Dim Result As Integer

        If HasTransformation Then
          Result = _transformation(0).GetHashCode() Xor _transformation(1).GetHashCode() Xor _transformation(2).GetHashCode() Xor _transformation(3).GetHashCode() Xor _transformation(4).GetHashCode() Xor _transformation(5).GetHashCode() Xor _transformation(6).GetHashCode() Xor _transformation(7).GetHashCode() Xor _transformation(8).GetHashCode() Xor _transformation(9).GetHashCode() Xor _transformation(10).GetHashCode() Xor _transformation(11).GetHashCode() Xor _transformation(12).GetHashCode() Xor _transformation(13).GetHashCode() Xor _transformation(14).GetHashCode() Xor _transformation(15).GetHashCode()

        Else
          Result = 0

        End If

        Return Result

      End Get
    End Property

    ''' <summary>
    ''' Exact element-wise comparison of the two arrays with no tolerance, so values differing only
    ''' in the last bit are unequal. Two nodes without a transformation count as identical; one with
    ''' and one without never do. Both arrays need at least 16 values.
    ''' </summary>
    Default Protected ReadOnly Property TransformationsAreIdentical(other As Geometry3DNodeBase) As Boolean
      <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
      Get
          If Me.HasTransformation Then
              If other.HasTransformation Then

                  For i As Integer = 0 To 16 - 1
                      If _transformation(i) <> other._transformation(i) Then Return False

                  Next
                  Return True

              Else
                  Return False

              End If

          Else
              Return Not other.HasTransformation

          End If
      End Get
    End Property

    ''' <summary>
    ''' withBranchTransformation is True here and False in GetFaceArraysWithOutBranchTransformation;
    ''' what the flag changes is left to the subclass.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub GetFaceArrays(withNormals As Boolean, ByRef faceVertices As Double(), ByRef faceIndices As Long())
      Me.GetFaceArraysInternal(withNormals, True, faceVertices, faceIndices)

    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub GetFaceArraysWithOutBranchTransformation(withNormals As Boolean, ByRef faceVertices As Double(), ByRef faceIndices As Long())
      Me.GetFaceArraysInternal(withNormals, False, faceVertices, faceIndices)

    End Sub

    ''' <summary>
    ''' Returns the normal arrays, vertex arrays and the feature attribute arrays for 3D rendering.
    ''' </summary>
    ''' <param name="offset">Offset to the values of the vertex arrays.</param>
    ''' <param name="vertices">Vertex arrays of the geometry node.</param>
    ''' <param name="normals">Normal arrays of the geometry node.</param>
    ''' <param name="triangleIndices">Triangle indices arrays of the geometry node.</param>
    ''' <param name="faceIndices">Face indices arrays of the geometry node.</param>
    ''' <param name="features">Face and edge attributes of the geometry node.</param>
    <System.CLSCompliant(False)>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub GetTriangleAndFaceArraysWithNormals(offset As Vector3,
                                                     ByRef vertices As Single(),
                                                     ByRef normals As Single(),
                                                     ByRef triangleIndices As UInt32(),
                                                     ByRef faceIndices As Int32(),
                                                     ByRef features As UInt32())

      ' The ByRef arrays are allocated and filled by the subclass.
      Me.GetTriangleAndFaceArraysWithNormalsInternal(offset,
                                                     vertices,
                                                     normals,
                                                     triangleIndices,
                                                     faceIndices,
                                                     features)
    End Sub

    ''' <summary>
    ''' Returns the vertex arrays and the triangle indices arrays.
    ''' </summary>
    ''' <param name="vertices">Vertex arrays of the geometry node.</param>
    ''' <param name="triangleIndices">Triangle indices arrays of the geometry node.</param>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub GetTriangleArrays(ByRef vertices As Double(), ByRef triangleIndices As Int32())
      Me.GetTriangleArraysInternal(vertices, triangleIndices)

    End Sub

    ''' <summary>
    ''' Returns the vertex arrays and the triangle indices arrays.
    ''' </summary>
    ''' <param name="vertices">Vertex arrays of the geometry node.</param>
    ''' <param name="triangleIndices">Triangle indices arrays of the geometry node.</param>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub GetTriangleArraysWithNormals(ByRef vertices As Double(), ByRef triangleIndices As Int32())
      Me.GetTriangleArraysWithNormalsInternal(vertices, triangleIndices)

    End Sub

    ''' <summary>
    ''' Gathers leaves through the subclass walk into a fresh list and returns a read-only view of
    ''' that list.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function GetLeafNodes() As ReadOnlyCollection(Of Geometry3DLeafNode)
      Dim leafNodes As New List(Of Geometry3DLeafNode)
      Me.CollectLeafNodes(leafNodes)
      Return leafNodes.AsReadOnly()

    End Function

    ''' <summary>
    ''' Returns a set of copied GeometryNodes for all leaf nodes.
    ''' </summary>
    ''' <param name="newLeafNodes">Set of copied GeometryNodes for all leaf nodes.</param>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub GetTransformedLeafNodeCopies(ByRef newLeafNodes As ReadOnlyCollection(Of Geometry3DLeafNode),
                                            ByRef leafNodeKeyMap As Dictionary(Of Geometry3DNodeKey, Geometry3DNodeKey))
      ' The walk starts with a Nothing parent matrix; the subclass adds leaf copies to the list
      ' and records key pairs in keyMap. Both outputs are new objects on every call.
      Dim leafNodes As New List(Of Geometry3DLeafNode)
      Dim keyMap As New Dictionary(Of Geometry3DNodeKey, Geometry3DNodeKey)

      Me.CollectTransformedLeafNodeCopies(Nothing, leafNodes, keyMap)

      newLeafNodes = leafNodes.AsReadOnly
      leafNodeKeyMap = keyMap

    End Sub

    ''' <summary>
    ''' Transforms packed x, y, z Single triples in place by this node's own matrix, then subtracts
    ''' the offset. Values are widened to Double, transformed and offset in Double, then narrowed
    ''' once, so the subtraction happens before precision is lost. Example: a transformed point
    ''' (1012.5, 20, 3) with offset (1000, 0, 0) is stored as (12.5, 20, 3). Without a
    ''' transformation, or with an identity one, the array is left as it is and the offset is not
    ''' applied.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Sub TransformVertices(vertices As Single(), offset As Global.Belritro.Simplebim.Developer.Core.Math.Vector3)

      Dim baseOffset As Double = 0.0
      Dim offsetY As Double = 0.0
      Dim offsetZ As Double = 0.0
      Dim verticesStartIndex As Int32

      ' A Nothing offset keeps all three components at zero, so only the transformation is
      ' applied; the other helpers below use the same rule.
      If offset IsNot Nothing Then

        baseOffset = offset.mX
        offsetY = offset.mY
        offsetZ = offset.mZ

      End If
      Dim transformationMatrix As Matrix4
      If (Me.Transformation IsNot Nothing) AndAlso (Not ActorHelper.IsIdentityMatrix(Me.Transformation)) Then


        transformationMatrix = New Matrix4(Me.Transformation)

        ' Apply the branch transformation and apply internal offset
        For verticesStartIndex = 0 To vertices.Length - 1 Step 3

          ' The array length must be a multiple of 3, or the last triple reads past the end.
          Dim positionVector As Vector3 = New Vector3(CType(vertices(verticesStartIndex), Double),
                                                      CType(vertices(verticesStartIndex + 1), Double),
                                                      CType(vertices(verticesStartIndex + 2), Double))

          ' Apply branch transformation
          positionVector *= transformationMatrix
          vertices(verticesStartIndex) = Convert.ToSingle(positionVector.mX - baseOffset)
          vertices(verticesStartIndex + 1) = Convert.ToSingle(positionVector.mY - offsetY)
          vertices(verticesStartIndex + 2) = Convert.ToSingle(positionVector.mZ - offsetZ)

        Next verticesStartIndex

      End If

    End Sub

        ''' <summary>
        ''' Like the Single TransformVertices, but the matrix comes from the transformation argument
        ''' rather than the node's own. A parallel normals array of the same length is turned by the
        ''' rotation part only, so translation never moves a normal.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Protected Sub TransformVerticesWithNormals(vertices As Single(), normals As Single(), offset As Vector3,
                                             transformation As Double())
            Dim baseOffset As Double = 0.0
            Dim offsetY As Double = 0.0
            Dim offsetZ As Double = 0.0
            Dim verticesStartIndex As Int32

            If offset IsNot Nothing Then

                baseOffset = offset.mX
                offsetY = offset.mY
                offsetZ = offset.mZ

            End If
            Dim transformationMatrix As Matrix4 = Nothing
            Dim rotationMatrix As Matrix4 = Nothing
      If (transformation IsNot Nothing) AndAlso (Not ActorHelper.IsIdentityMatrix(transformation)) Then

        transformationMatrix = New Matrix4(transformation)
        ' The rotation part is derived once per call, outside the loop.
        rotationMatrix = transformationMatrix.GetRotationMatrix()

        ' Apply the branch transformation and apply internal offset
        For verticesStartIndex = 0 To vertices.Length - 1 Step 3

          ' Vertices and normals share indices: the normal for the vertex at index i starts at
          ' index i in normals.
          Dim posVector As Vector3 = New Vector3(vertices(verticesStartIndex), vertices(verticesStartIndex + 1), vertices(verticesStartIndex + 2))
          Dim normVector As Vector3 = New Vector3(normals(verticesStartIndex), normals(verticesStartIndex + 1), normals(verticesStartIndex + 2))
          ' Apply branch transformation
          posVector *= transformationMatrix
          normVector *= rotationMatrix
          vertices(verticesStartIndex) = Convert.ToSingle(posVector.mX - baseOffset)
          vertices(verticesStartIndex + 1) = Convert.ToSingle(posVector.mY - offsetY)
          vertices(verticesStartIndex + 2) = Convert.ToSingle(posVector.mZ - offsetZ)
          normals(verticesStartIndex) = Convert.ToSingle(normVector.mX)
          normals(verticesStartIndex + 1) = Convert.ToSingle(normVector.mY)
          normals(verticesStartIndex + 2) = Convert.ToSingle(normVector.mZ)

        Next

      End If

    End Sub

    ''' <summary>
    ''' Double version of TransformVertices: the same in-place transform and offset by this node's
    ''' own matrix, with no narrowing.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Sub TransformVertices(vertices As Double(), offset As Vector3)
      Dim baseOffset As Double = 0.0
      Dim offsetY As Double = 0.0
      Dim offsetZ As Double = 0.0
      Dim verticesStartIndex As Int32
      Dim transformationMatrix As Matrix4

      If offset IsNot Nothing Then

        baseOffset = offset.mX
        offsetY = offset.mY
        offsetZ = offset.mZ

      End If

      If (Me.Transformation IsNot Nothing) AndAlso (Not ActorHelper.IsIdentityMatrix(Me.Transformation)) Then

        transformationMatrix = New Matrix4(Me.Transformation)

        ' Apply the branch transformation and apply internal offset
        For verticesStartIndex = 0 To vertices.Length - 1 Step 3

          Dim positionVector As Vector3 = New Vector3(vertices(verticesStartIndex), vertices(verticesStartIndex + 1), vertices(verticesStartIndex + 2))
          ' Apply branch transformation
          positionVector *= transformationMatrix
          vertices(verticesStartIndex) = positionVector.mX - baseOffset
          vertices(verticesStartIndex + 1) = positionVector.mY - offsetY
          vertices(verticesStartIndex + 2) = positionVector.mZ - offsetZ
        Next

      End If

    End Sub

        ''' <summary>
        ''' Handles an interleaved layout of six Doubles per vertex, position then normal, hence the
        ''' step of 6. Example: a 12-value array holds two vertices, with positions at 0-2 and 6-8
        ''' and normals at 3-5 and 9-11. Positions get the full matrix and the offset; normals get
        ''' only the rotation part.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Protected Sub TransformVerticesWithNormals(vertices As Double(), offset As Vector3)

            Dim baseOffset As Double = 0.0
            Dim offsetY As Double = 0.0
            Dim offsetZ As Double = 0.0
            Dim verticesStartIndex As Int32
            Dim transformationMatrix As Matrix4
            Dim rotationMatrix As Matrix4

            If offset IsNot Nothing Then

                baseOffset = offset.mX
                offsetY = offset.mY
                offsetZ = offset.mZ

            End If

            If (Me.Transformation IsNot Nothing) AndAlso (Not ActorHelper.IsIdentityMatrix(Me.Transformation)) Then

                transformationMatrix = New Matrix4(Me.Transformation)
                rotationMatrix = transformationMatrix.GetRotationMatrix()

                ' Apply the branch transformation and apply internal offset
                For verticesStartIndex = 0 To vertices.Length - 1 Step 6
                    Dim positionVector As New Vector3(vertices(verticesStartIndex), vertices(verticesStartIndex + 1), vertices(verticesStartIndex + 2))
                    Dim normalVector As New Vector3(vertices(verticesStartIndex + 3), vertices(verticesStartIndex + 4), vertices(verticesStartIndex + 5))

                    ' Apply branch transformation
                    positionVector *= transformationMatrix
                    normalVector *= rotationMatrix

                    vertices(verticesStartIndex) = positionVector.mX - baseOffset
                    vertices(verticesStartIndex + 1) = positionVector.mY - offsetY
                    vertices(verticesStartIndex + 2) = positionVector.mZ - offsetZ
                    vertices(verticesStartIndex + 3) = normalVector.mX
                    vertices(verticesStartIndex + 4) = normalVector.mY
                    vertices(verticesStartIndex + 5) = normalVector.mZ
                Next

            End If

        End Sub

        ''' <summary>
        ''' Separate position and normal arrays of equal length, both indexed by the same triple
        ''' start; the matrix is taken from this node's own Transformation property.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Sub TransformVerticesWithNormals(vertices As Double(), normals As Double(),
                                               offset As Vector3, transformation As Double())
      Dim baseOffset As Double = 0.0
      Dim offsetY As Double = 0.0
      Dim offsetZ As Double = 0.0
      Dim verticesStartIndex As Int32
      Dim transformationMatrix As Matrix4 = Nothing
      Dim rotationMatrix As Matrix4 = Nothing

      If offset IsNot Nothing Then

        baseOffset = offset.mX
        offsetY = offset.mY
        offsetZ = offset.mZ

      End If
      If (Me.Transformation IsNot Nothing) AndAlso (Not ActorHelper.IsIdentityMatrix(Me.Transformation)) Then

        transformationMatrix = New Matrix4(Me.Transformation)
        rotationMatrix = transformationMatrix.GetRotationMatrix()

        ' Apply the branch transformation and apply internal offset
        For verticesStartIndex = 0 To vertices.Length - 1 Step 3

          Dim positionVector As Vector3 = New Vector3(vertices(verticesStartIndex), vertices(verticesStartIndex + 1), vertices(verticesStartIndex + 2))
          Dim normalVector As Vector3 = New Vector3(normals(verticesStartIndex), normals(verticesStartIndex + 1), normals(verticesStartIndex + 2))
          ' Apply branch transformation
          positionVector *= transformationMatrix
          normalVector *= rotationMatrix
          vertices(verticesStartIndex) = positionVector.mX - baseOffset
          vertices(verticesStartIndex + 1) = positionVector.mY - offsetY
          vertices(verticesStartIndex + 2) = positionVector.mZ - offsetZ

          normals(verticesStartIndex) = normalVector.mX
          normals(verticesStartIndex + 1) = normalVector.mY
          normals(verticesStartIndex + 2) = normalVector.mZ
        Next

      End If

    End Sub

    ''' <summary>
    ''' Forwards to the four-argument overload with Nothing as the transformation argument.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Protected Sub TransformVerticesWithNormals(vertices As Double(), normals As Double(),
                                               offset As Vector3)
      TransformVerticesWithNormals(vertices, normals, offset, Nothing)

    End Sub

#Region "Implementation of IEquatable"
        ''' <summary>
        ''' Check if this geometry node is identical to the other.
        ''' </summary>
        ''' <param name="obj">Other geometry node.</param>
        ''' <returns>If this geometry node is identical to the other.</returns>
        <System.Runtime.CompilerServices.MethodImpl(
                   System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Overrides Function Equals(obj As Object) As Boolean

            '  We can only compare ourselves to other geometry nodes...
            If TypeOf obj Is Geometry3DNodeBase Then

                ' Objects that are not nodes are never equal; nodes fall through to the key
                ' comparison.
                Return Me.Equals(DirectCast(obj, Geometry3DNodeBase))

            Else

                Return False

            End If

        End Function

        ''' <summary>
        ''' Check if this geometry node is identical to the other.
        ''' </summary>
        ''' <param name="other">Other geometry node.</param>
        ''' <returns>If this geometry node is identical to the other.</returns>
        <System.Runtime.CompilerServices.MethodImpl(
                   System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Overloads Function Equals(ByVal other As Geometry3DNodeBase) As Boolean _
                Implements IEquatable(Of Geometry3DNodeBase).Equals
            ' Equality uses the key alone, so two different nodes with identical content are
            ' unequal here; IsIdentical is the content comparison.
            Return _key.Equals(other._key)

        End Function
#End Region '  Implementation of IEquatable

#Region "Implementation of IComparable"

        <System.Runtime.CompilerServices.MethodImpl(
                   System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Function CompareTo(ByVal other As Geometry3DNodeBase) As Integer _
                Implements IComparable(Of Geometry3DNodeBase).CompareTo
            ' Orders nodes by ascending integer key.
            Return _key.CompareTo(other._key)

        End Function

#End Region  ' Implementation Of IComparable

#Region "Operators"

        <System.Runtime.CompilerServices.MethodImpl(
                   System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Shared Operator =(ByVal left As Geometry3DNodeBase,
                                 ByVal right As Geometry3DNodeBase) As Boolean
            ' Two Nothing operands are equal; one Nothing and one node are not, and Equals is
            ' called only when both are present.
            If (((left Is Nothing) AndAlso (right Is Nothing)) OrElse
                        ((left IsNot Nothing) AndAlso (right IsNot Nothing) AndAlso left.Equals(right))) Then

                Return True

            Else

                Return False

            End If

        End Operator

        <System.Runtime.CompilerServices.MethodImpl(
                   System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Shared Operator <>(ByVal left As Geometry3DNodeBase,
                                  ByVal right As Geometry3DNodeBase) As Boolean
            Return Not (left = right)
        End Operator

#End Region

#End Region  ' Operators/Interface Implementations

#Region "Friend Methods"

    ''' <summary>
    ''' Lets the subclass release its state first, then drops the owner reference; after this
    ''' ReferenceGeometry returns Nothing, so calls that reach the owner's node collection can no
    ''' longer do so.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Friend Sub Dispose()

      Me.SetDisposedInternal()
      _referenceGeometry = Nothing
    End Sub

#End Region ' friend methods

#Region "Private Class Members"

    ''' <summary>
    ''' Integer identity of the node, fixed at construction; equality, ordering and GetHashCode all
    ''' derive from it.
    ''' </summary>
    Private ReadOnly _key As Int32
    ''' <summary>
    ''' 16 matrix values or Nothing; written to and read from the stream as exactly 16 Doubles.
    ''' </summary>
    Private _transformation As Double()
    Private _referenceGeometry As ReferenceGeometry3D
    Private _isConnected As Boolean
    ''' <summary>
    ''' Content hash; while connected, it is the value registered with the owner's node collection.
    ''' </summary>
    Private _isIdenticalHash As Int32
    Private _aabb As AxisAlignedBoundingBox
#End Region  ' Private Class members

#Region "Protected Class Members"

    ''' <summary>
    ''' Cached boxes exposed to subclasses so they can reset or fill them directly.
    ''' </summary>
    Protected _AABBTransformed As AxisAlignedBoundingBox
    Protected _AABBRotated As AxisAlignedBoundingBox

#End Region

#Region "MustOverride"

    Protected Friend MustOverride Sub FillGeometryStorageInfo(info As Geometry3DItemInfo)
    ''' <summary>
    ''' Callers in this class always pass an empty box with first set to True; both are ByRef so the
    ''' subclass can update them as it grows the box.
    ''' </summary>
    Protected Friend MustOverride Sub AdjustAABB(ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)
    Protected Friend MustOverride Sub AdjustAABBTransformed(parentTransformation As Double(), ByRef AABB As AxisAlignedBoundingBox, ByRef first As Boolean)

    Protected MustOverride Sub ConnectInternal()
    Protected MustOverride Function IsIdenticalInternal(ByVal other As Geometry3DNodeBase) As Boolean
    ''' <summary>
    ''' Public, so callers outside the hierarchy can force a hash refresh; the Transformation setter
    ''' calls it when connected.
    ''' </summary>
    Public MustOverride Sub UpdateIsIdenticalHash()

    Protected MustOverride Sub GetFaceArraysInternal(withNormals As Boolean, withBranchTransformation As Boolean, ByRef faceVertices As Double(), ByRef faceIndices As Long())

    <System.CLSCompliant(False)>
    Protected MustOverride Sub GetTriangleAndFaceArraysWithNormalsInternal(offset As Vector3,
                                                     ByRef vertices As Single(),
                                                     ByRef normals As Single(),
                                                     ByRef triangleIndices As UInt32(),
                                                     ByRef faceIndices As Int32(),
                                                     ByRef features As UInt32())

    Protected MustOverride Sub GetTriangleArraysInternal(ByRef vertices As Double(), ByRef triangleIndices As Int32())
    Protected MustOverride Sub GetTriangleArraysWithNormalsInternal(ByRef vertices As Double(), ByRef triangleIndices As Int32())
    ''' <summary>
    ''' Tree walks implemented by leaf and composite subclasses; the public wrappers above supply
    ''' the fresh list and, for copies, a Nothing starting matrix.
    ''' </summary>
    Friend MustOverride Sub CollectLeafNodes(items As List(Of Geometry3DLeafNode))
    Friend MustOverride Sub CollectTransformedLeafNodeCopies(parentTransformation As Matrix4, items As List(Of Geometry3DLeafNode), leafNodeKeyMap As Dictionary(Of Geometry3DNodeKey, Geometry3DNodeKey))
    Protected MustOverride Sub ResolveNodeUsageInternal(item As Dictionary(Of Geometry3DNodeBase, Boolean))

    Friend MustOverride ReadOnly Property StreamSectionType() As Cube.SectionType

    ''' <summary>
    ''' Marks this node as used the first time it is reached and lets composites recurse; an already
    ''' marked node returns at once, so shared subtrees are walked only once. The dictionary must
    ''' already hold an entry for this node, because reading a missing key from a Dictionary throws
    ''' KeyNotFoundException.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Friend Sub ResolveNodeUsage(ByVal statistics As Dictionary(Of Geometry3DNodeBase, Boolean))

      If Not statistics(Me) Then
        '  Mark us as referenced.
        statistics(Me) = True
        '  Let composite classes look deeper.
        Me.ResolveNodeUsageInternal(statistics)
      End If

    End Sub

    Friend MustOverride Sub AppendToStreamSectionInternal(writer As StreamSectionWriter)
    Protected MustOverride Sub SetDisposedInternal()

#End Region

#Region "Stream Serialization (Friend)"

    ''' <summary>
    ''' Writes the key into the outer section, then a child section tagged with the subclass's
    ''' section type holding the transformation flag, the 16 values when present and the hash, and
    ''' then the subclass data through the outer writer. The stream constructor reads the child
    ''' section in the same order.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Friend Sub AppendToStreamSection(ByVal writer As StreamSectionWriter)
      Dim childWriter As StreamSectionWriter

      writer.WriteInt32(_key)

      childWriter = New StreamSectionWriter(CByte(Me.StreamSectionType), writer)

      If (Me.HasTransformation) Then
        childWriter.WriteBoolean(True)
        For i As Int32 = 0 To 15 Step 1
          childWriter.WriteDouble(Me.Transformation(i))
        Next
      Else
        childWriter.WriteBoolean(False)
      End If

      childWriter.WriteInt32(_isIdenticalHash)
      childWriter.Close()

      Me.AppendToStreamSectionInternal(writer)

    End Sub

#End Region

#Region "Protected Methods"

        <System.Runtime.CompilerServices.MethodImpl(
               System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Protected Sub InitializeFromStreamSection(ByVal reader As StreamSectionReader)
        End Sub

#End Region

#Region "Implementation of Object"
        ''' <summary>
        ''' Matches Equals by hashing the key only, which keeps nodes usable as Dictionary keys, as
        ''' in ResolveNodeUsage.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(
               System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Overrides Function GetHashCode() As Integer
            Return _key.GetHashCode()

        End Function
#End Region  ' Implementation of Object


    End Class

End Namespace
