Imports System.Collections.Concurrent
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Math

Namespace ReferenceGeometry
''' <summary>
''' Stores actors by the integer value of their key, one actor per value. Creating Add overloads
''' tell the parent about each actor that was stored, but Add(transformation) and the Friend
''' creators store without notifying.
''' </summary>
Public NotInheritable Class Actor3DCollection
    Implements IEnumerable(Of Actor3D)

    ' Private Members '
    Private m_3DReferenceGeometry As ReferenceGeometry3D
    Private m_Actor3DDictionary As ConcurrentDictionary(Of Integer, Actor3D)
    Private _isDisposed As Boolean

    Friend Sub New(ByVal parent As ReferenceGeometry3D)
        Me.m_3DReferenceGeometry = parent
        m_Actor3DDictionary = New ConcurrentDictionary(Of Integer, Actor3D)()
    End Sub

    ' Properties '

    ''' <summary>
    ''' Gets the Parent document of the geometry collection.
    ''' </summary>
    Public ReadOnly Property Parent() As ReferenceGeometry3D
        Get
            Return m_3DReferenceGeometry
        End Get
    End Property

    Public Function SetInitialCapacity(ByVal initialCapacity As Integer) As Boolean
        If m_Actor3DDictionary.Count > 0 Then
            Return False
        Else
            ' The dictionary is replaced only while it is empty, because any actors held by the
            ' old dictionary would be lost. It is built with a concurrency level of 2.
            Me.m_Actor3DDictionary = New ConcurrentDictionary(Of Integer, Actor3D)(2, initialCapacity)
            Return True
        End If
    End Function

    Public ReadOnly Property VertexCount As Integer
        Get
            Dim count = 0
            ' The sum is an Integer, so it throws OverflowException past Integer.MaxValue under
            ' VB's default overflow checking. For example, actors with 100 and 250 vertices give
            ' 350.
            For Each geom As Actor3D In m_Actor3DDictionary.Values
                count += geom.VertexCount
            Next
            Return count
        End Get
    End Property

    Public Function CreateActor() As Actor3D
        ' The new actor is bound to this collection but not stored. Pass it to Add(item) to store
        ' it.
        Return New Actor3D(Me)
    End Function

