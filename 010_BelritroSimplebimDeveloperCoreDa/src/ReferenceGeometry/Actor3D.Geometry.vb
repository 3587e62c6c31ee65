Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers

Namespace ReferenceGeometry
    ''' <summary>
    ''' Represents a single item in an actor collection geometry.
    ''' </summary>
    ''' <remarks></remarks>

    Partial Public NotInheritable Class Actor3D
        Implements IDisposable
        Private _GeometryItemKey As ReferenceGeometryItemKey
        Private _additionalGeometries As Dictionary(Of String, ReferenceGeometryItemKey)
        Private _storageType As GeometryStorageType
        Private _surfaces As List(Of Surface)
        Private _transformationApplied As Boolean

        Private _disposed As Boolean

        Friend Sub New(parent As Actor3DCollection, vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, verticesHaveNormals As Boolean)
            _transformationApplied = False
            createActor(parent, -1)
            ' is_Public is False so the parent is not notified while the actor is still being
            ' constructed.
            setGeometryArray(vertices, triangles, vertexCount, triangleCount, verticesHaveNormals, False)
        End Sub

        Friend Sub New(parent As Actor3DCollection, vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, verticesHaveNormals As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Long)
            _transformationApplied = False
            createActor(parent, -1)
            setGeometryArray(vertices, triangles, vertexCount, triangleCount, verticesHaveNormals, False, aabb, hashcode)
        End Sub

        Friend Sub New(parent As Actor3DCollection, vertices() As Double, triangles() As Integer, faces() As Integer, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, verticesHaveNormals As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Long)
            _transformationApplied = False
            createActor(parent, -1)
            setGeometryArray(vertices, triangles, faces, vertexCount, triangleCount, faceCount, verticesHaveNormals, False, aabb, hashcode)
        End Sub

        Friend Sub New(parent As Actor3DCollection, vertices() As Double, triangles() As Integer, faces() As Integer, faceVertices() As Double, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, faceVerticesCount As Integer, verticesHaveNormals As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Long)
            _transformationApplied = False
            createActor(parent, -1)
            setGeometryArray(vertices, triangles, faces, faceVertices, vertexCount, triangleCount, faceCount, faceVerticesCount, verticesHaveNormals, False, aabb, hashcode)
        End Sub
        Friend Sub New(keyValue As Integer, parent As Actor3DCollection, triangles As IEnumerable(Of Triangle3DWithNormals), triangleCount As Integer)
            _transformationApplied = False
            createActor(parent, keyValue)
            setGeometryList(triangles, triangleCount, False)
        End Sub
        Friend Sub New(parent As Actor3DCollection, triangles As IEnumerable(Of Triangle3DWithNormals), triangleCount As Integer)
            Me.New(-1, parent, triangles, triangleCount)
        End Sub
        Friend Sub New(parent As Actor3DCollection, geometryItemKey As ReferenceGeometryItemKey)
            _transformationApplied = False
            createActor(parent, -1)
            ' This form writes no geometry and adopts an existing item key. No parent notification
            ' is made and nothing is validated.
            _GeometryItemKey = geometryItemKey
        End Sub
        ''' <summary>
        ''' Sets the parent collection and assigns a unique key to the instance.
        ''' </summary>
        ''' <remarks>A key value of -1 creates a new key.</remarks>
        Private Sub createActor(parent As Actor3DCollection, keyValue As Integer)
            ' One parent field and one key counter with Actor3D.vb's half (InitActor3D): a key of
            ' -1 takes the next key of the shared counter, an explicit key raises the counter.
            _parent = parent
            _internalKey = GetLastSetKeyValue(keyValue)
            _storageType = GeometryStorageType.Default
        End Sub
        Public ReadOnly Property GeometryItemkey As ReferenceGeometryItemKey
            Get
                Return _GeometryItemKey
            End Get
        End Property
        Friend ReadOnly Property referenceGeometry As ReferenceGeometry3D
            Get
                ' The parent's owner must be a ReferenceGeometry3D, or DirectCast throws
                ' InvalidCastException.
                Return _parent.Parent
            End Get
        End Property
        ''' <summary>
        ''' Gets the resolved storage type based on the parent geometry collection's storage setting.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property GeometryStorageTypeResolved() As GeometryStorageType
            Get
                If (_storageType = GeometryStorageType.Default) Then
                    ' _storageType is only ever set to Default, in createActor, so the result
                    ' always comes from the parent geometry.
                    Return referenceGeometry.GeometryStorageTypeResolved
                End If
                Return _storageType
            End Get
        End Property

        ''' <summary>
        ''' Gets the actors helper.
        ''' </summary>
        ''' <returns>Returnns a new actor helper instance</returns>
        Public ReadOnly Property Helper() As ActorHelper
            Get
                checkDisposed()
                ' A new helper is created on every access.
                Return New ActorHelper(Me)
            End Get

        End Property
        Public Function GetGeometryStorageLongHashCode() As Long
            ' Returns 0 when the primary item is not hashed. Throws when there is no primary key.
            If (TypeOf GetSinglePrimaryNamedGeometry() Is HashedReferenceGeometry) Then
                Return DirectCast(GetSinglePrimaryNamedGeometry(), HashedReferenceGeometry).StorageLongHashCode()
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Returns the hashcode of this object
        ''' </summary>
        ''' <returns>Returns the hashcode of the object</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetHashCode() As Integer
            ' Identity is the key alone. Two actors with the same key count as equal even if their
            ' parents or geometry differ.
            Return _internalKey
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If TypeOf obj Is Actor3D Then
                Dim otherActor As Actor3D = DirectCast(obj, Actor3D)
                ' Equality compares keys only, so it must stay consistent with GetHashCode.
                If Me.GetHashCode = otherActor.GetHashCode Then
                    Return True
                End If
            End If

            Return False

        End Function
