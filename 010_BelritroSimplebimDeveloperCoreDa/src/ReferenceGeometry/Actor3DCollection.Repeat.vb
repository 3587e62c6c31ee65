Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace ReferenceGeometry
    ''' <summary>
    ''' Represents the collection of 3D geometrical actors associated with a certain 
    ''' <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry3D"/> instance.
    ''' </summary>
    Public NotInheritable Class Actor3DCollection
        Implements IEnumerable(Of Actor3D)

        ''' <summary>
        ''' The <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry3D"/> instance that owns this collection instance.
        ''' </summary>
        Private _parent As ReferenceGeometry3D

        ''' <summary>
        ''' Contains all <see cref="Actor3D"/> instances associated with this collection.
        ''' </summary>
        Private _items As Dictionary(Of Int32, Actor3D)

        ''' <summary>
        ''' Whether this instance has already been released.
        ''' </summary>
        Private _disposed As Boolean

        ''' <summary>
        ''' Initialises this instance.
        ''' </summary>
        ''' <param name="parent">The <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry3D"/> that owns this collection.</param>
        Friend Sub New(parent As ReferenceGeometry3D)
            _parent = parent
            _items = New Dictionary(Of Int32, Actor3D)()
        End Sub

        ''' <summary>
        ''' Returns the <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry3D"/> instance
        ''' that owns this collection of <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instances.
        ''' </summary>
        Public ReadOnly Property Parent As ReferenceGeometry3D
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Sets the initial capacity of the internal data structure. This is a performance option:
        ''' it can help to avoid successive reallocations and to reduce garbage collection overhead.
        ''' </summary>
        ''' <param name="initialCapacity">The (approx.) number of items to be contained in the collection.</param>
        ''' <returns>Whether or not the operation succeeded. When the internal data structure already contains items, the value "false" is returned.</returns>
        Public Function SetInitialCapacity(initialCapacity As Int32) As Boolean
            ' Replacing the dictionary is only allowed while it is empty, because the new instance
            ' would otherwise drop every stored actor. This returns false instead of throwing, so
            ' callers must check the result.
            If _items.Count > 0 Then Return False
            ' The capacity is only a starting size, and the dictionary still grows past it. A
            ' negative value makes the Dictionary constructor throw ArgumentOutOfRangeException.
            _items = New Dictionary(Of Integer, Actor3D)(initialCapacity)
            Return True
        End Function

        ''' <summary>
        ''' Returns the total amount of vertices of all <see cref="Actor3D"/> instances
        ''' </summary>
        Public ReadOnly Property VertexCount As Int32
            Get
                ' Starts at zero, so an empty collection reports 0 vertices. The sum is recomputed
                ' from all actors on every read, so the cost grows with Count.
                Dim total As Int32
                For Each current As Actor3D In _items.Values
                    ' The total is kept in Int32. Under VB's default integer overflow checking, a
                    ' sum above Int32.MaxValue throws OverflowException instead of wrapping.
                    total += current.VertexCount
                Next
                Return total
            End Get
        End Property

        ''' <summary>
        ''' Adds a new actor geometry to the Collection
        ''' </summary>
        ''' <returns>The newly created/added <see cref="Actor3D"/> instance.</returns>
        Public Function Add(geometryItemKey As ReferenceGeometryItemKey) As Actor3D
            ' The parent must already list this geometry item key among its item references.
            ' Otherwise ArgumentException is thrown before any actor is built or stored.
            If Not _parent.GetItemReferences().ReferencesItem(geometryItemKey) Then Throw New ArgumentException("Actor geometry cannot be added to a collection whose parent is not marked as referencing it.", NameOf(geometryItemKey))
            ' The actor is constructed with this collection as its owner, before it is stored.
            Dim added As New Actor3D(Me, geometryItemKey)
            ' The dictionary key is whatever GetId returns after construction. An id already
            ' present makes Dictionary.Add throw ArgumentException, and the new actor is then not
            ' stored.
            _items.Add(added.GetId(), added)
            Return added
        End Function

        ''' <summary>
        ''' Adds a new actor geometry with the given numeric ID to the Collection
        ''' </summary>
        ''' <param name="id">The numeric ID of the Actor.</param>
        ''' <param name="geometryItemKey">The key of the referenced geometry item.</param>
        ''' <returns>The newly created/added <see cref="Actor3D"/> instance.</returns>
        Friend Function Add(id As Int32, geometryItemKey As ReferenceGeometryItemKey) As Actor3D
            ' Same reference precondition as the public key overload, checked before construction.
            If Not _parent.GetItemReferences().ReferencesItem(geometryItemKey) Then Throw New ArgumentException("Actor geometry cannot be added to a collection whose parent is not marked as referencing it.", NameOf(geometryItemKey))
            Dim added As New Actor3D(Me, geometryItemKey)
            ' The id must be set before insertion, because the dictionary key is read from GetId.
            ' Inserting first would file the actor under the id it had before SetId.
            added.SetId(id)
            ' A taken id makes Dictionary.Add throw ArgumentException, so the actor is not stored.
            _items.Add(added.GetId(), added)
            Return added
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance from an existing set of vertex and triangle buffers.
        ''' </summary>
        ''' <param name="vertices">An array storing the x/y/z vertices of the triangles to be contained in the actor. The order of the values is x/y/z/x/y/z etc.</param>
        ''' <param name="triangles">An array storing triangle edge definitions by their vertex indexes. The three values in the array are always interpreted as a triangle, so there is always the succession i/j/k/i/j/k etc.</param>
        ''' <param name="verticesHaveNormals">Whether the vertices array also contains normals for all vertices per convention: x/y/z/nx/ny/nz. This applies <em>only</em> to <paramref name="vertices"/>.</param>
        ''' <returns>The created <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance.</returns>
        ''' <remarks>It is crucial for the values inside the triangles buffer to indeed index their corresponding position in the vertices buffer.
        ''' It is assumed but not checked that the values in the triangles array are contained within the index range 0 and vertices.Length/3 respectively
        ''' vertices.Length/6 when the vertices contain normals.</remarks>
        Public Function Add(vertices As Double(), triangles As Int32(), verticesHaveNormals As Boolean) As Actor3D
            ' Integer division drops any remainder. For example, a triangles array of length 10
            ' gives 3 triangles, and the tenth value is not counted.
            Dim triangleCount As Int32 = triangles.Length \ 3, vertexCount As Int32
            ' The vertex stride is 3 doubles without normals and 6 with them. For example, 18
            ' doubles give 6 vertices without normals, or 3 vertices with normals.
            If Not verticesHaveNormals Then vertexCount = vertices.Length \ 3 Else vertexCount = vertices.Length \ 6
            ' Here the counts always describe the whole arrays. The overload below takes them
            ' explicitly, so it also accepts counts that differ from the array lengths.
            Return Add(vertices, triangles, vertexCount, triangleCount, verticesHaveNormals)
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance from an existing set of vertex and triangle buffers.
        ''' </summary>
        ''' <param name="vertices">A vertex buffer storing the x/y/z vertices of the triangles to be contained in the actor. The order of the values is x/y/z/x/y/z etc.</param>
        ''' <param name="triangles">A triangle buffer storing triangle edge definitions by their vertex indexes. The three values in the array are always interpreted as a triangle, so there is always the succession i/j/k/i/j/k etc.</param>
        ''' <param name="vertexCount">The total amount of vertices contained in <paramref name="vertices"/>.</param>
        ''' <param name="triangleCount">The total amount of triangles contained in <paramref name="triangles"/>.</param>
        ''' <param name="verticesHaveNormals">Whether the vertices array also contains normals for all vertices per convention: x/y/z/nx/ny/nz. This applies <em>only</em> to <paramref name="vertices"/>.</param>
        ''' <returns>The created <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance.</returns>
        ''' <remarks>It is crucial for the values inside the triangles buffer to indeed index their corresponding position in the vertices buffer.
        ''' It is assumed but not checked that the values in the triangles array are contained within the index range 0 and vertices.Length/3 respectively
        ''' vertices.Length/6 when the vertices contain normals.</remarks>
        Public Function Add(vertices As Double(), triangles As Int32(), vertexCount As Int32, triangleCount As Int32, verticesHaveNormals As Boolean) As Actor3D
            ' Unlike the key-based overloads, no parent reference check is made here. The actor is
            ' built only from the given buffers and counts.
            Dim added As New Actor3D(Me, vertices, triangles, vertexCount, triangleCount, verticesHaveNormals)
            ' Stored under the id reported by the new actor. A duplicate id makes Dictionary.Add
            ' throw ArgumentException.
            _items.Add(added.GetId(), added)
            Return added
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance from an existing set of vertex and triangle buffers.
        ''' </summary>
        ''' <param name="vertices">A vertex buffer storing the x/y/z vertices of the triangles to be contained in the actor. The order of the values is x/y/z/x/y/z etc.</param>
        ''' <param name="triangles">A triangle buffer storing triangle edge definitions by their vertex indexes. The three values in the array are always interpreted as a triangle, so there is always the succession i/j/k/i/j/k etc.</param>
        ''' <param name="vertexCount">The total amount of vertices contained in <paramref name="vertices"/>.</param>
        ''' <param name="triangleCount">The total amount of triangles contained in <paramref name="triangles"/>.</param>
        ''' <param name="verticesHaveNormals">Whether the vertices array also contains normals for all vertices per convention: x/y/z/nx/ny/nz. This applies <em>only</em> to <paramref name="vertices"/>.</param>
        ''' <returns>The created <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance.</returns>
        ''' <remarks>It is crucial for the values inside the triangles buffer to indeed index their corresponding position in the vertices buffer.
        ''' It is assumed but not checked that the values in the triangles array are contained within the index range 0 and vertices.Length/3 respectively
        ''' vertices.Length/6 when the vertices contain normals.</remarks>
        Public Function Add(vertices As Double(), triangles As Int32(), vertexCount As Int32, triangleCount As Int32, verticesHaveNormals As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Int64) As Actor3D
            ' The bounding box and hash code are passed on exactly as given and are not computed
            ' or compared here.
            Dim added As New Actor3D(Me, vertices, triangles, vertexCount, triangleCount, verticesHaveNormals, aabb, hashcode)
            _items.Add(added.GetId(), added)
            Return added
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance from an existing set of vertex and triangle buffers.
        ''' </summary>
        ''' <param name="vertices">A vertex buffer storing the x/y/z vertices of the triangles to be contained in the actor. The order of the values is x/y/z/x/y/z etc.</param>
        ''' <param name="triangles">A triangle buffer storing triangle edge definitions by their vertex indexes. The three values in the array are always interpreted as a triangle, so there is always the succession i/j/k/i/j/k etc.</param>
        ''' <param name="faces">A buffer of face definitions by their number of coordinates and starting positions.</param>
        ''' <param name="vertexCount">The total amount of vertices contained in <paramref name="vertices"/>.</param>
        ''' <param name="triangleCount">The total amount of triangles contained in <paramref name="triangles"/>.</param>
        ''' <param name="faceCount">The total amount of faces contained in <paramref name="faces"/>.</param>
        ''' <param name="verticesHaveNormals">Whether the vertices array also contains normals for all vertices per convention: x/y/z/nx/ny/nz. This applies <em>only</em> to <paramref name="vertices"/>.</param>
        ''' <returns>The created <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance.</returns>
        ''' <remarks>It is crucial for the values inside the triangles buffer to indeed index their corresponding position in the vertices buffer.
        ''' It is assumed but not checked that the values in the triangles array are contained within the index range 0 and vertices.Length/3 respectively
        ''' vertices.Length/6 when the vertices contain normals.</remarks>
        Public Function Add(vertices As Double(), triangles As Int32(), faces As Int32(), vertexCount As Int32, triangleCount As Int32, faceCount As Int32, verticesHaveNormals As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Int64) As Actor3D
            ' Faces and their count go to the actor alongside the triangle data. Nothing here
            ' checks them against the other buffers.
            Dim added As New Actor3D(Me, vertices, triangles, faces, vertexCount, triangleCount, faceCount, verticesHaveNormals, aabb, hashcode)
            _items.Add(added.GetId(), added)
            Return added
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance from an existing set of vertex and triangle buffers.
        ''' </summary>
        ''' <param name="vertices">A vertex buffer storing the x/y/z vertices of the triangles to be contained in the actor. The order of the values is x/y/z/x/y/z etc.</param>
        ''' <param name="triangles">A triangle buffer storing triangle edge definitions by their vertex indexes. The three values in the array are always interpreted as a triangle, so there is always the succession i/j/k/i/j/k etc.</param>
        ''' <param name="faces">A buffer of face definitions by their number of coordinates and starting positions in <paramref name="faceVertices"/>.</param>
        ''' <param name="faceVertices">An array storing the x/y/z vertices of the <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> faces to be contained in the actor. The order of the vertices is x/y/z/x/y/z etc.</param>
        ''' <param name="vertexCount">The total amount of vertices contained in <paramref name="vertices"/>.</param>
        ''' <param name="triangleCount">The total amount of triangles contained in <paramref name="triangles"/>.</param>
        ''' <param name="faceCount">The total amount of faces contained in <paramref name="faces"/>.</param>
        ''' <param name="faceVerticesCount">The total amount of vertices contained in <paramref name="faceVertices"/>.</param>
        ''' <param name="verticesHaveNormals">Whether the vertices array also contains normals for all vertices per convention: x/y/z/nx/ny/nz. This applies <em>only</em> to <paramref name="vertices"/>.</param>
        ''' <returns>The created <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance.</returns>
        ''' <remarks>It is crucial for the values inside the triangles buffer to indeed index their corresponding position in the vertices buffer.
        ''' It is assumed but not checked that the values in the triangles array are contained within the index range 0 and vertices.Length/3 respectively
        ''' vertices.Length/6 when the vertices contain normals.</remarks>
        Public Function Add(vertices As Double(), triangles As Int32(), faces As Int32(), faceVertices As Double(), vertexCount As Int32, triangleCount As Int32, faceCount As Int32, faceVerticesCount As Int32, verticesHaveNormals As Boolean, aabb As AxisAlignedBoundingBox, hashcode As Int64) As Actor3D
            ' The face vertices are a separate buffer with their own count. The normals flag
            ' applies only to the main vertices buffer.
            Dim added As New Actor3D(Me, vertices, triangles, faces, faceVertices, vertexCount, triangleCount, faceCount, faceVerticesCount, verticesHaveNormals, aabb, hashcode)
            _items.Add(added.GetId(), added)
            Return added
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance from an existing set of triangles (without normals).
        ''' </summary>
        ''' <param name="triangles">The <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D"/> objects to be contained in the new actor. 
        ''' Note: Triangle object sequences are not validated, instead, they are parsed exhaustively in an enumerator fashion.</param>
        ''' <param name="count">The total amount of triangles to consume from <paramref name="triangles"/>.</param>
        ''' <returns>The created <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance.</returns>
        Public Function Add(triangles As IEnumerable(Of Triangle3D), count As Int32) As Actor3D
            ' Passes -1 as the id. According to the documented id parameter, only values other
            ' than -1 ask for a specific id that must still be free.
            Return Add(-1, triangles, count)
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance from an existing set of triangles (with normals).
        ''' </summary>
        ''' <param name="triangles">The <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals"/> objects to be contained in the new actor. 
        ''' Note: Triangle object sequences are not validated, instead, they are parsed exhaustively in an enumerator fashion.</param>
        ''' <param name="triangleCount">The total amount of triangles to consume from <paramref name="triangles"/>.</param>
        ''' <returns>The created <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance.</returns>
        Public Function Add(triangles As IEnumerable(Of Triangle3DWithNormals), triangleCount As Int32) As Actor3D
            ' Passes -1 as the id, as in the overload without normals.
            Return Add(-1, triangles, triangleCount)
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance from an existing set of triangles (without normals).
        ''' </summary>
        ''' <param name="id">Optional. The numeric ID of the Actor. This is a rarely (if ever) used feature. If you need the actor to be predictably identifiable,
        ''' set its <see cref="Actor3D.ExternalCorrelationIndex"/> instead. If you specify any value other than -1 for this parameter, and if the ID has already been taken, an exception will be thrown.</param>
        ''' <param name="triangles">The <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D"/> objects to be contained in the new actor. 
        ''' Note: Triangle object sequences are not validated, instead, they are parsed exhaustively in an enumerator fashion.</param>
        ''' <param name="count">The total amount of triangles to consume from <paramref name="triangles"/>.</param>
        ''' <returns>The created <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance.</returns>
        Friend Function Add(id As Int32, triangles As IEnumerable(Of Triangle3D), count As Int32) As Actor3D
            ' The id is handed to the Actor3D constructor, and the entry is keyed by GetId
            ' afterwards. If that id is already taken, Dictionary.Add throws ArgumentException.
            Dim added As New Actor3D(id, Me, triangles, count)
            _items.Add(added.GetId(), added)
            Return added
        End Function

        ''' <summary>
        ''' Adds a new <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance from an existing set of triangles (with normals).
        ''' </summary>
        ''' <param name="id">Optional. The numeric ID of the Actor. This is a rarely (if ever) used feature. If you need the actor to be predictably identifiable,
        ''' set its <see cref="Actor3D.ExternalCorrelationIndex"/> instead. If you specify any value other than -1 for this parameter, and if the ID has already been taken, an exception will be thrown.</param>
        ''' <param name="triangles">The <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals"/> objects to be contained in the new actor. 
        ''' Note: Triangle object sequences are not validated, instead, they are parsed exhaustively in an enumerator fashion.</param>
        ''' <param name="triangleCount">The total amount of triangles to consume from <paramref name="triangles"/>.</param>
        ''' <returns>The created <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> instance.</returns>
        Friend Function Add(id As Int32, triangles As IEnumerable(Of Triangle3DWithNormals), triangleCount As Int32) As Actor3D
            ' Same id handling as the overload without normals. A taken id makes Dictionary.Add
            ' throw.
            Dim added As New Actor3D(id, Me, triangles, triangleCount)
            _items.Add(added.GetId(), added)
            Return added
        End Function

        ''' <summary>
        ''' Returns the collection item indexed at <paramref name="key"/> if any; Otherwise, Nothing.
        ''' </summary>
        ''' <param name="key">The <see cref="ActorKey"/> key of the actor to return.</param>
        ''' <returns>The <see cref="Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Actor3D"/> item or Nothing if <paramref name="key"/> is not a key in the collection.</returns>
        Default Public ReadOnly Property Item(key As ActorKey) As Actor3D
            Get
                Dim found As Actor3D = Nothing
                Dim hit As Boolean
                ' Looks up by key.Value. A miss leaves found as Nothing rather than throwing
                ' KeyNotFoundException, as the dictionary indexer would.
                hit = _items.TryGetValue(key.Value, found)
                ' Absent keys yield Nothing, so callers must test the result before using it.
                If Not hit Then Return Nothing
                Return found
            End Get
        End Property

        ''' <summary>
        ''' Returns the number of actors contained in this collection.
        ''' </summary>
        ''' <returns>The number of actors contained in this collection.</returns>
        Public ReadOnly Property Count As Int32
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns whether the given <see cref="ActorKey"/> is part of this collection.
        ''' </summary>
        ''' <param name="key">The <see cref="ActorKey"/> key to look for.</param>
        ''' <returns>Whether <paramref name="key"/> is contained.</returns>
        Public ReadOnly Property Contains(key As ActorKey) As Boolean
            Get
                ' Checks the same integer key that the indexer and TryGetActor look up.
                Return _items.ContainsKey(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Gets the actor identified by key, if it exists in the collection; Otherwise, returns <c>false</c>.
        ''' </summary>
        ''' <param name="key">The <see cref="ActorKey"/> key of the value to get.</param>
        ''' <param name="actor">When this method returns, contains the <see cref="Actor3D"/> associated with the specified key, if the key is found; Otherwise, the value of is Nothing (C#, C++: <c>null</c>). This parameter is passed uninitialized.</param>
        ''' <returns>true if the actor contains an <see cref="Actor3D"/> instance with the specified key; otherwise, false.</returns>
        Public Function TryGetActor(key As ActorKey, ByRef actor As Actor3D) As Boolean
            ' On a miss, TryGetValue sets actor to Nothing and returns false.
            Dim result As Boolean = _items.TryGetValue(key.Value, actor)
            Return result
        End Function

        ''' <summary>
        ''' Removes an actor from this collection, given an instance reference, and marks it for deletion.
        ''' </summary>
        ''' <param name="item">The <see cref="Actor3D"/> instance to remove.</param>
        ''' <returns>True on success or false when the specified item is not part of this collection and was thus not removed.</returns>
        ''' <exception cref="System.InvalidOperationException">Thrown when the item to be removed still has associated table rows (its <see cref="Actor3D.IsReferencedByRows"/> property returns <c>true</c>).</exception>
        Public Function Remove(item As Actor3D) As Boolean
            ' The row check runs before anything is removed, so a referenced actor stays in the
            ' collection and is not marked. It throws even if the item belongs to another
            ' collection.
            If item.IsReferencedByRows Then Throw New InvalidOperationException("The item to be removed is still referenced by row identifiers in dependent tables. To decouple the actor from these rows, please call Actor3D.Purge() or explicitly eliminate the dependency.")
            ' Removal is by item.Key.Value, so an actor is found only if its key value matches the
            ' id it was stored under.
            Dim rHit As Boolean = _items.Remove(item.Key.Value)
            ' Items not held here are reported as false and are left unmarked.
            If Not rHit Then Return False
            ' An actor is marked only after it has actually left this collection.
            item.MarkForDeletion()
            Return True
        End Function

        ''' <summary>
        ''' Removes every <see cref="Actor3D"/> of this collection that is not referenced by any rows.
        ''' </summary>
        ''' <returns>The number of eliminated actors.</returns>
        Public Function Purge() As Int32
            'Collect all actors that are not conatained in any row
            Dim for_removal As New List(Of Actor3D)

            ' Candidates are collected first and removed in a second pass. Removing entries from a
            ' Dictionary while enumerating it would make the enumerator throw
            ' InvalidOperationException.
            For Each current As KeyValuePair(Of Int32, Actor3D) In _items
                Dim actor As Actor3D = current.Value
                ' Actors still referenced by rows are kept. Passing them to Remove would throw.
                If actor.IsReferencedByRows Then Continue For
                for_removal.Add(actor)
            Next

            Dim ri As Int32
            For Each current As Actor3D In for_removal
                ' Remove checks IsReferencedByRows again and may return false. Only actual
                ' removals are counted.
                If Not Remove(current) Then Continue For
                ri += 1
            Next

            ' Returns 0 when the collection is empty or when every actor is still referenced.
            Return ri
        End Function

        ''' <summary>
        ''' Returns an enumerator that iterates through all actors contained in this actor collection.
        ''' </summary>
        ''' <returns>An enumerator</returns>
        Public Function GetEnumerator() As IEnumerator(Of Actor3D) Implements IEnumerable(Of Actor3D).GetEnumerator
            ' Enumerates the dictionary values in no guaranteed order. Adding or removing actors
            ' while enumerating makes the enumerator throw InvalidOperationException.
            Return _items.Values.GetEnumerator()
        End Function

        ''' <summary>
        ''' Returns an enumerator that iterates through all actors contained in this actor collection.
        ''' </summary>
        ''' <returns>An enumerator</returns>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            ' The non-generic enumerator delegates to the generic one, so both yield the same
            ' actors.
            Return Me.GetEnumerator()
        End Function

        ''' <summary>
        ''' Gets whether this instance has already been disposed.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Throws <see cref="ObjectDisposedException"/> if this object has already been disposed.
        ''' </summary>
        Private Sub ThrowIfDisposed()
            ' The exception names the full runtime type name of this collection.
            If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub

        Friend Sub Release()
            ' Returns early once the disposed flag is set.
            If _disposed Then Return
            ' Dropping both references releases the parent and the actors from this collection.
            ' After this, members that read _parent or _items can no longer work.
            _parent = Nothing
            _items = Nothing
            _disposed = True
        End Sub
    End Class
End Namespace
