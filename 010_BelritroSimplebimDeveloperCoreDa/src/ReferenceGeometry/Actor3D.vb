Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace ReferenceGeometry

  ''' <summary>
  ''' <para>[en]This class represents an actor connected to the <see cref="Belritro.Simplebim.Developer.Core.DataCube.DataModel.Meta.Model"/> which does not occupy a space having dimensions x, y and z values. 
  ''' It can be transformed in order to occupied subsequent space.[/en]</para>
  ''' <para>[cs]This class represents an actor connected to the <see cref="Belritro.Simplebim.Developer.Core.DataCube.DataModel.Meta.Model"/> which does not occupy a space having dimensions x, y and z values. 
  ''' It can be transformed in order to occupied subsequent space.[/cs]</para>
  ''' </summary>
  ''' <remarks></remarks>
  ''' <history></history>
  Partial Public NotInheritable Class Actor3D
    Inherits ActorBase
    Implements IDisposable

#Region "declarations"


    Private _parent As Actor3DCollection
    Private _parentRefGeom As ReferenceGeometry3D
    Private _uniModelMember As IUniModelMember
    Private _geoColl As Geometry3DNodeCollection
    Private _internalKey As Integer
    Private _geomNode As Geometry3DNodeBase
    ''' <summary>
    ''' Records which transformed flag the cached _surfaces were built with.
    ''' </summary>
    Private _surfacesTransformed As Boolean = False
    ''' <summary>
    ''' Shared by all actors, so keys generated from -1 come from one counter for every collection.
    ''' </summary>
    Private Shared lastKnownKey As Integer

#End Region