#Region "Geometry"

        ''' <summary>
        ''' Adds new triangles to the actor.
        ''' </summary>
        ''' <param name="vertices">Contains triangle data: x1,y1,z1,x2,y2,...</param>
        ''' <param name="triangles">Contains  index values for each triangle vertex</param>
        ''' <param name="verticesHaveNormals">If set to <c>true</c>, vertices contain normal values.</param>
        ''' <remarks></remarks>
        Public Sub SetTrianges(vertices() As Double, triangles() As Integer, verticesHaveNormals As Boolean)
            checkDisposed()
            Dim numTri As Integer
            Dim vertexCount As Integer
            ' Both counts come from array lengths by integer division. A 30-index array gives 10
            ' triangles, and 36 doubles without normals give 12 vertices. A trailing remainder is
            ' dropped before checkInputData sees it.
            numTri = triangles.Length \ 3
            If verticesHaveNormals Then
                vertexCount = vertices.Length \ 6
            Else
                vertexCount = vertices.Length \ 3
            End If
            setGeometryArray(vertices, triangles, vertexCount, numTri, verticesHaveNormals, True)
        End Sub

        ''' <summary>
        ''' Adds new triangles to the actor.
        ''' </summary>
        ''' <param name="vertices">Contains triangle data: x1,y1,z1,x2,y2,...</param>
        ''' <param name="triangles">Contains  index values for each triangle vertex</param>
        ''' <param name="verticesHaveNormals">If set to <c>true</c>, vertices contain normal values.</param>
        ''' <param name="vertexCount">The number of geometry verticies.</param>
        ''' <param name="triangleCount">Number of geometry triangles.</param>
        ''' <remarks></remarks>
        Public Sub SetTrianges(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, verticesHaveNormals As Boolean)
            checkDisposed()
            setGeometryArray(vertices, triangles, vertexCount, triangleCount, verticesHaveNormals, True)
        End Sub
        ''' <summary>
        ''' Sets the geometry of this actor
        ''' </summary>
        ''' <param name="vertices">List of vertices</param>
        ''' <param name="triangles">List of triangle indicies</param>
        ''' <param name="vertexCount">Number of vertices</param>
        ''' <param name="triangleCount">Number of triangles</param>
        ''' <param name="verticesHaveNormals">Specifies whether normals are present in the vertexarray or not. Interleaving assumed.</param>
        ''' <param name="is_Public"></param>
        ''' <remarks></remarks>
        Private Sub setGeometryArray(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, verticesHaveNormals As Boolean, is_Public As Boolean)
            Dim geometry As ReferenceGeometryItem
            checkInputData(vertices.Length, triangles.Length, triangleCount, verticesHaveNormals)

            geometry = getBufferedCarrier(True)
            If verticesHaveNormals Then
                geometry.SetGeometryWithNormals(vertices, triangles, vertexCount, triangleCount)
            Else
                geometry.SetGeometry(vertices, triangles, vertexCount, triangleCount)
            End If
            If is_Public Then
                ' Only the public setters notify the parent. Constructors pass False, so no
                ' notification is made for an actor that is still being built.
                _parent.Parent.OnActorGeometryChanged(Me)
            End If
        End Sub

        Private Sub setGeometryArray(vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, verticesHaveNormals As Boolean, is_Public As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Long)
            Dim geometry As ReferenceGeometryItem
            checkInputData(vertices.Length, triangles.Length, triangleCount, verticesHaveNormals)

            geometry = getBufferedCarrier(True)
            If verticesHaveNormals Then
                geometry.SetGeometryWithNormals(vertices, triangles, vertexCount, triangleCount, aabb, hashcode)
            Else
                geometry.SetGeometry(vertices, triangles, vertexCount, triangleCount, aabb, hashcode)
            End If
            If is_Public Then
                _parent.Parent.OnActorGeometryChanged(Me)
            End If

        End Sub

        Private Sub setGeometryArray(vertices() As Double, triangles() As Integer, faces() As Integer, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, verticesHaveNormals As Boolean, is_Public As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Long)
            Dim geometry As ReferenceGeometryItem
            checkInputData(vertices.Length, triangles.Length, triangleCount, verticesHaveNormals)

            geometry = getBufferedCarrier(True)
            If verticesHaveNormals Then
                geometry.SetGeometryWithNormals(vertices, triangles, faces, vertexCount, triangleCount, faceCount, aabb, hashcode)
            Else
                geometry.SetGeometry(vertices, triangles, faces, vertexCount, triangleCount, faceCount, aabb, hashcode)
            End If
            If is_Public Then
                _parent.Parent.OnActorGeometryChanged(Me)
            End If

        End Sub

        Private Sub setGeometryArray(vertices() As Double, triangles() As Integer, faces() As Integer, faceVertices() As Double, vertexCount As Integer, triangleCount As Integer, faceCount As Integer, faceVerticesCount As Integer, verticesHaveNormals As Boolean, is_Public As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Long)
            Dim geometry As ReferenceGeometryItem
            checkInputData(vertices.Length, triangles.Length, triangleCount, verticesHaveNormals)

            geometry = getBufferedCarrier(True)
            If verticesHaveNormals Then
                geometry.SetGeometryWithNormals(vertices, triangles, faces, faceVertices, vertexCount, triangleCount, faceCount, faceVerticesCount, aabb, hashcode)
            Else
                geometry.SetGeometry(vertices, triangles, faces, faceVertices, vertexCount, triangleCount, faceCount, faceVerticesCount, aabb, hashcode)
            End If
            If is_Public Then
                _parent.Parent.OnActorGeometryChanged(Me)
            End If

        End Sub
        ''' <summary>
        ''' Sets the geometry list.
        ''' </summary>
        ''' <param name="triangles">The triangles.</param>
        ''' <param name="count">Number of items in the triangles list.</param>
        ''' <remarks></remarks>
        Public Sub SetTrianges(triangles As IEnumerable(Of Triangle3D), count As Integer)
            checkDisposed()
            setGeometryList(triangles, count, True)
        End Sub
        ''' <summary>
        ''' Sets the geometry list.
        ''' </summary>
        ''' <param name="triangles">The triangles.</param>
        ''' <param name="count">Number of items in the triangles list.</param>
        ''' <remarks></remarks>
        Private Sub setGeometryList(triangles As IEnumerable(Of Triangle3D), count As Integer, is_public As Boolean)
            Dim carrier As ReferenceGeometryItem
            carrier = getBufferedCarrier(True)
            carrier.AddTriangleList(triangles, count)
            If is_public Then
                _parent.Parent.OnActorGeometryChanged(Me)
            End If
        End Sub
        ''' <summary>
        ''' Sets the geometry list.
        ''' </summary>
        ''' <param name="triangles">The triangles.</param>
        ''' <param name="triangleCount">Number of items in the triangles list.</param>
        ''' <remarks></remarks>
        Public Sub SetTrianges(triangles As IEnumerable(Of Triangle3DWithNormals), triangleCount As Integer)
            checkDisposed()
            setGeometryList(triangles, triangleCount, True)
        End Sub
        ''' <summary>
        ''' Sets the geometry list.
        ''' </summary>
        ''' <param name="triangles">The triangles.</param>
        ''' <param name="triangleCount">Number of items in the triangles list.</param>
        ''' <remarks></remarks>

        Private Sub setGeometryList(triangles As IEnumerable(Of Triangle3DWithNormals), triangleCount As Integer, is_public As Boolean)
            Dim carrier As ReferenceGeometryItem
            carrier = getBufferedCarrier(True)
            carrier.AddTriangleWithNormalsList(triangles, triangleCount)
            If (is_public) Then
                _parent.Parent.OnActorGeometryChanged(Me)
            End If
        End Sub

        ''' <summary>
        ''' Creates a new geometry item of the resolved storage type and adds it to the parent geometry collection.
        ''' </summary>
        ''' <param name="replacePrimary">If set to <c>true</c>, the new item replaces the primary geometry of this actor.</param>
        ''' <returns>Returns the new geometry item.</returns>
        ''' <remarks></remarks>
        Private Function getBufferedCarrier(replacePrimary As Boolean) As ReferenceGeometryItem
            Dim carrier As ReferenceGeometryItem
            carrier = Nothing

            ' The old primary item is removed before the new one is added. Every setter therefore
            ' replaces the primary geometry and never accumulates items for this actor.
            If replacePrimary And _GeometryItemKey.IsValid Then
                referenceGeometry.GeometryItems.Remove(_GeometryItemKey)
            End If

            ' The storage type is resolved again on every call, so a change to the parent's
            ' setting affects the next geometry written.
            Select Case (GeometryStorageTypeResolved)
                Case GeometryStorageType.Native
                    carrier = New PnTNNativeReferenceGeometry()
                Case GeometryStorageType.Compressed
                    carrier = New PnTNCompressedReferenceGeometry()
                Case GeometryStorageType.Array
                    carrier = New ReferencePnTNGeometry(ParentReferenceGeometry.GeometryItems)
            End Select

            If replacePrimary Then
                ' Only the replacing path records the new key. GetSinglePrimaryNamedGeometry and
                ' every getter depend on it.
                _GeometryItemKey = referenceGeometry.GeometryItems.Add(carrier, -1)
            Else
                referenceGeometry.GeometryItems.Add(carrier, -1)
            End If
            Return carrier

        End Function

        Private Sub checkInputData(vCount As Integer, tCount As Integer, tNum As Integer, hasNormals As Boolean)
            'if normals are attached, each vertex 6 doubles in length
            If (hasNormals) Then
                ' A vertex takes six doubles with normals and three without. For example, 8
                ' vertices with normals need exactly 48 values.
                If ((vCount) Mod 6 <> 0) Then
                    Throw (New ArgumentException("Number of vertex data must be a multiple of 6 if vertices have normals"))
                End If
                ' Extra indices beyond triangleCount * 3 are allowed. For example, 4 triangles
                ' need at least 12 indices. The vertexCount argument is not checked against the
                ' array.
                If (tCount) < (tNum * 3) Then
                    Throw (New ArgumentException("Insufficient number of indicies for the number of triangles given"))
                End If
            Else
                'else 3
                If ((vCount) Mod 3 <> 0) Then
                    Throw (New ArgumentException("Number of vertex data must be a multiple of 3"))
                End If
                If (tCount) < (tNum * 3) Then
                    Throw (New ArgumentException("Insufficient number of indicies for the number of triangles given"))
                End If
            End If
        End Sub