#Region "Add Actor3D"

    ''' <summary>
    ''' Adds a 3D geometry to this collection.
    ''' </summary>
    Public Sub Add(ByVal item As Actor3D)
        ' TryAdd fails on a key value that is already present. The item is then neither stored nor
        ' announced, and no error is raised.
        If m_Actor3DDictionary.TryAdd(item.KeyValue, item) Then
            Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(item, ActorChangeType.Added)
        End If
    End Sub

    ''' <summary>
    ''' Creates a new Actor3D linked to a single 3D geometry.
    ''' </summary>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal geometryNodeKey As Geometry3DNodeKey) As Actor3D
        Dim actor As Actor3D
        ' The node key is checked before any actor is built, so an unknown key leaves the
        ' collection unchanged.
        If Me.m_3DReferenceGeometry.Nodes.Contains(geometryNodeKey) = False Then
            Throw New ArgumentException("The associated model must contain the added geometry.", NameOf(geometryNodeKey))
        End If

        actor = New Actor3D(Me, geometryNodeKey)

        ' If the key value is already taken, the new actor is still returned even though the
        ' collection does not hold it.
        If m_Actor3DDictionary.TryAdd(actor.KeyValue, actor) Then
            Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(actor, ActorChangeType.Added)
        End If
        Return actor
    End Function


    ''' <summary>
    ''' Creates a new Actor3D linked to a single 3D geometry.
    ''' </summary>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal geometryItemKey As Geometry3DItemKey) As Actor3D
        If Me.m_3DReferenceGeometry.GeometryItems.Contains(New ReferenceGeometryItemKey(geometryItemKey.Value)) = False Then
            Throw New ArgumentException("The associated geometry collection must contain the added geometry.", NameOf(geometryItemKey))
        Else
            Dim actor = New Actor3D(Me, geometryItemKey)

            If m_Actor3DDictionary.TryAdd(actor.KeyValue, actor) Then
                Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(actor, ActorChangeType.Added)
            End If
            Return actor
        End If
    End Function

    ''' <summary>
    ''' The same, by the item's key in the geometry items collection (part 025 shares a cached geometry item so).
    ''' </summary>
    Public Function Add(ByVal geometryItemKey As ReferenceGeometryItemKey) As Actor3D
        Return Me.Add(New Geometry3DItemKey(geometryItemKey.Value))
    End Function

    ''' <summary>
    ''' Creates a new Actor3D from a geometry.
    ''' </summary>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal vertices() As Double, ByVal triangles() As Integer, ByVal verticesHaveNormals As Boolean) As Actor3D
        Dim triangleCount As Integer
        Dim computedVertexCount As Integer
        If verticesHaveNormals Then
            ' With normals each vertex takes 6 doubles, otherwise 3. For example, 18 doubles give
            ' 3 vertices with normals or 6 without. Integer division drops any leftover values.
            computedVertexCount = vertices.Length \ 6
        Else
            computedVertexCount = vertices.Length \ 3
        End If
        ' Each triangle takes 3 indices, so 9 integers give 3 triangles.
        triangleCount = triangles.Length \ 3
        Return Add(vertices, triangles, computedVertexCount, triangleCount, verticesHaveNormals)
    End Function

    ''' <summary>
    ''' Creates a new Actor3D from a geometry.
    ''' </summary>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal vertices() As Double, ByVal triangles() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal verticesHaveNormals As Boolean) As Actor3D
        Dim actor As Actor3D
        actor = New Actor3D(Me, vertices, triangles, vertexCount, triangleCount, verticesHaveNormals)
        If m_Actor3DDictionary.TryAdd(actor.KeyValue, actor) Then
            Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(actor, ActorChangeType.Added)
        End If
        Return actor
    End Function

    ''' <summary>
    ''' Creates a new Actor3D from a geometry.
    ''' </summary>
    ''' <param name="aabb">A bounding box around the geometrie's vertices.</param>
    ''' <param name="hashcode">A computed hashcode used for identification of the geometry.</param>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal vertices() As Double, ByVal triangles() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal verticesHaveNormals As Boolean, ByVal aabb As AxisAlignedBoundingBox, ByVal hashcode As Long) As Actor3D
        Dim actor = New Actor3D(Me, vertices, triangles, vertexCount, triangleCount, verticesHaveNormals, aabb, hashcode)
        If m_Actor3DDictionary.TryAdd(actor.KeyValue, actor) Then
            Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(actor, ActorChangeType.Added)
        End If
        Return actor
    End Function

    ''' <summary>
    ''' Creates a new Actor3D from a geometry.
    ''' </summary>
    ''' <param name="aabb">A bounding box around the geometrie's vertices.</param>
    ''' <param name="hashcode">A computed hashcode used for identification of the geometry.</param>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal vertices() As Double, ByVal triangles() As Integer, ByVal faces() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal faceCount As Integer, ByVal verticesHaveNormals As Boolean, ByVal aabb As AxisAlignedBoundingBox, ByVal hashcode As Long) As Actor3D
        Dim actor = New Actor3D(Me, vertices, triangles, faces, vertexCount, triangleCount, faceCount, verticesHaveNormals, aabb, hashcode)
        If m_Actor3DDictionary.TryAdd(actor.KeyValue, actor) Then
            Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(actor, ActorChangeType.Added)
        End If
        Return actor
    End Function

    ''' <summary>
    ''' Creates a new Actor3D from a geometry.
    ''' </summary>
    ''' <param name="aabb">A bounding box around the geometrie's vertices.</param>
    ''' <param name="hashcode">A computed hashcode used for identification of the geometry.</param>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal vertices() As Double, ByVal triangles() As Integer, ByVal faces() As Integer, ByVal faceVertices() As Double, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal faceCount As Integer, ByVal faceVerticesCount As Integer, ByVal verticesHaveNormals As Boolean, ByVal aabb As AxisAlignedBoundingBox, ByVal hashcode As Long) As Actor3D
        Dim actor = New Actor3D(Me, vertices, triangles, faces, faceVertices, vertexCount, triangleCount, faceCount, faceVerticesCount, verticesHaveNormals, aabb, hashcode)
        If m_Actor3DDictionary.TryAdd(actor.KeyValue, actor) Then
            Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(actor, ActorChangeType.Added)
        End If
        Return actor
    End Function

    ''' <summary>
    ''' Creates a new Actor3D from the specified triangles.
    ''' </summary>
    ''' <param name="triangles">The triangles that form the geometry.</param>
    ''' <param name="count">The amount of triangles.</param>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal triangles As IEnumerable(Of Triangle3D), ByVal count As Integer) As Actor3D
        ' Like the mesh overloads, this sends an Added notification to the parent once the actor
        ' is stored.
        Dim actor = New Actor3D(-1, Me, triangles, count)
        If m_Actor3DDictionary.TryAdd(actor.KeyValue, actor) Then
            Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(actor, ActorChangeType.Added)
        End If
        Return actor
    End Function

    ''' <summary>
    ''' Creates a new Actor3D from the specified triangles.
    ''' </summary>
    ''' <param name="triangles">The triangles that form the geometry.</param>
    ''' <param name="triangleCount">The amount of triangles.</param>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal triangleCount As Integer) As Actor3D
        Dim actor = New Actor3D(-1, Me, triangles, triangleCount)
        If m_Actor3DDictionary.TryAdd(actor.KeyValue, actor) Then
            Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(actor, ActorChangeType.Added)
        End If
        Return actor
    End Function

    ''' <summary>
    ''' Creates a new abstract Actor3D from a transformation matrix.
    ''' </summary>
    ''' <param name="transformation">Initial and constant transformation.</param>
    ''' <returns>The newly added 3D actor.</returns>
    Public Function Add(ByVal transformation As Double()) As Actor3D
        Dim collectionItem As New Actor3D(Me, transformation)
        ' The TryAdd result is ignored and no notification is sent. On a duplicate key value the
        ' returned actor is not stored.
        m_Actor3DDictionary.TryAdd(collectionItem.KeyValue, collectionItem)
        Return collectionItem
    End Function

    Friend Function CreateActorFromTransformation(ByVal keyValue As Integer, ByVal transformation() As Double) As Actor3D
        Dim actor = New Actor3D(Me, transformation)
        ' The key is set before TryAdd, so the actor is stored under the supplied value. If that
        ' value is taken, the existing actor stays.
        actor.SetKeyValue(keyValue)
        m_Actor3DDictionary.TryAdd(actor.KeyValue, actor)
        Return actor
    End Function

    Friend Function CreateActorFromGeometryItem(ByVal keyValue As Integer, ByVal geometryItemKey As Geometry3DItemKey) As Actor3D
        If Me.m_3DReferenceGeometry.GeometryItems.Contains(New ReferenceGeometryItemKey(geometryItemKey.Value)) = False Then
            Throw New ArgumentException("The associated geometry collection must contain the added geometry.", NameOf(geometryItemKey))
        Else
            Dim actor = New Actor3D(Me, geometryItemKey)
            actor.SetKeyValue(keyValue)
            m_Actor3DDictionary.TryAdd(actor.KeyValue, actor)
            Return actor
        End If
    End Function

    Friend Function CreateActorFromTriangles(ByVal keyValue As Integer, ByVal triangles As IEnumerable(Of Triangle3D), ByVal triangleCount As Integer) As Actor3D
        Dim actorLoc = New Actor3D(keyValue, Me, triangles, triangleCount)
        m_Actor3DDictionary.TryAdd(actorLoc.KeyValue, actorLoc)
        Return actorLoc
    End Function

    Friend Function CreateActorFromTrianglesWithNormals(ByVal keyValue As Integer, ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal triangleCount As Integer) As Actor3D
        Dim actorLoc = New Actor3D(keyValue, Me, triangles, triangleCount)
        m_Actor3DDictionary.TryAdd(actorLoc.KeyValue, actorLoc)
        Return actorLoc
    End Function

    Friend Function CreateActorFromStream(ByVal keyValue As Integer, ByVal streamSectionReader As StreamSectionReader, ByVal readFromLegacyStream As Boolean, ByVal cube As Cube) As Actor3D
        Dim actorLoc = New Actor3D(Me, keyValue, streamSectionReader, readFromLegacyStream, cube)
        m_Actor3DDictionary.TryAdd(actorLoc.KeyValue, actorLoc)
        Return actorLoc
    End Function