#Region "actor 3D implementations"
#End Region

    ''' <summary>
    ''' A key of -1 makes GetLastSetKeyValue hand out the next generated key.
    ''' </summary>
    Friend Sub New(ByVal parent As Actor3DCollection, ByVal triangles As IEnumerable(Of Triangle3D), ByVal count As Integer)
      Me.New(-1, parent, triangles, count)
    End Sub

    Friend Sub New(ByVal keyValue As Integer, ByVal parent As Actor3DCollection, ByVal triangles As IEnumerable(Of Triangle3D), ByVal count As Integer)
      Me.InitActor3D(parent, keyValue)
      Dim node As Geometry3DLeafNode = Me._geoColl.CreateAddLeafGeometry3DNode(triangles, count)
      Me.SetGeometryNodeWithNewTopNode(node)
    End Sub


    ' Constructors written for part 010 from Actor3DCollection's calls (the first commit holds none
    ' of these forms); each starts as the triangle constructors do, through InitActor3D.

    ''' <summary>
    ''' An actor without geometry, bound to the collection but not stored in it.
    ''' </summary>
    Friend Sub New(ByVal parent As Actor3DCollection)
      Me.InitActor3D(parent, -1)
    End Sub

    ''' <summary>
    ''' An actor whose geometry is a transformation node holding the given matrix.
    ''' </summary>
    Friend Sub New(ByVal parent As Actor3DCollection, ByVal transformation As Double())
      Me.InitActor3D(parent, -1)
      Me._geomNode = Me._geoColl.CreateAddTransformationGeometry3DNode(transformation)
    End Sub

    ''' <summary>
    ''' An actor whose top node is an existing node of the reference geometry.
    ''' </summary>
    Friend Sub New(ByVal parent As Actor3DCollection, ByVal geometryNodeKey As Geometry3DNodeKey)
      Me.InitActor3D(parent, -1)
      Me._geomNode = Me._geoColl.GetItem(geometryNodeKey)
    End Sub

    ''' <summary>
    ''' An actor showing an existing geometry item, under a new top node.
    ''' </summary>
    Friend Sub New(ByVal parent As Actor3DCollection, ByVal geometryItemKey As Geometry3DItemKey)
      Me.InitActor3D(parent, -1)
      Me.SetGeometryNodeWithNewTopNode(Me._geoColl.CreateAddLeafGeometry3DNode(geometryItemKey))
    End Sub

    ''' <summary>
    ''' Reads what WriteTo writes after the actor key: the top node key. When the nodes were read
    ''' under new keys (nodesRenamed), the key is translated through the cube's node key pairs.
    ''' </summary>
    Friend Sub New(ByVal parent As Actor3DCollection, ByVal keyValue As Integer, ByVal reader As StreamSectionReader, ByVal nodesRenamed As Boolean, ByVal cube As Cube)
      Me.InitActor3D(parent, keyValue)
      Dim nodeKey As Integer = reader.ReadInt32()
      If nodesRenamed Then nodeKey = cube.TranslateNodeKey(nodeKey)
      Me._geomNode = Me._geoColl(nodeKey)
    End Sub

#Region "initialization"


    ''' <summary>
    ''' The parent collection's Parent must be a ReferenceGeometry3D, or the cast fails. Geometry
    ''' nodes live in that reference geometry's Nodes collection, not in the actor.
    ''' </summary>
    Private Sub InitActor3D(ByVal parentCollection As Actor3DCollection, ByVal keyValue As Integer)
      Me._parent = parentCollection

      ' link to uniModelMember
      Me._parentRefGeom = parentCollection.Parent
      Me._uniModelMember = Me._parentRefGeom.UniModelMember

      ' create geometry for actor
      Me._geoColl = Me._parentRefGeom.Nodes

      ' set key value
      Me._internalKey = GetLastSetKeyValue(keyValue)

    End Sub

    ''' <summary>
    ''' A key of -1 asks for a new one: the shared counter is raised by one and its new value is
    ''' returned, so a counter at 41 gives 42. Any other key is returned as given, and the counter
    ''' is raised to it when it is larger, so later generated keys come after it. For example,
    ''' passing 100 while the counter is 42 returns 100, and the next -1 request gets 101. A given
    ''' key at or below the counter is returned unchanged and is not checked against keys already
    ''' handed out.
    ''' </summary>
    Friend Shared Function GetLastSetKeyValue(ByVal keyValue As Integer) As Integer
      Dim r As Integer
      Static keyLock As New System.Threading.SpinLock
      Dim lockTaken As Boolean = False
      Try
        keyLock.Enter(lockTaken)
        If keyValue = -1 Then
          System.Threading.Interlocked.Add(lastKnownKey, 1)
          r = lastKnownKey
        Else
          r = keyValue
          If r > lastKnownKey Then
            System.Threading.Interlocked.Exchange(lastKnownKey, r)
          End If
        End If
      Finally
        If lockTaken Then
          keyLock.Exit()
        End If
      End Try
      Return r
    End Function

#End Region

#Region "geometry"
#End Region

#Region "node management"

    ''' <summary>
    ''' The given node is not the top node. A new top branch gets a child branch and the node goes
    ''' under that, giving top branch, then branch, then geometry.
    ''' </summary>
    Private Sub SetGeometryNodeWithNewTopNode(ByVal geomNode As Geometry3DNodeBase)
      Me._geomNode = Me._geoColl.CreateAddBranchNode()
      CType(Me._geomNode, Geometry3DBranchNode).AddChildBranchNode().AddChildNode(geomNode)
    End Sub

    ''' <summary>
    '''  <para>[en]Gets the topnode of this 3d actor. This node can be geometry or a transform node.[/en]</para>
    '''  <para>[cs]Gets the topnode of this 3d actor. This node can be geometry or a transform node.[/cs]</para>
    ''' </summary>
    ''' <value>[en]The current topnode for this actor.[/en][cs]The current topnode for this actor.[/cs]</value>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public ReadOnly Property TopNode As Geometry3DNodeBase
      Get
        Return Me._geomNode
      End Get
    End Property

    ''' <summary>
    '''  <para>[en]Gets the current geometry node of this 3d actor, if the current top node is a geometry node, this node is returned.
    '''  If the current top node is a transform node the next child is checked. If it is not a geometry node, Nothing is returned. 
    ''' Warning: All nodes in a branch other then the geometry node must be transform nodes, otherwise Nothing is returned.[/en]</para>
    '''  <para>[cs]Gets the current geometry node of this 3d actor, if the current top node is a geometry node, this node is returned.
    '''  If the current top node is a transform node the next child is checked. If it is not a geometry node, Nothing is returned. 
    ''' Warning: All nodes in a branch other then the geometry node must be transform nodes, otherwise Nothing is returned.[/cs]</para>
    ''' </summary>
    ''' <value>[en]The current geometry node or Nothing.[/en][cs]The current geometry node or Nothing.[/cs]</value>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public ReadOnly Property GeometryNode As Geometry3DNodeBase
      Get
        Return Me.GetGeometryNode
      End Get
    End Property

    ''' <summary>
    '''  <para>[en]Gets the current geometrykey of this 3d actor, if the current top node is a geometry node, this node is returned.
    '''  If the current top node is a transform node the next child is checked. If it is not a geometry node, Nothing is returned. 
    ''' Warning: All nodes in a branch other then the geometry node must be transform nodes, otherwise Nothing is returned.[/en]</para>
    '''  <para>[cs]Gets the current geometrykey of this 3d actor, if the current top node is a geometry node, this node is returned.
    '''  If the current top node is a transform node the next child is checked. If it is not a geometry node, Nothing is returned. 
    ''' Warning: All nodes in a branch other then the geometry node must be transform nodes, otherwise Nothing is returned.[/cs]</para>
    ''' </summary>
    ''' <value>[en]The key of the current geometry node or Nothing.[/en][cs]The key of the current geometry node or Nothing.[/cs]</value>
    ''' <remarks></remarks>
    Public ReadOnly Property GeometryNodeKey As Identification.Geometry3DNodeKey
      Get
        ' With no geometry node, a key built from 0 is returned rather than Nothing, so callers
        ' test for that key.
        Dim geomnode As Geometry3DNodeBase = Me.GetGeometryNode()
        If geomnode Is Nothing Then
          Return New Identification.Geometry3DNodeKey(0)
        Else
          Return geomnode.Key
        End If
      End Get
    End Property


    ''' <summary>
    '''  <para>[en]Gets the parent referencegeometry[/en]</para>
    '''  <para>[cs]Gets the parent referencegeometry[/cs]</para>
    ''' </summary>
    ''' <value>[en]The parent of this actor, which is a referencegeometry.[/en][cs]The parent of this actor, which is a referencegeometry.[/cs]</value>
    ''' <remarks></remarks>
    Public ReadOnly Property ParentReferenceGeometry As ReferenceGeometry3D
      Get
        Return Me._parentRefGeom
      End Get
    End Property


    Friend ReadOnly Property UniModelMember As IUniModelMember
      Get
        Return Me._uniModelMember
      End Get
    End Property




    Private Sub CreateTopNode(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal triCount As Integer)
      ' Here the leaf itself becomes the top node, with no branch above it.
      Me._geomNode = Me._geoColl.CreateAddLeafGeometry3DNode(triangles, triCount)
    End Sub

    ''' <summary>
    ''' A vertex takes 6 values with normals (position and normal) or 3 without, so the value count
    ''' must divide evenly; 18 values with normals are 3 vertices. Each triangle needs 3 indices, so
    ''' 4 triangles need at least 12, and extra indices are allowed.
    ''' </summary>
    Private Sub CheckArrayLengths(ByVal vertexValueCount As Integer, ByVal indexCount As Integer, ByVal triCount As Integer, ByVal withNormals As Boolean)
      If withNormals Then
        If vertexValueCount Mod 6 <> 0 Then
          Throw New ArgumentException("Invalid argument.")
        End If
      Else
        If vertexValueCount Mod 3 <> 0 Then
          Throw New ArgumentException("Invalid argument.")
        End If
      End If
      If indexCount < triCount * 3 Then
        Throw New ArgumentException("Invalid argument.")
      End If
    End Sub

    ''' <summary>
    ''' True for any top node that is not a transformation node, including a branch, whether or not
    ''' that branch has children.
    ''' </summary>
    Public ReadOnly Property HasGeometry As Boolean
      Get
        Return Not TypeOf Me._geomNode Is Geometry3DTransformationNode
      End Get
    End Property

    Public ReadOnly Property HasTransformation As Boolean
      Get
        Return Me.TopNode.HasTransformation
      End Get
    End Property

    Public ReadOnly Property HasFaces As Boolean
      Get
        Return Me.GetGeometryItemInfo().FaceIndiciesCount > 0
      End Get
    End Property

    Friend Function GetGeometryItemInfo() As Geometry3DItemInfo
      ' The resolved storage info must be a Geometry3DItemInfo, or this cast and every count built
      ' on it throws.
      Return Me._geomNode.ResolvedGeometryStorageInfo
    End Function

    Public ReadOnly Property Key As Identification.Actor3DKey
      Get
        Return New Identification.Actor3DKey(Me._internalKey)
      End Get
    End Property

    Public ReadOnly Property VerticesHaveNormals As Boolean
      Get
        Me.CheckDisposed()
        Return Me.GetGeometryItemInfo().VerticiesHaveNormals
      End Get
    End Property

    Public ReadOnly Property VertexCount As Integer
      Get
        Me.CheckDisposed()
        Return Me.GetGeometryItemInfo().VertexCount
      End Get
    End Property

    Public Sub GetFaceArrays(ByRef faceVertices As Double(), ByRef faceIndices As Long())
      ' Face and triangle arrays are only given out for compressed storage, and any other resolved
      ' type throws. When no geometry node resolves, the ByRef arrays are left as the caller
      ' passed them.
      If Me.GeometryStorageTypeResolved = GeometryStorageType.Compressed Then
        Dim node As Geometry3DNodeBase = Me.GetGeometryNode()
        If node IsNot Nothing Then
          node.GetFaceArrays(False, faceVertices, faceIndices)
        End If
      Else
        Throw New InvalidOperationException("Operation is not supported.")
      End If
    End Sub

    Public Sub GetFaceArraysWithoutBranchTransformation(ByRef faceVertices As Double(), ByRef faceIndices As Long())
      If Me.GeometryStorageTypeResolved = GeometryStorageType.Compressed Then
        Dim node As Geometry3DNodeBase = Me.GetGeometryNode()
        If node IsNot Nothing Then
          node.GetFaceArraysWithOutBranchTransformation(False, faceVertices, faceIndices)
        End If
      Else
        Throw New InvalidOperationException("Operation is not supported.")
      End If
    End Sub

    Public Sub GetFaceArraysWithNormals(ByRef faceVertices As Double(), ByRef faceIndices As Long())
      If Me.GeometryStorageTypeResolved = GeometryStorageType.Compressed Then
        Dim node As Geometry3DNodeBase = Me.GetGeometryNode()
        If node IsNot Nothing Then
          node.GetFaceArrays(True, faceVertices, faceIndices)
        End If
      Else
        Throw New InvalidOperationException("Operation is not supported.")
      End If
    End Sub

    Public Sub GetTriangleArrays(ByRef vertices As Double(), ByRef triangleIndices As Integer())
      If Me.GeometryStorageTypeResolved = GeometryStorageType.Compressed Then
        Dim node As Geometry3DNodeBase = Me.GetGeometryNode()
        If node IsNot Nothing Then
          node.GetTriangleArraysWithNormals(vertices, triangleIndices)
        End If
      Else
        Throw New InvalidOperationException("Operation is not supported.")
      End If
    End Sub

    Public Sub GetTriangleArraysWithNormals(ByRef vertices As Double(), ByRef triangleIndices As Integer())
      If Me.GeometryStorageTypeResolved = GeometryStorageType.Compressed Then
        Dim node As Geometry3DNodeBase = Me.GetGeometryNode()
        If node IsNot Nothing Then
          node.GetTriangleArraysWithNormals(vertices, triangleIndices)
        End If
      Else
        Throw New InvalidOperationException("Operation is not supported.")
      End If
    End Sub

    Public ReadOnly Property TriangleCount As Integer
      Get
        Me.CheckDisposed()
        Return Me.GetGeometryItemInfo().TriangleCount
      End Get
    End Property

    Public ReadOnly Property FaceCount As Integer
      Get
        Me.CheckDisposed()
        Return Me.GetGeometryItemInfo().FaceIndiciesCount
      End Get
    End Property

    Public Overrides ReadOnly Property TransformationMatrix As Double()
      Get
        Return Me._geomNode.Transformation
      End Get
    End Property

    ''' <summary>
    '''  <para>[en]Sets a new transform matrix for this actor. The matrix overwrites the transform matrix. 
    ''' To update the geometry a redraw of the datacube is required. DataCubeControl.Refresh() or Datacube.OnDataChanged().[/en]</para>
    '''  <para>[cs]Sets a new transform matrix for this actor. The matrix overwrites the transform matrix. 
    ''' To update the geometry a redraw of the datacube is required. DataCubeControl.Refresh() or Datacube.OnDataChanged().[/cs]</para>
    ''' </summary>
    ''' <param name="matrix"><para>[en]The 4x4 transform matrix to set.[/en]</para><para>[cs]The 4x4 transform matrix to set.[/cs]</para></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetTransformationMatrix(ByVal matrix As Double())
      ' Nothing is treated as identity and routed to ClearTransformation. Any length other than 16
      ' (a 4x4 matrix) is rejected before the node is touched. The transformed box is cleared so
      ' it no longer reflects the old matrix, and the parent reference geometry is told so its
      ' dependents can follow.
      If matrix Is Nothing Then
        Me.ClearTransformation()
      ElseIf matrix.Length <> 16 Then
        Throw New ArgumentException((String.Format(My.Resources.ERR_INVALID_MATRIX, matrix.Length)))
      Else
        Me._geomNode.Transformation = matrix
        Me._geomNode.AABBTransformed = Nothing
        Me._parentRefGeom.RefreshDependencies(Me)
      End If
    End Sub


    ''' <summary>
    '''   <para>[en]Clears the transformation (this is actually setting it to an identity matrix, but it is much faster to clear it instead of 
    ''' setting it).[/en]</para>
    '''   <para>[cs]Clears the transformation (this is actually setting it to an identity matrix, but it is much faster to clear it instead of setting it).[/cs]</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ClearTransformation()
      ' The transformed box is cleared and dependents refreshed, just as when a new matrix is set.
      Me._geomNode.Transformation = Nothing
      Me._geomNode.AABBTransformed = Nothing
      Me._parentRefGeom.RefreshDependencies(Me)
    End Sub

    Public Overrides ReadOnly Property AABB() As AxisAlignedBoundingBox
      Get
        ' Only this box member checks for a missing node; the others dereference it directly and
        ' throw once references are released.
        If Me._geomNode IsNot Nothing Then
          Return Me._geomNode.AABB
        Else
          Return Nothing
        End If
      End Get
    End Property


    Public Overrides ReadOnly Property AABBArray() As Double()
      Get
        Return Me._geomNode.ResolvedAABB.GetAABBArray
      End Get
    End Property


    Public Overrides Function GetAABBTransformed(ByVal transformationMatrix As Matrix4) As AxisAlignedBoundingBox
      Return Me._geomNode.GetAABBTransformed(transformationMatrix)
    End Function


    ''' <summary>
    ''' Surfaces are cached together with the transformed flag they were built with. A call with the
    ''' same flag returns the cached list itself, whatever rotateOnly is now, while a different flag
    ''' clears the cache and rebuilds it. Callers share the returned instance, so changes they make
    ''' to it show up in later calls.
    ''' </summary>
    Public Function GetSurfaces(ByVal transformed As Boolean, ByVal rotateOnly As Boolean, ByVal geometryName As String) As List(Of Surface)
      Me.CheckDisposed()

      If Not Me._surfaces Is Nothing Then
        If Me._surfacesTransformed = transformed Then
          Return Me._surfaces
        End If
        ' else dirty must be called before recalulation
        Me.ResetSurfaces()
      End If
      Dim polyCruncher As New PolygonCruncherWrapper.MyPolygonCruncher
      Dim result As List(Of Surface) = New List(Of Surface)()
      ' get triangles to analyse

      Dim faceVertices As Double() = Nothing
      Dim faceIndices As Double() = Nothing
      Dim triangleIndices As Integer() = Nothing
      ' Values come back interleaved six per vertex (x, y, z, nx, ny, nz), so the vertex count is
      ' Length / 6; 36 values are 6 vertices.
      Me.GetTriangleArraysWithNormals(faceVertices, triangleIndices)

      If transformed Then
        ' Vertices are transformed in place before FindSurfaces runs, so the surfaces it finds
        ' hold transformed coordinates.
        Me.TransformVertices(Convert.ToInt32(faceVertices.Length / 6), rotateOnly, faceVertices)
      End If

      ' create surfaces
      Dim sizeList As Integer() = polyCruncher.FindSurfaces(triangleIndices, faceVertices, faceIndices,
                                                            Me.TriangleCount, Convert.ToInt32(faceVertices.Length / 6),
                                                            0, True)
      ' sizeList holds the triangle count of each surface. triangleIndices is read strictly in
      ' order, three indices per triangle, with absCounter running on across surfaces rather than
      ' restarting. For example, sizes {2, 1} read indices 0 to 5 for the first surface and 6 to 8
      ' for the second.
      If Not sizeList Is Nothing Then
        Dim absCounter As Integer = 0
        For index As Integer = 0 To sizeList.Length - 1
          Dim sizeOfSurface As Integer = sizeList(index)
          Dim surfaceTriangles As List(Of Triangle3DWithNormals) = New List(Of Triangle3DWithNormals)(sizeOfSurface)
          For j As Integer = 0 To sizeOfSurface - 1
            ' Each index is a vertex number, and times 6 it gives the start of that vertex's six
            ' values; vertex 4 starts at value 24.
            Dim vertex1 As New Vertex3DWithNormal(faceVertices((triangleIndices(absCounter) * 6)),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 1),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 2),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 3),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 4),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 5))
            absCounter += 1
            Dim vertex2 As New Vertex3DWithNormal(faceVertices((triangleIndices(absCounter) * 6)),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 1),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 2),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 3),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 4),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 5))

            absCounter += 1
            Dim vertex3 As New Vertex3DWithNormal(faceVertices((triangleIndices(absCounter) * 6)),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 1),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 2),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 3),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 4),
                                                  faceVertices((triangleIndices(absCounter) * 6) + 5))
            absCounter += 1
            Dim t3DWithIntensity As New Triangle3DWithNormals(vertex1, vertex2, vertex3)
            surfaceTriangles.Add(t3DWithIntensity)
          Next j
          Dim s As New Surface(surfaceTriangles)
          result.Add(s)
        Next index
      End If
      Me._surfacesTransformed = transformed
      Me._surfaces = result
      Return result
    End Function


    ''' <summary>
    ''' The normal is the normalised cross product of the edges from vertex 1 to vertex 2 and from
    ''' vertex 1 to vertex 3, so winding order sets its direction. For example, (0,0,0), (1,0,0),
    ''' (0,1,0) gives (0,0,1).
    ''' </summary>
    Private Function GetSurfaceNormal(ByVal triangle As Triangle3D) As VertexNormal3D
      Dim vect As Vector3
      Dim point As Vertex3D = triangle.Vertex1
      vect = New Vector3(point.X, point.Y, point.Z)
      point = triangle.Vertex2
      Dim vect1 As New Vector3(point.X, point.Y, point.Z)
      point = triangle.Vertex3
      Dim vect2 As New Vector3(point.X, point.Y, point.Z)
      Dim vectDiff1 As Vector3 = (vect1 - vect)
      Dim vectDiff2 As Vector3 = (vect2 - vect)
      vect = vectDiff1.Cross(vectDiff2)
      vect = vect.Norm()
      Return New VertexNormal3D(vect.mX, vect.mY, vect.mZ)
    End Function



    Friend Sub CollectGeometryNodes(ByVal nodes As Dictionary(Of Geometry3DNodeBase, Boolean))
      Me._geomNode.ResolveNodeUsage(nodes)
    End Sub

    ''' <summary>
    '''   <para>[en]Transforms vertices with normals in referenceGeometry to rotated or not rotated vertices.[/en]</para>
    '''   <para>[cs]Transforms vertices with normals in referenceGeometry to rotated or not rotated vertices.[/cs]</para>
    ''' </summary>
    ''' <param name="vertexCount"><para>[en]Number of vertices to be transformed.[/en]</para><para>[cs]Number of vertices to be transformed.[/cs]</para></param>
    ''' <param name="rotateOnly"><para>[en]Determines if scale factor is used when vertices get transformed.[/en]</para><para>[cs]Determines if scale factor is used when vertices get transformed.[/cs]</para></param>
    ''' <param name="vertices"><para>[en]Vertices and Normals array to be transformed. Array has structure of &lt;Vertex1X, Vertex1Y, Vertex1Z, Normal1X, Normal1Y, Normal1Z, 
    '''Vertex2X etc.&gt;. Vertices found in this array will be transformed and result stored into the same array.[/en]</para><para>[cs]Vertices and Normals array to be transformed. Array has structure of &lt;Vertex1X, Vertex1Y, Vertex1Z, Normal1X, Normal1Y, Normal1Z, 
    '''Vertex2X etc.&gt;. Vertices found in this array will be transformed and result stored into the same array.[/cs]</para></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub TransformVertices(ByVal vertexCount As Integer, ByVal rotateOnly As Boolean, ByRef vertices As Double())
      Dim normalCtr As Integer

      Dim referenceGeometryTransformations As Matrix4

      Dim referenceGeometryTranformationRotations As Matrix4
      Dim vertex As Vector3
      Dim normal As Vector3
      ' Positions use the full matrix, or only the GetRotationMatrix part when rotateOnly is set.
      ' Normals always use the normalised rotation part and are normalised again afterwards, so
      ' they stay unit length. The array must hold at least vertexCount * 6 values.
      referenceGeometryTransformations = New Matrix4(Me.TransformationMatrix)
      referenceGeometryTranformationRotations = referenceGeometryTransformations.GetRotationMatrix()
      referenceGeometryTranformationRotations.Normalize()
      If rotateOnly Then
        referenceGeometryTransformations = referenceGeometryTransformations.GetRotationMatrix()
      End If
      normalCtr = 0
      While normalCtr < vertexCount * 6
        ' Vertex processing
        vertex = New Vector3(vertices(normalCtr), vertices(normalCtr + 1),
                             vertices(normalCtr + 2))
        vertex = vertex * referenceGeometryTransformations
        ' VertexX
        vertices(normalCtr) = vertex.mX
        'VertexY
        vertices(normalCtr + 1) = vertex.mY
        'VertexZ
        vertices(normalCtr + 2) = vertex.mZ

        ' Normal processing
        normal = New Vector3(vertices(normalCtr + 3), vertices(normalCtr + 4),
                             vertices(normalCtr + 5))
        normal = normal * referenceGeometryTranformationRotations
        normal = normal.Norm()
        ' NormalX
        vertices(normalCtr + 3) = normal.mX
        'NormalY
        vertices(normalCtr + 4) = normal.mY
        'NormalZ
        vertices(normalCtr + 5) = normal.mZ

        normalCtr = normalCtr + 6
      End While

    End Sub

    ''' <summary>
    ''' A branch top node yields its first child, and a leaf yields itself. A transformation node,
    ''' an empty branch or no node at all yields Nothing.
    ''' </summary>
    Private Function GetGeometryNode() As Geometry3DNodeBase
      If Me._geomNode Is Nothing Then
        Return Nothing
      ElseIf TypeOf Me._geomNode Is Geometry3DBranchNode Then
        If CType(Me._geomNode, Geometry3DBranchNode).Count > 0 Then
          Return CType(Me._geomNode, Geometry3DBranchNode).First
        Else
          Return Nothing
        End If
      ElseIf TypeOf Me._geomNode Is Geometry3DLeafNode Then
        Return Me._geomNode
      Else
        Return Nothing
      End If
    End Function
#End Region

#Region "private functions"
#End Region

#Region "private properties"
#End Region

#Region "Internal functions"

    ''' <summary>
    ''' Writes two Int32 values in this order: the actor key, then the top node key value. Readers
    ''' must use the same order.
    ''' </summary>
    Friend Sub WriteTo(ByVal writer As StreamSectionWriter)
      writer.WriteInt32(Me._internalKey)
      writer.WriteInt32(Me._geomNode.KeyValue)
    End Sub

#End Region

#Region "internal properties"

    Friend ReadOnly Property InternalKey() As Integer
      Get
        Return Me._internalKey
      End Get
    End Property

    ''' <summary>
    ''' The shared counter is only raised, never lowered, so a key at or below it leaves the counter
    ''' as it was.
    ''' </summary>
    Friend Sub SetKeyValue(ByVal newValue As Integer)
      Dim keyLock As New System.Threading.SpinLock
      Dim lockTaken As Boolean = False
      Me._internalKey = newValue
      If Me._internalKey > lastKnownKey Then
        Try
          keyLock.Enter(lockTaken)
          System.Threading.Interlocked.Exchange(lastKnownKey, Me._internalKey)
        Finally
          If lockTaken Then
            keyLock.Exit()
          End If
        End Try
      End If
    End Sub
#End Region
#Region "IDisposable Support"

    Public ReadOnly Property IsDisposed As Boolean
      Get
        Return Me._disposed
      End Get
    End Property

    Private Sub CheckDisposed()
      If Me.IsDisposed Then
        Throw New ObjectDisposedException(Me.GetType().FullName)
      End If
    End Sub


    ''' <summary>
    ''' After this, members that use _geomNode or _parentRefGeom without CheckDisposed fail with
    ''' NullReferenceException instead of ObjectDisposedException.
    ''' </summary>
    Friend Sub ReleaseReferences()
      If Not Me.IsDisposed Then
        Me._geomNode = Nothing
        Me._geoColl = Nothing
        Me._uniModelMember = Nothing
        Me._parentRefGeom = Nothing
        Me._parent = Nothing
        Me._disposed = True
      End If
    End Sub
#End Region
  End Class

End Namespace