#End Region


#Region "Named Geometries"
        ''' <summary>
        ''' Check if a named geometry exists.
        ''' </summary>
        ''' <param name="name">The name of the geometry. An empty name refers to the primary geometry.</param>
        ''' <returns>True if geometry with name exists, false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function HasNamedGeometry(name As String) As Boolean
            If String.IsNullOrEmpty(name) Then
                ' With an empty name this throws, rather than returning False, when no primary key
                ' is set.
                Return GetSinglePrimaryNamedGeometry() IsNot Nothing
            End If
            If _additionalGeometries IsNot Nothing Then
                If _additionalGeometries.ContainsKey(name) = True Then
                    Return True
                End If
            End If
            Return False
        End Function
        Friend Function GetSinglePrimaryNamedGeometry() As ReferenceGeometryItem
            ' Every getter that reads geometry goes through here. An actor created with a key of
            ' -1 and no geometry has no valid key, so those getters throw.
            If Not _GeometryItemKey.IsValid Then
                Throw New InvalidOperationException("Primary geometry not found.")
            End If
            Return DirectCast(referenceGeometry.GeometryItems.GetItem(_GeometryItemKey), ReferenceGeometryItem)
        End Function
        ''' <summary>
        ''' Gets the named geometry.
        ''' </summary>
        ''' <param name="name">The name of the geometry. An empty name returns the primary geometry.</param>
        ''' <returns>Returns a geometry item containing the geometry's data.</returns>
        ''' <remarks></remarks>
        Friend Function GetNamedGeometry(name As String) As ReferenceGeometryItem
            If String.IsNullOrEmpty(name) Then
                Return GetSinglePrimaryNamedGeometry()
            End If
            If _additionalGeometries IsNot Nothing Then
                If _additionalGeometries.ContainsKey(name) Then
                    Return DirectCast(referenceGeometry.GeometryItems.GetItem(_additionalGeometries(name)), ReferenceGeometryItem)
                End If
            End If
            Throw New ArgumentException("Named geometry not found.", "name")
        End Function

        ''' <summary>
        ''' Adds a new named geometry or edits an existing one.
        ''' </summary>
        ''' <param name="name">Sets the named geometry to edir or create.</param>
        ''' <param name="vertices">Sets the vertices array.</param>
        ''' <param name="triangles">Sets the triangles array.</param>
        ''' <param name="vertexCount">Sets the vertex count.</param>
        ''' <param name="triangleCount">Sets the triangle count.</param>
        ''' <param name="verticesHaveNormals">If set to <c>true</c> vertices contein normal values.</param>
        ''' <remarks></remarks>
        Public Sub AddNamedGeometry(name As String, vertices() As Double, triangles() As Integer, vertexCount As Integer, triangleCount As Integer, verticesHaveNormals As Boolean)
            Dim collRef As ReferenceGeometryItem
            checkInputData(vertices.Length, triangles.Length, triangleCount, verticesHaveNormals)

            ' The named geometry gets an item of its own beside the primary one, and its key is
            ' recorded under the name; the primary geometry stays as it is.
            collRef = getBufferedCarrier(False)
            If verticesHaveNormals Then
                collRef.SetGeometryWithNormals(vertices, triangles, vertexCount, triangleCount)
            Else
                collRef.SetGeometry(vertices, triangles, vertexCount, triangleCount)
            End If

            If (_additionalGeometries Is Nothing) Then
                _additionalGeometries = New Dictionary(Of String, ReferenceGeometryItemKey)
            End If

            ' An existing name is re-pointed, not rejected. A null name makes the Dictionary throw
            ' ArgumentNullException.
            If _additionalGeometries.ContainsKey(name) Then
                _additionalGeometries(name) = New ReferenceGeometryItemKey(collRef.KeyValue)
            Else
                _additionalGeometries.Add(name, New ReferenceGeometryItemKey(collRef.KeyValue))
            End If
        End Sub

#End Region

        Friend Property KeyValue() As Integer
            Get
                Return _internalKey
            End Get
            Set(value As Integer)
                ' Like createActor, this moves the shared counter up so later automatic keys stay
                ' above this value. Because GetHashCode returns the key, changing it while the
                ' actor sits in a hash-based collection makes that entry unreachable.
                SetKeyValue(value)
            End Set
        End Property


        ''' <summary>
        ''' For high performance apps. Fills geometry array to avoid memory being copied.
        ''' </summary>
        ''' <param name="vertexCount">The vertex index. The VertexCount Property gives the number of verticies available to the renderer to be output. After the call the value of VertexCount will be incremented by GetTriangleArrays.</param>
        ''' <param name="vertices">Pass a reference to the vertex array. This should be the size of at least VertexCount + (Number of vertices in this Actor3D * (3 or 6 depending is normals are present)).</param>
        ''' <param name="triangles">Pass a reference to the triangle index array. </param>
        ''' <remarks>
        ''' This should be the size of at least IndexCount + (Number of triangles in this Actor3D * 3). 
        ''' </remarks>
        Public Sub FillTriangleArrays(ByRef vertexCount As Integer, vertices() As Double, triangles() As Integer)
            Dim geomItem As ReferenceGeometryItem
            Dim geomRef As ReferencePnTNGeometry
            Dim lTriangleCollection As Triangle3DCollection
            geomItem = GetSinglePrimaryNamedGeometry()
            ' vertexCount is ByRef. It is the running offset into the caller's arrays and is
            ' advanced by the fill, so several actors can be packed into one buffer one after
            ' another.
            If (GeometryStorageTypeResolved = GeometryStorageType.Compressed) Then
                DirectCast(geomItem, PnTNCompressedReferenceGeometry).FillTriangles(vertexCount, vertices, triangles)
            ElseIf (GeometryStorageTypeResolved = GeometryStorageType.Array) Then
                DirectCast(geomItem, ReferencePnTNGeometry).FillTriangles(vertexCount, vertices, triangles)
            Else
                ' Other storage types have no direct fill here. Their triangles are copied into a
                ' temporary array-backed geometry, which costs a full copy per call.
                geomRef = New ReferencePnTNGeometry(referenceGeometry.GeometryItems)
                lTriangleCollection = geomItem.GetTriangles()

                geomRef.AddTriangleList(lTriangleCollection, lTriangleCollection.Count)
                geomRef.FillTriangles(vertexCount, vertices, triangles)
            End If

        End Sub

        ''' <summary>
        ''' For high performance apps. Fills geometry array to avoid memory being copied.
        ''' </summary>
        ''' <param name="vertexCount">The vertex index. The VertexCount Property gives the number of verticies available to the renderer to be output. After the call the value of VertexCount will be incremented by GetTriangleWithNormalsArrays.</param>
        ''' <param name="vertices">Pass a reference to the vertex array. This should be the size of at least VertexCount + (Number of vertices in this Actor3D * 6).</param>
        ''' <param name="normals">Pass a reference to the normals array. This should be the same size as the vertex array.</param>
        ''' <param name="triangles">Pass a reference to the triangle array. This should be the size of at least IndexCount + (Number of triangles in this Actor3D * 3).</param>
        ''' <remarks>
        ''' The ReferenceGeometryItem must have normals or an exception is raised. 
        ''' </remarks>
        Public Sub FillTriangleWithNormalsArrays(ByRef vertexCount As Integer, vertices() As Double, normals() As Double, triangles() As Integer)
            Dim geomItem As ReferenceGeometryItem
            Dim geomRef As ReferencePnTNGeometry
            Dim lTriangleWithNormalsCollection As Triangle3DWithNormalsCollection
            geomItem = GetSinglePrimaryNamedGeometry()
            ' The normals check runs before the storage check, so geometry without normals fails
            ' with that message whatever its storage type.
            If Not geomItem.VerticiesHaveNormals Then
                Throw New InvalidOperationException("Geometry Does Not have Normals")
            End If
            If (GeometryStorageTypeResolved = GeometryStorageType.Compressed) Then
                DirectCast(geomItem, PnTNCompressedReferenceGeometry).FillTrianglesWithNormals(vertexCount, vertices, normals, triangles)
            ElseIf (GeometryStorageTypeResolved = GeometryStorageType.Array) Then
                DirectCast(geomItem, ReferencePnTNGeometry).FillTrianglesWithNormals(vertexCount, vertices, normals, triangles)
            Else
                geomRef = New ReferencePnTNGeometry(referenceGeometry.GeometryItems)
                lTriangleWithNormalsCollection = geomItem.GetTrianglesWithNormals()

                geomRef.AddTriangleWithNormalsList(lTriangleWithNormalsCollection, lTriangleWithNormalsCollection.Count)
                geomRef.FillTrianglesWithNormals(vertexCount, vertices, normals, triangles)
            End If

        End Sub

        ''' <summary>
        ''' For high performance apps. Fills geometry array to avoid memory being copied.
        ''' </summary>
        ''' <param name="vertexCount"></param>
        ''' <param name="faceIndiciesCount"></param>
        ''' <param name="vertices"></param>
        ''' <param name="triangles"></param>
        ''' <param name="faces"></param>
        ''' <remarks>Vertices must NOT have normals</remarks>
        Public Sub FillTriangleArrays(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices() As Double, triangles() As Integer, faces() As Integer)
            Dim geomItem As ReferenceGeometryItem
            geomItem = GetSinglePrimaryNamedGeometry()

            ' Triangle and face filling without normals supports only Compressed and Array
            ' storage.
            Select Case (GeometryStorageTypeResolved)

                Case GeometryStorageType.Compressed
                    DirectCast(geomItem, PnTNCompressedReferenceGeometry).FillTrianglesAndFaces(vertexCount, faceIndiciesCount, vertices, triangles, faces)
                Case GeometryStorageType.Array
                    DirectCast(geomItem, ReferencePnTNGeometry).FillTrianglesAndFaces(vertexCount, faceIndiciesCount, vertices, triangles, faces)
                Case Else
                    Throw New InvalidOperationException("Unknown geometry storage type")
            End Select

        End Sub

        ''' <summary>
        ''' For high performance apps. Fills geometry array to avoid memory being copied.
        ''' </summary>
        ''' <param name="vertexCount"></param>
        ''' <param name="faceIndiciesCount"></param>
        ''' <param name="vertices"></param>
        ''' <param name="normals"></param>
        ''' <param name="triangles"></param>
        ''' <param name="faces"></param>
        ''' <remarks></remarks>
        Public Sub FillTriangleWithNormalsArrays(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices() As Double, normals() As Double, triangles() As Integer, faces() As Integer)
            Dim geomItem As ReferenceGeometryItem
            geomItem = GetSinglePrimaryNamedGeometry()

            If Not geomItem.VerticiesHaveNormals Then
                Throw New InvalidOperationException("Geometry Does Not have Normals")
            End If
            ' Separate normal and vertex arrays with faces are supported only for Array storage.
            ' Compressed storage throws here.
            If (GeometryStorageTypeResolved = GeometryStorageType.Array) Then
                DirectCast(geomItem, ReferencePnTNGeometry).FillTrianglesAndFacesWithNormals(vertexCount, faceIndiciesCount, vertices, normals, triangles, faces)
            Else
                Throw New InvalidOperationException("Unknown geometry storage type")
            End If

        End Sub

        ''' <summary>
        ''' For high performance apps. Fills geometry array to avoid memory being copied.
        ''' </summary>
        ''' <param name="vertexCount"></param>
        ''' <param name="faceCount"></param>
        ''' <param name="vertices"></param>
        ''' <param name="triangles"></param>
        ''' <param name="faces"></param>
        ''' <remarks></remarks>
        Public Sub FillTriangleWithNormalsArrays(ByRef vertexCount As Integer, ByRef faceCount As Integer, vertices() As Double, triangles() As Integer, faces() As Integer)
            Dim geomItem As ReferenceGeometryItem
            geomItem = GetSinglePrimaryNamedGeometry()

            If Not geomItem.VerticiesHaveNormals Then
                Throw New InvalidOperationException("Geometry Does Not have Normals")
            End If
            ' The interleaved form with faces supports Compressed and Array storage.
            Select Case (GeometryStorageTypeResolved)
                Case GeometryStorageType.Compressed
                    DirectCast(geomItem, PnTNCompressedReferenceGeometry).FillInterleavedTrianglesAndFacesWithNormals(vertexCount, faceCount, vertices, triangles, faces)
                Case GeometryStorageType.Array
                    DirectCast(geomItem, ReferencePnTNGeometry).FillInterleavedTrianglesAndFacesWithNormals(vertexCount, faceCount, vertices, triangles, faces)
                Case Else
                    Throw New InvalidOperationException("Unknown geometry storage type")

            End Select
        End Sub

        ''' <summary>
        ''' For high performance apps. Fills geometry array to avoid memory being copied. Faces MUST have normals
        ''' </summary>
        ''' <param name="vertexCount"></param>
        ''' <param name="faceIndiciesCount"></param>
        ''' <param name="vertices"></param>
        ''' <param name="faces"></param>
        ''' <remarks></remarks>
        Public Sub FillFaceArraysWithNormals(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices() As Double, faces() As Integer)
            Dim geomItem As ReferenceGeometryItem
            geomItem = GetSinglePrimaryNamedGeometry()

            If Not geomItem.VerticiesHaveNormals Then
                Throw New InvalidOperationException("Geometry Does Not have Normals")
            End If
            ' Face-only filling supports only Compressed storage, with or without normals.
            If (GeometryStorageTypeResolved = GeometryStorageType.Compressed) Then
                DirectCast(geomItem, PnTNCompressedReferenceGeometry).FillFaceArrays(vertexCount, faceIndiciesCount, vertices, faces)
            Else
                Throw New InvalidOperationException("Unknown geometry storage type")
            End If

        End Sub

        ''' <summary>
        ''' For high performance apps. Fills geometry array to avoid memory being copied. Faces must NOT have normals
        ''' </summary>
        ''' <param name="vertexCount"></param>
        ''' <param name="faceIndiciesCount"></param>
        ''' <param name="vertices"></param>
        ''' <param name="faces"></param>
        ''' <remarks></remarks>
        Public Sub FillFaceArrays(ByRef vertexCount As Integer, ByRef faceIndiciesCount As Integer, vertices() As Double, faces() As Integer)
            Dim geomItem As ReferenceGeometryItem
            geomItem = GetSinglePrimaryNamedGeometry()

            ' The normals flag is not checked here. Callers must ensure the target layout matches
            ' the geometry.
            If (GeometryStorageTypeResolved = GeometryStorageType.Compressed) Then
                DirectCast(geomItem, PnTNCompressedReferenceGeometry).FillFaceArrays(vertexCount, faceIndiciesCount, vertices, faces)
            Else
                Throw New InvalidOperationException("Unknown geometry storage type")
            End If

        End Sub



        ''' <summary>
        ''' Gets the triangles.
        ''' </summary>
        ''' <returns>Returms a triangle 3d collection with all triangles.</returns>
        ''' <remarks></remarks>
        Public Function GetTriangles() As Triangle3DCollection
            checkDisposed()
            Return GetSinglePrimaryNamedGeometry().GetTriangles()
        End Function

        ''' <summary>
        ''' Gets the triangles transformed.
        ''' </summary>
        ''' <returns>Returms a triangle 3d collection with all triangles.</returns>
        ''' <remarks></remarks>
        Public Function GetTrianglesTransformed() As Triangle3DCollection
            checkDisposed()
            Return transformTriangles()
        End Function

        ''' <summary>
        ''' Gets the triangles with normals.
        ''' </summary>
        ''' <returns>Returms a triangle 3d collection with all triangles.</returns>
        ''' <remarks></remarks>
        Public Function GetTrianglesWithNormals() As Triangle3DWithNormalsCollection
            Dim geomItem As ReferenceGeometryItem
            checkDisposed()
            geomItem = GetSinglePrimaryNamedGeometry()

            If (Not geomItem.VerticiesHaveNormals) Then
                Throw New InvalidOperationException("GetTrianglesWithNormals: Vertices do not have normals!")
            Else
                Return geomItem.GetTrianglesWithNormals()
            End If

        End Function

        ''' <summary>
        ''' Gets the triangles with normals.
        ''' </summary>
        ''' <returns>Returms a triangle 3d collection with all triangles.</returns>
        ''' <remarks></remarks>
        Public Function GetTrianglesWithNormalsTransformed() As Triangle3DWithNormalsCollection
            Dim geomItem As ReferenceGeometryItem
            checkDisposed()
            geomItem = GetSinglePrimaryNamedGeometry()
            If (Not geomItem.VerticiesHaveNormals) Then
                Throw New InvalidOperationException("GetTrianglesWithNormals: Vertices do not have normals!")
            Else
                Return transformTrianglesWithNormals()
            End If
        End Function




        Public Overrides ReadOnly Property AABBTransformed() As AxisAlignedBoundingBox
            Get
                Dim trafoMatrix As Matrix4
                ' Requires a transformation matrix; check HasTransformation first. Array elements
                ' 0 to 15 are passed to Matrix4 in order.
                trafoMatrix = New Matrix4(TransformationMatrix(0), TransformationMatrix(1), TransformationMatrix(2), TransformationMatrix(3), TransformationMatrix(4), TransformationMatrix(5), TransformationMatrix(6), TransformationMatrix(7), TransformationMatrix(8), TransformationMatrix(9), TransformationMatrix(10), TransformationMatrix(11), TransformationMatrix(12), TransformationMatrix(13), TransformationMatrix(14), TransformationMatrix(15))

                Return transformAABB(trafoMatrix, GetSinglePrimaryNamedGeometry().AABB)

            End Get
        End Property

        Public Overrides ReadOnly Property AABBArrayTransformed() As Double()
            Get
                Dim aabb As AxisAlignedBoundingBox
                Dim trafoMatrix As Matrix4
                Dim ret() As Double

                ' Needs a transformation matrix just as AABBTransformed does.
                trafoMatrix = New Matrix4(TransformationMatrix(0), TransformationMatrix(1), TransformationMatrix(2), TransformationMatrix(3), TransformationMatrix(4), TransformationMatrix(5), TransformationMatrix(6), TransformationMatrix(7), TransformationMatrix(8), TransformationMatrix(9), TransformationMatrix(10), TransformationMatrix(11), TransformationMatrix(12), TransformationMatrix(13), TransformationMatrix(14), TransformationMatrix(15))
                aabb = transformAABB(trafoMatrix, GetSinglePrimaryNamedGeometry().AABB)
                ' Six values in the order XMin, YMin, ZMin, XMax, YMax, ZMax.
                ReDim ret(5)
                ret(0) = aabb.XMin
                ret(1) = aabb.YMin
                ret(2) = aabb.ZMin
                ret(3) = aabb.XMax
                ret(4) = aabb.YMax
                ret(5) = aabb.ZMax
                Return ret

            End Get
        End Property
        ''' <summary>
        ''' Returns the surface data in a int array. The size of the returned array will indicate the number of surfaces. Each value indicates the number of triangles per surface. 
        ''' </summary>
        ''' <returns>Ruturns with the triangle counts for each surface.</returns>
        ''' <remarks></remarks>
        Public Function GetSurfacesArray() As Integer()
            Dim allTriangles As Triangle3DCollection
            Dim instVertexCount As Integer
            Dim geomRef As ReferencePnTNGeometry
            Dim geomItem As ReferenceGeometryItem
            Dim conveyor As PolygonCruncherWrapper.MyPolygonCruncher

            checkDisposed()
            conveyor = New PolygonCruncherWrapper.MyPolygonCruncher()
            ' The shared instance buffers are sized from the primary geometry's counts: three
            ' doubles per vertex and three indices per triangle.
            SharedGeometryArrays.SetInstanceVerticesSize(VertexCount * 3)
            SharedGeometryArrays.SetInstanceIndicesIntegerSize(TriangleCount * 3)
            geomItem = GetSinglePrimaryNamedGeometry()

            If (GeometryStorageTypeResolved = GeometryStorageType.Array) Then
                ' instVertexCount starts at 0, so the fill writes from the start of the shared
                ' buffers.
                DirectCast(geomItem, ReferencePnTNGeometry).FillTriangles(instVertexCount, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger())
            Else
                geomRef = New ReferencePnTNGeometry(referenceGeometry.GeometryItems)
                allTriangles = geomItem.GetTriangles()
                geomRef.AddTriangleList(allTriangles, allTriangles.Count)
                geomRef.FillTriangles(instVertexCount, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger())
            End If

            ' The returned array has one entry per surface, each holding that surface's triangle
            ' count.
            Return conveyor.FindSurfaces(SharedGeometryArrays.InstanceIndicesInteger(), SharedGeometryArrays.InstanceVertices(), TriangleCount, instVertexCount, 0, False)
        End Function

        Public Function GetSurfaces(transformed As Boolean, geometryName As String) As List(Of Surface)
            Dim surfaceArray() As Integer
            Dim allTriangles As Triangle3DCollection
            Dim triangleWithNormals As Triangle3DWithNormalsCollection
            Dim geomRef As ReferencePnTNGeometry
            Dim instVertexCount As Integer
            Dim geomItem As ReferenceGeometryItem
            Dim vertNormals As Boolean
            Dim retList As List(Of Surface)
            Dim k As Integer
            Dim ll As Integer
            Dim triList As List(Of Triangle3DWithNormals)
            Dim i As Integer
            Dim v1, v2, v3 As Vertex3DWithNormal
            Dim v1V, v2V, v3V As Vertex3D
            Dim t As Triangle3DWithNormals
            Dim t3d As Triangle3D
            Dim conveyor As PolygonCruncherWrapper.MyPolygonCruncher
            Dim surfaceTriangleCount As Integer
            checkDisposed()

            ' The surface cache is keyed only on the transformed flag. A call with a different
            ' geometryName returns the surfaces cached for the earlier name. The geometry setters
            ' in this class do not clear the cache; ResetSurfaces does.
            If (_surfaces IsNot Nothing) Then
                If (_transformationApplied = transformed) Then
                    Return _surfaces
                Else
                    'Reset and recalculate
                    ResetSurfaces()
                End If
            End If

            conveyor = New PolygonCruncherWrapper.MyPolygonCruncher()
            retList = New List(Of Surface)()
            ' Only the normals flag comes from the named geometry. The transformed paths read the
            ' primary geometry through GetTrianglesTransformed and
            ' GetTrianglesWithNormalsTransformed, and TriangleCount and VertexCount always
            ' describe the primary geometry.
            geomItem = GetNamedGeometry(geometryName)
            vertNormals = geomItem.VerticiesHaveNormals
            If (vertNormals) Then
                ' The transformed paths need a transformation matrix. Without one, building the
                ' Matrix4 from TransformationMatrix fails.
                If (transformed) Then
                    geomRef = New ReferencePnTNGeometry(ParentReferenceGeometry.GeometryItems)
                    triangleWithNormals = GetTrianglesWithNormalsTransformed()
                    geomRef.AddTriangleWithNormalsList(triangleWithNormals, triangleWithNormals.Count)
                    SharedGeometryArrays.SetInstanceVerticesSize(geomRef.VertexCount * 6)

                    SharedGeometryArrays.SetInstanceIndicesIntegerSize(geomRef.TriangleCount * 6)
                    geomRef.FillInterleavedTrianglesWithNormals(instVertexCount, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger())

                Else
                    If (GeometryStorageTypeResolved = GeometryStorageType.Array) Then
                        DirectCast(geomItem, ReferencePnTNGeometry).FillInterleavedTrianglesWithNormals(instVertexCount, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger())
                    Else
                        geomRef = New ReferencePnTNGeometry(ParentReferenceGeometry.GeometryItems)
                        triangleWithNormals = GetTrianglesWithNormals()
                        geomRef.AddTriangleWithNormalsList(triangleWithNormals, triangleWithNormals.Count)
                        SharedGeometryArrays.SetInstanceVerticesSize(geomRef.VertexCount * 6)

                        SharedGeometryArrays.SetInstanceIndicesIntegerSize(geomRef.TriangleCount * 6)
                        geomRef.FillInterleavedTrianglesWithNormals(instVertexCount, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger())
                    End If
                End If

            Else
                If (transformed) Then
                    geomRef = New ReferencePnTNGeometry(ParentReferenceGeometry.GeometryItems)
                    allTriangles = GetTrianglesTransformed()
                    geomRef.AddTriangleList(allTriangles, allTriangles.Count)
                    SharedGeometryArrays.SetInstanceVerticesSize(VertexCount * 3)

                    SharedGeometryArrays.SetInstanceIndicesIntegerSize(TriangleCount * 3)
                    geomRef.FillTriangles(instVertexCount, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger())
                Else
                    If (GeometryStorageTypeResolved = GeometryStorageType.Array) Then
                        DirectCast(geomItem, ReferencePnTNGeometry).FillTriangles(instVertexCount, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger())
                    Else
                        geomRef = New ReferencePnTNGeometry(ParentReferenceGeometry.GeometryItems)
                        allTriangles = GetTriangles()
                        geomRef.AddTriangleList(allTriangles, allTriangles.Count)
                        SharedGeometryArrays.SetInstanceVerticesSize(VertexCount * 3)

                        SharedGeometryArrays.SetInstanceIndicesIntegerSize(TriangleCount * 3)
                        geomRef.FillTriangles(instVertexCount, SharedGeometryArrays.InstanceVertices(), SharedGeometryArrays.InstanceIndicesInteger())
                    End If
                End If

            End If
            ' The last argument is True here and False in GetSurfacesArray. The loop below depends
            ' on the index array being grouped by surface, in the same order as the returned
            ' counts.
            surfaceArray = conveyor.FindSurfaces(SharedGeometryArrays.InstanceIndicesInteger(), SharedGeometryArrays.InstanceVertices(), TriangleCount, instVertexCount, 0, True)

            If (Not surfaceArray Is Nothing) Then
                k = 0
                ' k walks the shared index array three entries per triangle across all surfaces.
                ' For example, counts {2, 1} give surface 0 indices 0 to 5 and surface 1 indices 6
                ' to 8, and k ends at 9.
                For i = 0 To surfaceArray.Length - 1
                    surfaceTriangleCount = surfaceArray(i)
                    triList = New List(Of Triangle3DWithNormals)(surfaceTriangleCount)

                    For ll = 0 To surfaceTriangleCount - 1
                        If (vertNormals) Then
                            ' Interleaved layout: six doubles per vertex, position then normal.
                            ' Vertex index 4 therefore reads doubles 24 to 29.
                            v1 = New Vertex3DWithNormal(SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 1),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 2),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 3),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 4),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 5))
                            k += 1
                            v2 = New Vertex3DWithNormal(SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 1),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 2),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 3),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 4),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 5))
                            k += 1
                            v3 = New Vertex3DWithNormal(SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 1),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 2),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 3),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 4),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 6 + 5))
                            k += 1
                            t = New Triangle3DWithNormals(v1, v2, v3)
                            triList.Add(t)
                        Else
                            ' Without normals there are three doubles per vertex, so vertex index
                            ' 4 reads doubles 12 to 14.
                            v1V = New Vertex3D(SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 3),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 3 + 1),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 3 + 2))
                            k += 1
                            v2V = New Vertex3D(SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 3),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 3 + 1),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 3 + 2))
                            k += 1
                            v3V = New Vertex3D(SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 3),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 3 + 1),
                                SharedGeometryArrays.InstanceVertices()(SharedGeometryArrays.InstanceIndicesInteger()(k) * 3 + 2))
                            k += 1
                            t3d = New Triangle3D(v1V, v2V, v3V)
                            ' Geometry without normals gets a flat face normal, and all three
                            ' vertices of a triangle share it. The result type is the same in both
                            ' branches.
                            v1 = New Vertex3DWithNormal(v1V.X, v1V.Y, v1V.Z, getTriangleNormals(t3d))
                            v2 = New Vertex3DWithNormal(v2V.X, v2V.Y, v2V.Z, getTriangleNormals(t3d))
                            v3 = New Vertex3DWithNormal(v3V.X, v3V.Y, v3V.Z, getTriangleNormals(t3d))
                            t = New Triangle3DWithNormals(v1, v2, v3)
                            triList.Add(t)
                        End If
                    Next
                    retList.Add(New Surface(triList))
                Next
            End If
            ' The flag and the cache are stored together so the check at the top of this method
            ' stays consistent.
            _transformationApplied = transformed
            _surfaces = retList
            Return retList

        End Function
        Public Sub ResetSurfaces()
            If (_surfaces IsNot Nothing) Then
                ' The list is cleared in place. A list returned earlier by GetSurfaces is the same
                ' object, so callers holding it see it emptied.
                _surfaces.Clear()
            End If
            _surfaces = Nothing
            _transformationApplied = False
        End Sub

        ''' <summary>
        ''' Gets the unit normal of a triangle.
        ''' </summary>
        ''' <param name="t"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function getTriangleNormals(t As Triangle3D) As VertexNormal3D
            Dim p1, p2, p3, v21, v31, vncross As Vector3
            Dim v1, v2, v3 As Vertex3D
            Dim retVal As VertexNormal3D

            ' !!! RIGHT HAND COORDINATES SYSTEM !!!
            v1 = t.Vertex1
            p1 = New Vector3(v1.X, t.Vertex1.Y, t.Vertex1.Z)
            v2 = t.Vertex2
            p2 = New Vector3(v2.X, t.Vertex2.Y, t.Vertex2.Z)
            v3 = t.Vertex3
            p3 = New Vector3(v3.X, t.Vertex3.Y, t.Vertex3.Z)

            v21 = p2 - p1
            v31 = p3 - p1

            ' Positive direction rotation on vector direction at the same left/right hand as the coordinate system
            vncross = v21.Cross(v31)
            vncross = vncross.Norm()

            retVal = New VertexNormal3D(vncross.mX, vncross.mY, vncross.mZ)

            Return retVal
        End Function

        ''' <summary>
        ''' Gets if the actor is referenced by rows.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsReferencedByRows() As Boolean
            Get
                checkDisposed()
                For Each lModel As DataModel.Model In referenceGeometry.DatamodelReferences
                    ' Stops at the first model that has referencing rows, so it is cheaper than
                    ' RowReferenceCount.
                    If (lModel.GetRowsReferencingActor3D(Key).Count > 0) Then
                        Return True
                    End If
                Next
                Return False

            End Get
        End Property

        ''' <summary>
        ''' Gets the number of rows referencing the actor.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RowReferenceCount() As Integer
            Get
                checkDisposed()
                Dim lCount As Integer
                For Each lModel As DataModel.Model In referenceGeometry.DatamodelReferences
                    ' Models without references are skipped before their rows are counted. The sum
                    ' covers all models of the parent geometry.
                    If (lModel.GetRowsReferencingActor3D(Key).Count > 0) Then
                        lCount += lModel.GetRowsReferencingActor3D(Key).Count
                    End If
                Next
                Return lCount

            End Get
        End Property

        Friend Shared Function transformAABB(trafo As Matrix4, source As AxisAlignedBoundingBox) As AxisAlignedBoundingBox
            Dim vrt(7) As Vector3
            Dim firstVertex As Boolean
            Dim currentVrt As Vector3
            Dim retVal As AxisAlignedBoundingBox
            Dim xMin, xMax, yMin, YMax, zMin, zMax As Double
            Dim i As Integer

            xMin = 0.0
            xMax = 0.0
            yMin = 0.0
            YMax = 0.0
            zMin = 0.0
            zMax = 0.0
            currentVrt = Nothing
            ' All eight corners are transformed because after rotation any corner can become the
            ' extreme one. The result encloses the transformed box, so it can be larger than a
            ' tight box around the transformed mesh. A unit square rotated 45 degrees about Z
            ' becomes about 1.414 wide.
            vrt(0) = New Vector3(source.XMin, source.YMin, source.ZMin)
            ' Corners 0 to 3 lie at ZMin and corners 4 to 7 at ZMax.
            vrt(1) = New Vector3(source.XMin, source.YMax, source.ZMin)
            vrt(2) = New Vector3(source.XMax, source.YMax, source.ZMin)
            vrt(3) = New Vector3(source.XMax, source.YMin, source.ZMin)
            vrt(4) = New Vector3(source.XMin, source.YMin, source.ZMax)
            vrt(5) = New Vector3(source.XMin, source.YMax, source.ZMax)
            vrt(6) = New Vector3(source.XMax, source.YMax, source.ZMax)
            vrt(7) = New Vector3(source.XMax, source.YMin, source.ZMax)
            ' The first transformed corner seeds min and max, so the zero start values never widen
            ' the box toward the origin.
            firstVertex = True
            i = 0

            Do While i <= 7
                currentVrt = vrt(i) * trafo
                If (firstVertex) Then
                    xMin = currentVrt.mX
                    yMin = currentVrt.mY
                    zMin = currentVrt.mZ
                    xMax = currentVrt.mX
                    YMax = currentVrt.mY
                    zMax = currentVrt.mZ
                    firstVertex = False
                Else
                    updateAABB(xMin, yMin, zMin, xMax, YMax, zMax, currentVrt.mX, currentVrt.mY, currentVrt.mZ)
                End If
                i += 1

            Loop

            retVal = New AxisAlignedBoundingBox(xMin, yMin, zMin, xMax, YMax, zMax)
            Return retVal
        End Function

        Private Shared Sub updateAABB(ByRef xMin As Double, ByRef yMin As Double, ByRef zmin As Double, ByRef xMax As Double, ByRef YMax As Double, ByRef zMax As Double, ByVal currentX As Double, currentY As Double, currentZ As Double)
            If (currentX < xMin) Then
                xMin = currentX
            End If
            If (currentX > xMax) Then
                xMax = currentX
            End If
            If (currentY < yMin) Then
                yMin = currentY
            End If
            If (currentY > YMax) Then
                YMax = currentY
            End If
            If (currentZ < zmin) Then
                zmin = currentZ
            End If
            If (currentZ > zMax) Then
                zMax = currentZ
            End If

        End Sub
        ''' <summary>
        ''' Gets the vertex normal transformed.
        ''' </summary>
        ''' <param name="trafoMatrix"></param>
        ''' <param name="vertex"></param>
        ''' <returns></returns>
        ''' <remarks>The normal is transformed by the normalized rotation part of the matrix.</remarks>
        Private Function vertexNormalTransformed(trafoMatrix As Matrix4, vertex As Vertex3DWithNormal) As Vertex3DWithNormal
            Dim vNormal, v As Vector3
            Dim nTrafo As Matrix4
            Dim nTrafoR, nTrafoT As Vector3
            Dim ret As Vertex3DWithNormal
            v = New Vector3(vertex.X, vertex.Y, vertex.Z)
            vNormal = New Vector3(vertex.Xn, vertex.Yn, vertex.Zn)
            ' Normals take only the normalized rotation part, so translation in the matrix does
            ' not move them. Positions use the full matrix.
            nTrafo = trafoMatrix.GetRotationMatrix()
            nTrafo.Normalize()

            nTrafoT = v * trafoMatrix
            nTrafoR = vNormal * nTrafo

            ret = New Vertex3DWithNormal(nTrafoT.mX, nTrafoT.mY, nTrafoT.mZ, nTrafoR.mX, nTrafoR.mY, nTrafoR.mZ)
            Return ret
        End Function
        ''' <summary>
        ''' Transforms the vertex.
        ''' </summary>
        ''' <param name="trafoMatrix">The transformation matrix.</param>
        ''' <param name="vertex">The vertex to be transformed vertex.</param>
        ''' <returns>Returns the transformed vertex.</returns>
        ''' <remarks></remarks>
        Private Function vertexTransformed(trafoMatrix As Matrix4, vertex As Vertex3D) As Vertex3D
            Dim v, nTrafoT As Vector3
            Dim ret As Vertex3D

            v = New Vector3(vertex.X, vertex.Y, vertex.Z)
            nTrafoT = v * trafoMatrix
            ret = New Vertex3D(nTrafoT.mX, nTrafoT.mY, nTrafoT.mZ)
            Return ret
        End Function
        ''' <summary>
        ''' Transforms the triangle list items.
        ''' </summary>
        ''' <returns>Retruns with a transformed triangle collection.</returns>
        ''' <remarks></remarks>
        Private Function transformTriangles() As Triangle3DCollection
            Dim trafoMatrix As Matrix4
            Dim t3d As Triangle3D
            Dim ret As Triangle3DCollection
            Dim t As Triangle3D
            Dim triangleArray As Triangle3DCollection

            ret = New Triangle3DCollection
            'create new matrix from this transformation matrix
            trafoMatrix = New Matrix4(TransformationMatrix(0), TransformationMatrix(1), TransformationMatrix(2), TransformationMatrix(3), TransformationMatrix(4), TransformationMatrix(5), TransformationMatrix(6), TransformationMatrix(7), TransformationMatrix(8), TransformationMatrix(9), TransformationMatrix(10), TransformationMatrix(11), TransformationMatrix(12), TransformationMatrix(13), TransformationMatrix(14), TransformationMatrix(15))

            ' Only the primary geometry is transformed. Named geometries are ignored.
            triangleArray = GetSinglePrimaryNamedGeometry().GetTriangles()
            For Each t In triangleArray
                t3d = New Triangle3D(vertexTransformed(trafoMatrix, t.Vertex1), vertexTransformed(trafoMatrix, t.Vertex2), vertexTransformed(trafoMatrix, t.Vertex3))
                ret.Add(t3d)
            Next

            Return ret
        End Function
        ''' <summary>
        ''' Transforms the triangle with normal list items.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function transformTrianglesWithNormals() As Triangle3DWithNormalsCollection

            Dim trafoMatrix As Matrix4
            Dim t3d As Triangle3DWithNormals
            Dim ret As Triangle3DWithNormalsCollection

            Dim t As Triangle3DWithNormals
            Dim triangleArray As Triangle3DWithNormalsCollection

            ret = New Triangle3DWithNormalsCollection
            'create new matrix from this transformation matrix
            trafoMatrix = New Matrix4(TransformationMatrix(0), TransformationMatrix(1), TransformationMatrix(2), TransformationMatrix(3), TransformationMatrix(4), TransformationMatrix(5), TransformationMatrix(6), TransformationMatrix(7), TransformationMatrix(8), TransformationMatrix(9), TransformationMatrix(10), TransformationMatrix(11), TransformationMatrix(12), TransformationMatrix(13), TransformationMatrix(14), TransformationMatrix(15))
            ' Callers check the normals flag before calling, as GetTrianglesWithNormalsTransformed
            ' does.
            triangleArray = GetSinglePrimaryNamedGeometry().GetTrianglesWithNormals()
            For Each t In triangleArray
                t3d = New Triangle3DWithNormals(vertexNormalTransformed(trafoMatrix, t.Vertex1), vertexNormalTransformed(trafoMatrix, t.Vertex2), vertexNormalTransformed(trafoMatrix, t.Vertex3))
                ret.Add(t3d)
            Next

            Return ret

        End Function

#Region "IDisposable Support"
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not _disposed Then
                ' The actor is removed from the parent before it is marked disposed. If Remove
                ' throws, the actor stays undisposed and Dispose can be retried. Repeated calls do
                ' nothing.
                _parent.Remove(Me)
                _disposed = True
            End If
        End Sub
#End Region
    End Class


End Namespace