#End Region

    Default Public ReadOnly Property Item(ByVal key As Actor3DKey) As Actor3D
        Get
            Dim actor As Actor3D = Nothing
            ' A missing key returns Nothing instead of throwing.
            If m_Actor3DDictionary.TryGetValue(key.Value, actor) Then
                Return actor
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return m_Actor3DDictionary.Count
        End Get
    End Property

    Public ReadOnly Property Contains(ByVal key As Actor3DKey) As Boolean
        Get
            Return m_Actor3DDictionary.ContainsKey(key.Value)
        End Get
    End Property

    Friend ReadOnly Property ContainsKeyValue(ByVal keyValue As Integer) As Boolean
        Get
            Return m_Actor3DDictionary.ContainsKey(keyValue)
        End Get
    End Property

    Public Function TryGetActor(ByVal keyValue As Integer, ByRef actor As Actor3D) As Boolean
        Return m_Actor3DDictionary.TryGetValue(keyValue, actor)
    End Function

    Public Function TryGetActor(ByVal key As Actor3DKey, ByRef actor As Actor3D) As Boolean
        Return m_Actor3DDictionary.TryGetValue(key.Value, actor)
    End Function

    Public Function Remove(ByVal item As Actor3D) As Boolean
        ' Actors still referenced by rows cannot be removed. The exception is thrown before the
        ' dictionary is touched.
        If item.IsReferencedByRows Then
            Throw New InvalidOperationException("Actor3D was not part of Collection3DActor.")
        End If
        Dim removedActor As Actor3D = Nothing
        ' Geometry is freed and the removal announced only when the key was present. Removing an
        ' actor that is not stored returns False with no side effects.
        If m_Actor3DDictionary.TryRemove(item.Key.Value, removedActor) Then
            item.ReleaseReferences()
            Me.m_3DReferenceGeometry.NotifyActorChangeOccurred(item, ActorChangeType.Removed)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Removes all items that are not referenced by any row of any 
    ''' data collection.
    ''' </summary>
    ''' <returns>The number of removed items.</returns>
    Public Function Purge(ByVal purgeGeometryNodes As Boolean) As Integer
        Dim removedCount = 0
        ' Candidates are collected first and removed in a second pass. Remove checks row
        ' references again and throws if a listed actor has become referenced in the meantime.
        Dim toBeRemoved = New List(Of Actor3D)
        For Each value In m_Actor3DDictionary
            If value.Value.IsReferencedByRows = False Then
                toBeRemoved.Add(value.Value)
            End If
        Next
        For Each actor In toBeRemoved
            ' Only successful removals are counted. An actor already removed elsewhere returns
            ' False here.
            If Remove(actor) Then
                removedCount += 1
            End If
        Next
        ' Nodes are purged after the actors are removed, so the node purge sees the collection
        ' without them. Nodes it removes are not included in the returned count.
        If purgeGeometryNodes Then
            Me.m_3DReferenceGeometry.Nodes.Purge()
        End If
        Return removedCount
    End Function

#Region "IEnumerable Support"
    ''' <summary>
    ''' Returns an Enumerator that iterates through the collection.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of Actor3D) Implements IEnumerable(Of Actor3D).GetEnumerator
        ' ConcurrentDictionary.Values is a snapshot, so actors added or removed during enumeration
        ' are not reflected.
        Return m_Actor3DDictionary.Values.GetEnumerator()
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function
#End Region

#Region "IDisposable Support"

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

    Private Sub CheckDisposedState()
        If IsDisposed Then
            Throw New System.ObjectDisposedException(Me.GetType().FullName)
        End If
    End Sub

    Friend Sub Dispose()
        ' Dispose only drops the references. FreeGeometry is not called on the actors here.
        If Not _isDisposed Then
            If m_Actor3DDictionary IsNot Nothing Then
                m_Actor3DDictionary = Nothing
            End If
            If m_3DReferenceGeometry IsNot Nothing Then
                m_3DReferenceGeometry = Nothing
            End If
            _isDisposed = True
        End If
    End Sub
#End Region

End Class

End Namespace
