' Holds a cube's reference geometries in a dictionary keyed by each geometry's own KeyValue, and
' reads and writes them as binary stream sections. Loading walks a counted list of sections: each
' 3D or 2D section builds one geometry, then its items, nodes and actors in stream order. Loading
' runs in one of two modes. If the caller passes an actor key map, every geometry, item and actor
' gets a fresh key and the old-to-new pairs are recorded. Otherwise the stored keys are kept.
' Saving writes every 3D geometry in the newest 3D section layout and every 2D geometry in the
' single 2D layout, optionally filtered by models, and Destruct disposes all geometries and
' detaches the collection from its cube.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace ReferenceGeometry
''' <summary>
''' A geometry is stored under the KeyValue it reports, so Add and both readers insert with
''' Dictionary.Add, and a repeated key raises ArgumentException instead of replacing an entry.
''' </summary>
Public NotInheritable Class ReferenceGeometryCollection
    Implements IEnumerable(Of ReferenceGeometryBase)

#Region "Constructors"
    ''' <summary>
    ''' Every other constructor chains here, so the dictionary exists before any reading starts.
    ''' </summary>
    Friend Sub New(ByVal parent As Cube)
        Me._parent = parent
        Me._collection = New Dictionary(Of Integer, ReferenceGeometryBase)
    End Sub

    ''' <summary>
    ''' No key maps are passed, so stored keys are kept and the returned key map, which would be
    ''' empty, is dropped. Keys of actors removed because their geometry items failed validation are
    ''' added to invalidActors.
    ''' </summary>
    Friend Sub New(ByVal parent As Cube, ByVal reader As StreamSectionReader, ByVal invalidActors As HashSet(Of Integer))
        Me.New(parent)

        Me.ReadBinary(reader, Nothing, Nothing, invalidActors)

    End Sub

    ''' <summary>Reads the reference geometry of a cube stream of the current layout (no invalid actors to drop).</summary>
    Friend Sub New(ByVal parent As Cube, ByVal reader As StreamSectionReader, ByVal streamVersion As String)
        ' The fresh set receives the keys of any actors pruned during the read, but no caller can
        ' see them afterwards.
        Me.New(parent, reader, New HashSet(Of Integer))
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' This is the cube given at construction. Destruct sets it to Nothing.
    ''' </summary>
    Public ReadOnly Property Cube() As Cube
        Get
            Return Me._parent
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return Me._collection.Count
        End Get
    End Property
#End Region

#Region "Indexer"
    ''' <summary>
    ''' Uses the Dictionary indexer, so a key that is not present raises KeyNotFoundException. Check
    ''' with Contains first when absence is possible.
    ''' </summary>
    Public ReadOnly Property Item(ByVal keyValue As Integer) As ReferenceGeometryBase
        Get
            Return Me._collection(keyValue)
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as the integer overload, using the key's Value.
    ''' </summary>
    Public ReadOnly Property Item(ByVal key As ReferenceGeometryKey) As ReferenceGeometryBase
        Get
            Return Me._collection(key.Value)
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Declared as a read-only parameterized property, yet called like a method:
    ''' Contains(keyValue).
    ''' </summary>
    Public ReadOnly Property Contains(ByVal keyValue As Integer) As Boolean
        Get
            Return Me._collection.ContainsKey(keyValue)
        End Get
    End Property

    Public ReadOnly Property Contains(ByVal key As ReferenceGeometryKey) As Boolean
        Get
            Return Me._collection.ContainsKey(key.Value)
        End Get
    End Property

    ''' <summary>
    ''' Delegates with verticesHaveNormals = False. That flag only affects 3D geometries.
    ''' </summary>
    Public Function Add(ByVal type As ReferenceGeometryType, ByVal lengthUnit As LengthUnit) As ReferenceGeometryBase
        Return Me.Add(type, lengthUnit, False)
    End Function
    ''' <summary>
    ''' Builds a geometry of the requested type, which receives this collection as its owner and
    ''' brings its own KeyValue. It is then registered under that key. Any type other than
    ''' Geometry3D or Geometry2D leaves the collection unchanged and returns Nothing.
    ''' </summary>
    Public Function Add(ByVal type As ReferenceGeometryType, ByVal lengthUnit As LengthUnit, ByVal verticesHaveNormals As Boolean) As ReferenceGeometryBase
        Dim result As ReferenceGeometryBase
        Dim referenceGeometry As ReferenceGeometryBase = Nothing
        Dim geometryType As ReferenceGeometryType = type

        If geometryType = ReferenceGeometryType.Geometry3D Then
            referenceGeometry = New ReferenceGeometry3D(Me, lengthUnit, verticesHaveNormals)

        ElseIf geometryType = ReferenceGeometryType.Geometry2D Then
            ' The 2D constructor takes no normals flag, so verticesHaveNormals is ignored for this
            ' type.
            referenceGeometry = New ReferenceGeometry2D(Me, lengthUnit)

        End If

        If referenceGeometry IsNot Nothing Then
            ' The dictionary key is taken from the new geometry, so a KeyValue already present
            ' raises ArgumentException and nothing is returned.
            Me._collection.Add(referenceGeometry.KeyValue, referenceGeometry)
            result = referenceGeometry
        Else
            result = Nothing
        End If

        Return result

    End Function

    ''' <summary>
    ''' Only removes the dictionary entry and returns False for an unknown key. The geometry is not
    ''' disposed here.
    ''' </summary>
    Friend Function Remove(ByVal keyValue As Integer) As Boolean
        Return Me._collection.Remove(keyValue)
    End Function

    ''' <summary>
    ''' Yields the dictionary's values in its own order. Adding or removing geometries while
    ''' enumerating makes the Dictionary enumerator throw.
    ''' </summary>
    Public Function GetEnumerator() As Global.System.Collections.Generic.IEnumerator(Of ReferenceGeometryBase) Implements Global.System.Collections.Generic.IEnumerable(Of ReferenceGeometryBase).GetEnumerator
        Return CType(Me._collection.Values.GetEnumerator, Global.System.Collections.Generic.IEnumerator(Of ReferenceGeometryBase))
    End Function
#End Region

#Region "Serialization"
    ''' <summary>
    ''' Passing a non-Nothing actor3DKeyMap switches the read into remapping mode. In that mode
    ''' actor2DKeyMap must also be supplied if the stream holds 2D actors, and invalidActors must be
    ''' non-Nothing whenever a 3D section contains an invalid item. The result maps stored geometry
    ''' keys to newly assigned ones.
    ''' </summary>
    Friend Function DeserializeBinary(ByVal reader As StreamSectionReader, ByVal actor3DKeyMap As Dictionary(Of Integer, Integer), ByVal actor2DKeyMap As Dictionary(Of Integer, Integer), ByVal invalidActors As HashSet(Of Integer)) As Dictionary(Of Integer, Integer)
        Return Me.ReadBinary(reader, actor3DKeyMap, actor2DKeyMap, invalidActors)
    End Function

    ''' <summary>
    ''' Stream layout: one Int32 section count, then for each section a type byte and a body whose
    ''' layout depends on that byte. Geometry, item and actor key maps are filled only in remapping
    ''' mode.
    ''' </summary>
    Private Function ReadBinary(ByVal reader As StreamSectionReader, ByVal actor3DKeyMap As Dictionary(Of Integer, Integer), ByVal actor2DKeyMap As Dictionary(Of Integer, Integer), ByVal invalidActors As HashSet(Of Integer)) As Dictionary(Of Integer, Integer)
        Dim keyMap As Dictionary(Of Integer, Integer)
        Dim createNewKeys As Boolean
        Dim sectionType As Cube.SectionType
        Dim geometry3D As ReferenceGeometry3D
        Dim geometry2D As ReferenceGeometry2D
        Dim oldKey As Integer
        Dim unitName As DimensionalUnitName
        Dim verticesHaveNormals As Boolean
        Dim hasInvalidItems As Boolean
        Dim itemCount As Integer
        Dim itemKey As Integer
        Dim itemKeyMap As Dictionary(Of Integer, Integer) = Nothing
        Dim item2DKeyMap As Dictionary(Of Integer, Integer) = Nothing
        Dim compressedItem As CompressedGeometry3DItem
        Dim storageItem As Geometry3DItemBase
        Dim convertItem As Boolean = False
        Dim maxIndexCount As Integer = 0
        Dim maxVertexCount As Integer = 0
        Dim geometryItemKey As Geometry3DItemKey
        Dim triangles As Triangle3DCollection
        Dim trianglesWithNormals As Triangle3DWithNormalsCollection
        Dim nodeCount As Integer
        Dim node3D As Geometry3DNodeBase
        Dim node2D As Geometry2DNodeBase
        Dim actorCount As Integer
        Dim actorKey As Integer
        Dim actor3DInstance As Actor3D
        Dim actor2DInstance As Actor2D
        Dim matrix As Double()
        Dim vertexCount As Integer
        Dim vertexStart As Long
        Dim indexCount As Integer
        Dim indexStart As Long
        Dim firstIndex As Integer
        Dim triangleCount As Integer
        Dim actorIndexStart As Long
        Dim nextActorPosition As Long
        Dim index1 As Integer
        Dim index2 As Integer
        Dim index3 As Integer
        Dim vertexA As Vertex3D
        Dim vertexB As Vertex3D
        Dim vertexC As Vertex3D
        Dim normalVertexA As Vertex3DWithNormal
        Dim normalVertexB As Vertex3DWithNormal
        Dim normalVertexC As Vertex3DWithNormal
        Dim triangle As Triangle3D
        Dim triangleList As List(Of Triangle3D)
        Dim triangleWithNormals As Triangle3DWithNormals
        Dim triangleWithNormalsList As List(Of Triangle3DWithNormals)
        Dim item2D As Geometry2DItemBase = Nothing
        Dim item2DKey As Geometry2DItemKey
        Dim faceVertices As Double()
        Dim faceIndices As Long()
        Dim emptyActors As List(Of Actor3D)
        Dim nameCount As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' Remapping is decided by actor3DKeyMap alone. actor2DKeyMap is expected to be set or
        ' unset together with it.
        createNewKeys = actor3DKeyMap IsNot Nothing
        ' Filled only when remapping, so the non-remapping read returns an empty dictionary.
        keyMap = New Dictionary(Of Integer, Integer)

        ' The For bound is evaluated once, so the section count is read exactly once. A count of
        ' zero or less reads no sections.
        For i = 1 To reader.ReadInt32()
            ' The byte is cast without a range check. Values not handled below fall through to
            ' Case Else.
            sectionType = CType(reader.ReadByte(), Cube.SectionType)

            Select Case sectionType
                ' Layouts 2 to 6 share one item format. The section type is passed on to each
                ' item's ReadBinary so the item can parse its own version's body.
                Case Cube.SectionType.ReferenceGeometry3DVersion2, Cube.SectionType.ReferenceGeometry3DVersion3, Cube.SectionType.ReferenceGeometry3DVersion4, Cube.SectionType.ReferenceGeometry3DVersion5, Cube.SectionType.ReferenceGeometry3DVersion6
                    ' Reset per section so that invalid items in one geometry never trigger actor
                    ' pruning in another.
                    hasInvalidItems = False
                    ' The section header is a comment block, then key, unit and normals flag, in
                    ' this order. SerializeBinary writes key, unit and flag in the same order.
                    reader.SkipCommentBlock()
                    oldKey = reader.ReadInt32()
                    unitName = CType(reader.ReadInt32(), DimensionalUnitName)
                    verticesHaveNormals = reader.ReadBoolean()

                    ' When remapping, the geometry gets a fresh key and the stored key is recorded
                    ' so the caller can translate references to it. Otherwise the stored key is
                    ' passed into the constructor.
                    If createNewKeys Then
                        geometry3D = New ReferenceGeometry3D(Me, New LengthUnit(unitName), verticesHaveNormals)
                        keyMap.Add(oldKey, geometry3D.KeyValue)
                    Else
                        geometry3D = New ReferenceGeometry3D(Me, New LengthUnit(unitName), verticesHaveNormals, oldKey)
                    End If

                    ' The geometry is registered before its items are read, so a duplicate stored
                    ' key fails before any item data is consumed.
                    Me._collection.Add(geometry3D.KeyValue, geometry3D)

                    itemCount = reader.ReadInt32()
                    If createNewKeys Then
                        ' Item keys are mapped per geometry. A fresh map keeps a stored key from
                        ' matching an item of a previous section. Without remapping the map stays
                        ' Nothing and is passed to DoReadNodes as such.
                        itemKeyMap = New Dictionary(Of Integer, Integer)()
                    End If

                    For j = 1 To itemCount
                        ' Each item is preceded by its stored key as an Int32.
                        itemKey = reader.ReadInt32()
                        compressedItem = New CompressedGeometry3DItem()
                        compressedItem.ReadBinary(reader, sectionType)
                        ' An invalid item is still added to the geometry. It only marks the
                        ' section, so that empty actors can be pruned after all actors have been
                        ' read.
                        If Not compressedItem.IsValid() Then
                            hasInvalidItems = True
                        End If

                        If compressedItem.TriangleCount * 3 > maxIndexCount Then
                            maxIndexCount = compressedItem.TriangleCount * 3
                        End If
                        If compressedItem.VertexCount > maxVertexCount Then
                            maxVertexCount = compressedItem.VertexCount
                        End If

                        ' Triangles are loaded from the compressed form whether the item is kept
                        ' as it is or converted into another storage below.
                        compressedItem.LoadTriangles()

                        storageItem = Nothing
                        ' The cube's resolved storage setting picks the in-memory form. Compressed
                        ' keeps the read item itself. Native and Array create empty storage that
                        ' is then filled from the decompressed triangles.
                        Select Case Me._parent.ReferenceGeometryStorageTypeResolved
                            Case GeometryStorageType.Compressed
                                storageItem = compressedItem
                                convertItem = False
                            Case GeometryStorageType.Native
                                storageItem = New NativeGeometry3DItem()
                                convertItem = True
                            Case GeometryStorageType.Array
                                ' Array storage is built around the geometry's item collection
                                ' rather than standing alone.
                                storageItem = New ArrayGeometry3DItem(geometry3D.GeometryItems)
                                convertItem = True
                        End Select

                        If createNewKeys Then
                            ' In remapping mode -1 is passed instead of the stored key, and the
                            ' key returned by the item collection is recorded against the stored
                            ' one for later actor and node lookups.
                            geometryItemKey = New Geometry3DItemKey(geometry3D.GeometryItems.Add(storageItem, -1).Value)
                            itemKeyMap.Add(itemKey, geometryItemKey.Value)
                        Else
                            ' Without remapping, the stored item key is handed to the item
                            ' collection.
                            geometryItemKey = New Geometry3DItemKey(geometry3D.GeometryItems.Add(storageItem, itemKey).Value)
                        End If

                        ' Converted storage receives decompressed triangles of the kind matching
                        ' the geometry's normals flag. A kept compressed item is only finished
                        ' with Complete.
                        If convertItem Then
                            If verticesHaveNormals Then
                                trianglesWithNormals = compressedItem.GetDecompressedTrianglesWithNormals()
                                DirectCast(storageItem, Geometry.ITriangleStorage).SetTriangles(trianglesWithNormals, trianglesWithNormals.Count)
                            Else
                                triangles = compressedItem.GetDecompressedTriangles()
                                DirectCast(storageItem, Geometry.ITriangleStorage).SetTriangles(triangles, triangles.Count)
                            End If
                        Else
                            DirectCast(storageItem, Geometry.ITriangleStorage).Complete()
                        End If
                    Next

                    ' Only layouts 5 and 6 carry a node list. Layouts 2 to 4 go straight from
                    ' items to actors.
                    If sectionType = Cube.SectionType.ReferenceGeometry3DVersion5 OrElse sectionType = Cube.SectionType.ReferenceGeometry3DVersion6 Then
                        nodeCount = reader.ReadInt32()
                        For j = 1 To nodeCount
                            ' Nodes are read one after another from the stream. itemKeyMap is
                            ' Nothing unless remapping, and is passed so nodes can translate
                            ' stored item keys.
                            node3D = geometry3D.Nodes.DoReadNodes(reader, createNewKeys, Me.Cube, itemKeyMap)
                        Next

                        ' This second pass starts only after all nodeCount nodes are in
                        ' geometry3D.Nodes. Branch nodes therefore resolve their paired content
                        ' against the complete node list of this geometry.
                        For Each node3D In geometry3D.Nodes
                            If TypeOf node3D Is Geometry3DBranchNode Then
                                DirectCast(node3D, Geometry3DBranchNode).SetPaired3DContent(createNewKeys, Me.Cube)
                            End If
                        Next
                    End If

                    ' Actor bodies differ by layout. Layouts 5 and 6 delegate the whole body to
                    ' the actor collection, while layouts 2 to 4 are parsed inline below.
                    actorCount = reader.ReadInt32()
                    For j = 1 To actorCount
                        actorKey = reader.ReadInt32()

                        If sectionType = Cube.SectionType.ReferenceGeometry3DVersion5 OrElse sectionType = Cube.SectionType.ReferenceGeometry3DVersion6 Then
                            If createNewKeys Then
                                ' As with items, -1 is passed when remapping, and the returned
                                ' actor key is recorded against the stored one in the caller's
                                ' map.
                                actor3DInstance = geometry3D.Actors.CreateActorFromStream(-1, reader, createNewKeys, Me.Cube)
                                actor3DKeyMap.Add(actorKey, actor3DInstance.KeyValue)
                            Else
                                actor3DInstance = geometry3D.Actors.CreateActorFromStream(actorKey, reader, createNewKeys, Me.Cube)
                            End If
                        Else
                            ' Layouts 2 to 4 store, for each actor, an item key, a Boolean matrix
                            ' flag and, if the flag is True, 16 Doubles forming a 4x4
                            ' transformation.
                            itemKey = reader.ReadInt32()

                            ' An item key of 0 means the actor has no geometry item. If its matrix
                            ' flag is False, no actor is created and the stored actor key never
                            ' enters actor3DKeyMap.
                            If itemKey = 0 Then
                                If reader.ReadBoolean() Then
                                    matrix = New Double(15) {}
                                    For k = 0 To 15
                                        matrix(k) = reader.ReadDouble()
                                    Next

                                    If createNewKeys Then
                                        actor3DInstance = geometry3D.Actors.Add(matrix)
                                        actor3DKeyMap.Add(actorKey, actor3DInstance.KeyValue)
                                    Else
                                        actor3DInstance = geometry3D.Actors.CreateActorFromTransformation(actorKey, matrix)
                                    End If
                                End If
                            Else
                                If createNewKeys Then
                                    ' The stored item key is translated through this section's
                                    ' map. A key that no item in this section carried raises
                                    ' KeyNotFoundException.
                                    itemKey = itemKeyMap(itemKey)
                                End If

                                geometryItemKey = New Geometry3DItemKey(itemKey)

                                If createNewKeys Then
                                    actor3DInstance = geometry3D.Actors.Add(geometryItemKey)
                                    actor3DKeyMap.Add(actorKey, actor3DInstance.KeyValue)
                                Else
                                    actor3DInstance = geometry3D.Actors.CreateActorFromGeometryItem(actorKey, geometryItemKey)
                                End If

                                ' For an item-bound actor the optional matrix follows its item key
                                ' and is applied after the actor exists.
                                If reader.ReadBoolean() Then
                                    matrix = New Double(15) {}
                                    For k = 0 To 15
                                        matrix(k) = reader.ReadDouble()
                                    Next
                                    actor3DInstance.SetTransformationMatrix(matrix)
                                End If
                            End If
                        End If
                    Next

                    ' Pruning runs only for sections with an invalid item. An actor counts as
                    ' empty when faceVertices holds no elements after GetFaceArrays.
                    If hasInvalidItems Then
                        faceVertices = New Double() {}
                        faceIndices = New Long() {}
                        ' Empty actors are gathered first and removed in a second loop, so the
                        ' actor collection is not changed while it is being enumerated.
                        emptyActors = New List(Of Actor3D)

                        For Each actor3DInstance In geometry3D.Actors
                            actor3DInstance.GetFaceArrays(faceVertices, faceIndices)
                            If faceVertices.Count() = 0 Then
                                emptyActors.Add(actor3DInstance)
                            End If
                        Next

                        For Each actor3DInstance In emptyActors
                            ' The key recorded is the actor's current KeyValue, which in remapping
                            ' mode is the newly assigned key, not the one stored in the stream.
                            invalidActors.Add(actor3DInstance.KeyValue)
                            geometry3D.Actors.Remove(actor3DInstance)
                        Next
                    End If

                ' Layout 1 is uncompressed. A float vertex block and an Int32 index block come
                ' first, then an actor table in which each actor names a range of the index block.
                ' Both blocks are skipped on the first pass and revisited by seeking for each
                ' triangle.
                Case Cube.SectionType.ReferenceGeometry3DVersion1
                    reader.SkipCommentBlock()
                    oldKey = reader.ReadInt32()
                    unitName = CType(reader.ReadInt32(), DimensionalUnitName)
                    verticesHaveNormals = reader.ReadBoolean()

                    If createNewKeys Then
                        geometry3D = New ReferenceGeometry3D(Me, New LengthUnit(unitName), verticesHaveNormals)
                        keyMap.Add(oldKey, geometry3D.KeyValue)
                    Else
                        geometry3D = New ReferenceGeometry3D(Me, New LengthUnit(unitName), verticesHaveNormals, oldKey)
                    End If

                    Me._collection.Add(geometry3D.KeyValue, geometry3D)

                    ' vertexCount counts Single values, not vertices, because the block is skipped
                    ' by vertexCount * 4 bytes. For example, 18 with normals is 3 vertices of 6
                    ' floats, or 72 bytes.
                    vertexCount = reader.ReadInt32()
                    vertexStart = reader.CurrentReadPosition
                    reader.SetCurrentReadPosition(vertexStart + vertexCount * 4)

                    ' indexCount is the number of Int32 entries, so the index block is indexCount
                    ' * 4 bytes long.
                    indexCount = reader.ReadInt32()
                    indexStart = reader.CurrentReadPosition
                    reader.SetCurrentReadPosition(indexStart + indexCount * 4)

                    actorCount = reader.ReadInt32()
                    For j = 1 To actorCount
                        actorKey = reader.ReadInt32()
                        ' firstIndex is a position in index entries, not in triangles. With
                        ' firstIndex 6 the actor's first index sits 24 bytes into the block, which
                        ' is its third triangle.
                        firstIndex = reader.ReadInt32()
                        triangleCount = reader.ReadInt32()
                        ' Rejects a range before any seek, so a corrupt table raises
                        ' InvalidDataException instead of reading outside the index block.
                        VerifyTriangleRange(firstIndex, triangleCount, indexCount)
                        actorIndexStart = indexStart + firstIndex * 4
                        ' The position after this actor's header is saved so that, after the
                        ' random reads below, reading can resume at the next actor.
                        nextActorPosition = reader.CurrentReadPosition

                        If verticesHaveNormals Then
                            triangleWithNormalsList = New List(Of Triangle3DWithNormals)(triangleCount)
                            For k = 0 To triangleCount - 1
                                ' Triangle k's three Int32 indices start 12 * k bytes after the
                                ' actor's first index.
                                reader.SetCurrentReadPosition(actorIndexStart + k * 3 * 4)
                                index1 = reader.ReadInt32()
                                index2 = reader.ReadInt32()
                                index3 = reader.ReadInt32()

                                ' With normals a vertex spans 6 Singles: position and normal.
                                ' Index 2 therefore starts 2 * 6 * 4 = 48 bytes into the vertex
                                ' block.
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index1, 6, vertexCount))
                                ' Visual Basic evaluates arguments from left to right, so the six
                                ' ReadSingle calls fill the constructor parameters in stream
                                ' order.
                                normalVertexA = New Vertex3DWithNormal(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index2, 6, vertexCount))
                                normalVertexB = New Vertex3DWithNormal(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index3, 6, vertexCount))
                                normalVertexC = New Vertex3DWithNormal(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())

                                triangleWithNormals = New Triangle3DWithNormals(normalVertexA, normalVertexB, normalVertexC)
                                triangleWithNormalsList.Add(triangleWithNormals)
                            Next

                            If createNewKeys Then
                                actor3DInstance = geometry3D.Actors.Add(triangleWithNormalsList, triangleWithNormalsList.Count)
                                actor3DKeyMap.Add(actorKey, actor3DInstance.KeyValue)
                            Else
                                ' Without remapping the actor keeps its stored key and the created
                                ' actor is not needed afterwards.
                                geometry3D.Actors.CreateActorFromTrianglesWithNormals(actorKey, triangleWithNormalsList, triangleWithNormalsList.Count)
                            End If
                        Else
                            triangleList = New List(Of Triangle3D)(triangleCount)
                            For k = 0 To triangleCount - 1
                                reader.SetCurrentReadPosition(actorIndexStart + k * 3 * 4)
                                index1 = reader.ReadInt32()
                                index2 = reader.ReadInt32()
                                index3 = reader.ReadInt32()

                                ' Without normals a vertex is 3 Singles, so index 2 starts 2 * 3 *
                                ' 4 = 24 bytes into the block.
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index1, 3, vertexCount))
                                vertexA = New Vertex3D(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index2, 3, vertexCount))
                                vertexB = New Vertex3D(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index3, 3, vertexCount))
                                vertexC = New Vertex3D(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())

                                triangle = New Triangle3D(vertexA, vertexB, vertexC)
                                triangleList.Add(triangle)
                            Next

                            If createNewKeys Then
                                actor3DInstance = geometry3D.Actors.Add(triangleList, triangleList.Count)
                                actor3DKeyMap.Add(actorKey, actor3DInstance.KeyValue)
                            Else
                                geometry3D.Actors.CreateActorFromTriangles(actorKey, triangleList, triangleList.Count)
                            End If
                        End If

                        ' Returns to the saved position so the next actor header is read after
                        ' this one, not after the last vertex touched.
                        reader.SetCurrentReadPosition(nextActorPosition)
                    Next

                    ' An optional name table ends a layout 1 section. Each entry is a string
                    ' followed by an Int32 key, and both are read only to move past them.
                    If reader.ReadBoolean() Then
                        nameCount = reader.ReadInt32()
                        For j = 1 To nameCount
                            reader.ReadString()
                            actorKey = reader.ReadInt32()
                        Next
                    End If

                ' A 2D section has no normals flag. Its items are each prefixed by their own type
                ' byte, followed by nodes, branch resolution and actors.
                Case Cube.SectionType.ReferenceGeometry2D
                    reader.SkipCommentBlock()
                    oldKey = reader.ReadInt32()
                    unitName = CType(reader.ReadInt32(), DimensionalUnitName)

                    If createNewKeys Then
                        geometry2D = New ReferenceGeometry2D(Me, New LengthUnit(unitName))
                        keyMap.Add(oldKey, geometry2D.KeyValue)
                    Else
                        geometry2D = New ReferenceGeometry2D(Me, New LengthUnit(unitName), oldKey)
                    End If

                    Me._collection.Add(geometry2D.KeyValue, geometry2D)

                    itemCount = reader.ReadInt32()
                    If createNewKeys Then
                        item2DKeyMap = New Dictionary(Of Integer, Integer)()
                    End If

                    For j = 1 To itemCount
                        ' Only line strips and grid lines are recognized. Each constructor reads
                        ' its own body from the reader.
                        Select Case CType(reader.ReadByte(), Cube.SectionType)
                            Case Cube.SectionType.Geometry2DLineStrip
                                item2D = New Geometry2DLineStrip(reader)
                            Case Cube.SectionType.Geometry2DGridLine
                                item2D = New Geometry2DGridLine(reader)
                        End Select

                        If createNewKeys Then
                            ' The stored item key comes from the freshly read item itself, before
                            ' it is re-added under a new key with -1. The mapping is what the node
                            ' reader uses.
                            itemKey = item2D.KeyValue
                            item2DKey = geometry2D.Items.Add(item2D, -1)
                            item2DKeyMap.Add(itemKey, item2DKey.Value)
                        Else
                            geometry2D.Items.Add(item2D, item2D.KeyValue)
                        End If
                    Next

                    nodeCount = reader.ReadInt32()
                    For j = 1 To nodeCount
                        ' item2DKeyMap is fresh for each section when remapping and stays Nothing
                        ' otherwise.
                        node2D = geometry2D.Nodes.Read(reader, createNewKeys, Me.Cube, item2DKeyMap)
                    Next

                    ' As in the 3D case, branch nodes resolve their child ids only after every
                    ' node of this geometry has been read.
                    For Each node2D In geometry2D.Nodes
                        If TypeOf node2D Is Geometry2DBranchNode Then
                            DirectCast(node2D, Geometry2DBranchNode).ReadChildIdsFromStream(createNewKeys, Me.Cube)
                        End If
                    Next

                    actorCount = reader.ReadInt32()
                    For j = 1 To actorCount
                        actorKey = reader.ReadInt32()
                        If createNewKeys Then
                            actor2DInstance = geometry2D.Actors.Insert(-1, reader, createNewKeys, Me.Cube)
                            ' For 2D actors the recorded new key is Key2Value, not KeyValue.
                            actor2DKeyMap.Add(actorKey, actor2DInstance.Key2Value)
                        Else
                            actor2DInstance = geometry2D.Actors.Insert(actorKey, reader, createNewKeys, Me.Cube)
                        End If
                    Next

                Case Else
                    ' Any section type not handled above is passed to the reader's
                    ' SkipMisinterpretedStreamId before the next section is read.
                    reader.SkipMisinterpretedStreamId(String.Format("", sectionType.ToString()))

            End Select
        Next

        ' Maps stored geometry keys to new ones. The map is empty unless remapping was active.
        Return keyMap

    End Function

    ''' <summary>
    ''' With models = Nothing every geometry is written. Otherwise a geometry is written only if its
    ''' Key equals some model's ReferenceGeometry3D key, and only 3D references are checked.
    ''' </summary>
    Friend Sub SerializeBinary(ByVal writer As StreamSectionWriter, ByVal models As ModelCollection)
        Dim referenceGeometries As List(Of ReferenceGeometryBase)
        Dim referenceGeometry As ReferenceGeometryBase
        Dim currentModel As Model
        Dim geometry3D As ReferenceGeometry3D
        Dim geometry2D As ReferenceGeometry2D
        Dim sectionWriter As StreamSectionWriter
        Dim triangleCount As Integer
        Dim item As Geometry3DItemBase
        Dim compressedItem As CompressedGeometry3DItem
        Dim triangles As Triangle3DCollection
        Dim trianglesWithNormals As Triangle3DWithNormalsCollection

        referenceGeometries = New List(Of ReferenceGeometryBase)

        If models Is Nothing Then
            For Each referenceGeometry In Me
                referenceGeometries.Add(referenceGeometry)
            Next
        Else
            For Each referenceGeometry In Me
                For Each currentModel In models
                    If currentModel.ReferenceGeometry3D IsNot Nothing Then
                        If currentModel.ReferenceGeometry3D.Key = referenceGeometry.Key Then
                            referenceGeometries.Add(referenceGeometry)
                            ' Leaves only the models loop, so a geometry that several models share
                            ' is added once.
                            Exit For
                        End If
                    End If
                Next
            Next
        End If

        ' The count comes first because ReadBinary reads it as the number of sections.
        writer.WriteInt32(referenceGeometries.Count)

        For Each referenceGeometry In referenceGeometries
            If TypeOf referenceGeometry Is ReferenceGeometry3D Then
                geometry3D = DirectCast(referenceGeometry, ReferenceGeometry3D)
                triangleCount = geometry3D.TriangleCount

                ' Every 3D geometry is written in layout 6, whatever layout it was read from.
                ' Reading it back therefore takes the branch that also reads nodes.
                sectionWriter = New StreamSectionWriter(CByte(Cube.SectionType.ReferenceGeometry3DVersion6), writer)
                ' Key, unit and normals flag are written in the order ReadBinary expects after the
                ' comment block.
                sectionWriter.WriteInt32(referenceGeometry.Key.Value)
                sectionWriter.WriteInt32(CInt(referenceGeometry.LengthUnit.UnitName))
                sectionWriter.WriteBoolean(geometry3D.VerticesHaveNormals)

                sectionWriter.WriteInt32(geometry3D.GeometryItems.Count)
                For Each item In geometry3D.GeometryItems
                    ' Compressed items are written as they are. Other storage is copied into a
                    ' temporary compressed item carrying the same key, and the Boolean returned by
                    ' LoadTriangles chooses normal-carrying or plain triangles.
                    If TypeOf item Is CompressedGeometry3DItem Then
                        compressedItem = DirectCast(item, CompressedGeometry3DItem)
                    Else
                        compressedItem = New CompressedGeometry3DItem()
                        compressedItem.SetKeyValue(item.KeyValue)
                        If item.LoadTriangles() Then
                            trianglesWithNormals = item.GetTrianglesWithNormals()
                            compressedItem.SetTriangles(trianglesWithNormals, trianglesWithNormals.Count)
                        Else
                            triangles = item.GetTriangles()
                            compressedItem.SetTriangles(triangles, triangles.Count)
                        End If
                    End If
                    compressedItem.WriteBinary(sectionWriter)
                Next

                ' Nodes are written for every 3D geometry, matching the node list that layouts 5
                ' and 6 read.
                sectionWriter.WriteInt32(geometry3D.Nodes.Count)
                For Each node As Geometry3DNodeBase In geometry3D.Nodes
                    node.AppendToStreamSection(sectionWriter)
                Next

                sectionWriter.WriteInt32(geometry3D.Actors.Count)
                ' Actors are written by the actor itself, the counterpart of CreateActorFromStream
                ' on read.
                For Each actor As Actor3D In geometry3D.Actors
                    actor.WriteTo(sectionWriter)
                Next

                ' Closes the section so the outer writer can continue with the next geometry.
                sectionWriter.Close()

            ElseIf TypeOf referenceGeometry Is ReferenceGeometry2D Then
                geometry2D = DirectCast(referenceGeometry, ReferenceGeometry2D)

                ' The 2D section header is key and unit with no normals flag, matching the 2D
                ' branch of ReadBinary.
                sectionWriter = New StreamSectionWriter(CByte(Cube.SectionType.ReferenceGeometry2D), writer)
                sectionWriter.WriteInt32(referenceGeometry.Key.Value)
                sectionWriter.WriteInt32(CInt(referenceGeometry.LengthUnit.UnitName))

                sectionWriter.WriteInt32(geometry2D.Items.Count)
                For Each item2D As Geometry2DItemBase In geometry2D.Items
                    item2D.AppendToStreamSection(sectionWriter)
                Next

                sectionWriter.WriteInt32(geometry2D.Nodes.Count)
                For Each node As Geometry2DNodeBase In geometry2D.Nodes
                    node.AppendToStreamSection(sectionWriter)
                Next

                sectionWriter.WriteInt32(geometry2D.Actors.Count)
                For Each actor As Actor2D In geometry2D.Actors
                    actor.WriteDataToStream(sectionWriter)
                Next

                sectionWriter.Close()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads only 3D layouts 1 to 4. A non-Nothing actorKeyMap turns on remapping, and the returned
    ''' map pairs stored geometry keys with new ones.
    ''' </summary>
    Friend Function DeserializeBinaryLegacy(ByVal reader As StreamSectionReader, ByVal actorKeyMap As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)
        Return Me.ReadBinaryLegacy(reader, actorKeyMap)
    End Function

    ''' <summary>
    ''' Unlike ReadBinary, this reader has no node list, no invalid-item pruning and no 2D sections.
    ''' Layouts 5, 6 and 2D go to Case Else.
    ''' </summary>
    Private Function ReadBinaryLegacy(ByVal reader As StreamSectionReader, ByVal actorKeyMap As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)
        Dim keyMap As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
        Dim sectionType As Cube.SectionType
        Dim geometry3D As ReferenceGeometry3D
        Dim oldKey As Integer
        Dim unitName As DimensionalUnitName
        Dim verticesHaveNormals As Boolean
        Dim itemCount As Integer
        Dim itemKey As Integer
        Dim itemKeyMap As Dictionary(Of Integer, Integer)
        Dim compressedItem As CompressedGeometry3DItem
        Dim storageItem As Geometry3DItemBase
        Dim convertItem As Boolean = False
        Dim maxIndexCount As Integer = 0
        Dim maxVertexCount As Integer = 0
        Dim geometryItemKey As Geometry3DItemKey
        Dim triangles As Triangle3DCollection
        Dim trianglesWithNormals As Triangle3DWithNormalsCollection
        Dim actorCount As Integer
        Dim actorKey As Integer
        Dim actor3DInstance As Actor3D
        Dim matrix As Double()
        Dim vertexCount As Integer
        Dim vertexStart As Long
        Dim indexCount As Integer
        Dim indexStart As Long
        Dim firstIndex As Integer
        Dim triangleCount As Integer
        Dim actorIndexStart As Long
        Dim nextActorPosition As Long
        Dim index1 As Integer
        Dim index2 As Integer
        Dim index3 As Integer
        Dim vertexA As Vertex3D
        Dim vertexB As Vertex3D
        Dim vertexC As Vertex3D
        Dim normalVertexA As Vertex3DWithNormal
        Dim normalVertexB As Vertex3DWithNormal
        Dim normalVertexC As Vertex3DWithNormal
        Dim triangle As Triangle3D
        Dim triangleList As List(Of Triangle3D)
        Dim triangleWithNormals As Triangle3DWithNormals
        Dim triangleWithNormalsList As List(Of Triangle3DWithNormals)
        Dim nameCount As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        For i = 1 To reader.ReadInt32()
            sectionType = CType(reader.ReadByte(), Cube.SectionType)

            Select Case sectionType
                Case Cube.SectionType.ReferenceGeometry3DVersion2, Cube.SectionType.ReferenceGeometry3DVersion3, Cube.SectionType.ReferenceGeometry3DVersion4
                    reader.SkipCommentBlock()
                    oldKey = reader.ReadInt32()
                    unitName = CType(reader.ReadInt32(), DimensionalUnitName)
                    verticesHaveNormals = reader.ReadBoolean()

                    If actorKeyMap Is Nothing Then
                        geometry3D = New ReferenceGeometry3D(Me, New LengthUnit(unitName), verticesHaveNormals, oldKey)
                    Else
                        geometry3D = New ReferenceGeometry3D(Me, New LengthUnit(unitName), verticesHaveNormals)
                        keyMap.Add(oldKey, geometry3D.KeyValue)
                    End If

                    Me._collection.Add(geometry3D.KeyValue, geometry3D)

                    itemCount = reader.ReadInt32()
                    ' Both branches create an empty map, so itemKeyMap is never Nothing here. It
                    ' is only filled when remapping.
                    If actorKeyMap Is Nothing Then
                        itemKeyMap = New Dictionary(Of Integer, Integer)()
                    Else
                        itemKeyMap = New Dictionary(Of Integer, Integer)()
                    End If

                    For j = 1 To itemCount
                        itemKey = reader.ReadInt32()
                        compressedItem = New CompressedGeometry3DItem()
                        compressedItem.ReadBinary(reader, sectionType)

                        If compressedItem.TriangleCount * 3 > maxIndexCount Then
                            maxIndexCount = compressedItem.TriangleCount * 3
                        End If
                        If compressedItem.VertexCount > maxVertexCount Then
                            maxVertexCount = compressedItem.VertexCount
                        End If

                        compressedItem.LoadTriangles()

                        storageItem = Nothing
                        Select Case Me._parent.ReferenceGeometryStorageTypeResolved
                            Case GeometryStorageType.Compressed
                                storageItem = compressedItem
                                convertItem = False
                            Case GeometryStorageType.Native
                                storageItem = New NativeGeometry3DItem()
                                convertItem = True
                            Case GeometryStorageType.Array
                                storageItem = New ArrayGeometry3DItem(geometry3D.GeometryItems)
                                convertItem = True
                        End Select

                        If actorKeyMap Is Nothing Then
                            ' Without remapping the stored item key is kept, so actors below can
                            ' use their stored item keys directly.
                            geometryItemKey = New Geometry3DItemKey(geometry3D.GeometryItems.Add(storageItem, itemKey).Value)
                        Else
                            geometryItemKey = New Geometry3DItemKey(geometry3D.GeometryItems.Add(storageItem, -1).Value)
                            itemKeyMap.Add(itemKey, geometryItemKey.Value)
                        End If

                        If convertItem Then
                            If verticesHaveNormals Then
                                trianglesWithNormals = compressedItem.GetDecompressedTrianglesWithNormals()
                                DirectCast(storageItem, Geometry.ITriangleStorage).SetTriangles(trianglesWithNormals, trianglesWithNormals.Count)
                            Else
                                triangles = compressedItem.GetDecompressedTriangles()
                                DirectCast(storageItem, Geometry.ITriangleStorage).SetTriangles(triangles, triangles.Count)
                            End If
                        Else
                            DirectCast(storageItem, Geometry.ITriangleStorage).Complete()
                        End If
                    Next

                    actorCount = reader.ReadInt32()
                    For j = 1 To actorCount
                        actorKey = reader.ReadInt32()
                        itemKey = reader.ReadInt32()

                        If itemKey = 0 Then
                            If reader.ReadBoolean() Then
                                matrix = New Double(15) {}
                                For k = 0 To 15
                                    matrix(k) = reader.ReadDouble()
                                Next

                                ' Here the actor is created with its stored key even when
                                ' remapping, and the mapping then pairs that key with the actor's
                                ' resulting KeyValue.
                                actor3DInstance = geometry3D.Actors.CreateActorFromTransformation(actorKey, matrix)
                                If actorKeyMap IsNot Nothing Then
                                    actorKeyMap.Add(actorKey, actor3DInstance.KeyValue)
                                End If
                            End If
                        Else
                            If actorKeyMap IsNot Nothing Then
                                ' A stored item key that no item in this section carried raises
                                ' KeyNotFoundException.
                                itemKey = itemKeyMap(itemKey)
                            End If

                            geometryItemKey = New Geometry3DItemKey(itemKey)

                            If actorKeyMap Is Nothing Then
                                actor3DInstance = geometry3D.Actors.CreateActorFromGeometryItem(actorKey, geometryItemKey)
                            Else
                                actor3DInstance = geometry3D.Actors.Add(geometryItemKey)
                                actorKeyMap.Add(actorKey, actor3DInstance.KeyValue)
                            End If

                            ' The optional 16-Double matrix follows the item key and is applied
                            ' after the actor is created.
                            If reader.ReadBoolean() Then
                                matrix = New Double(15) {}
                                For k = 0 To 15
                                    matrix(k) = reader.ReadDouble()
                                Next
                                actor3DInstance.SetTransformationMatrix(matrix)
                            End If
                        End If
                    Next

                ' Same uncompressed layout as in ReadBinary: skip the float and index blocks, then
                ' seek back into them for each actor's triangles.
                Case Cube.SectionType.ReferenceGeometry3DVersion1
                    reader.SkipCommentBlock()
                    oldKey = reader.ReadInt32()
                    unitName = CType(reader.ReadInt32(), DimensionalUnitName)
                    verticesHaveNormals = reader.ReadBoolean()

                    If actorKeyMap Is Nothing Then
                        geometry3D = New ReferenceGeometry3D(Me, New LengthUnit(unitName), verticesHaveNormals, oldKey)
                    Else
                        geometry3D = New ReferenceGeometry3D(Me, New LengthUnit(unitName), verticesHaveNormals)
                        keyMap.Add(oldKey, geometry3D.KeyValue)
                    End If

                    Me._collection.Add(geometry3D.KeyValue, geometry3D)

                    vertexCount = reader.ReadInt32()
                    vertexStart = reader.CurrentReadPosition
                    reader.SetCurrentReadPosition(vertexStart + vertexCount * 4)

                    indexCount = reader.ReadInt32()
                    indexStart = reader.CurrentReadPosition
                    reader.SetCurrentReadPosition(indexStart + indexCount * 4)

                    actorCount = reader.ReadInt32()
                    For j = 1 To actorCount
                        actorKey = reader.ReadInt32()
                        firstIndex = reader.ReadInt32()
                        triangleCount = reader.ReadInt32()
                        ' firstIndex and triangleCount are checked against indexCount before any
                        ' seek.
                        VerifyTriangleRange(firstIndex, triangleCount, indexCount)
                        actorIndexStart = indexStart + firstIndex * 4
                        nextActorPosition = reader.CurrentReadPosition

                        If verticesHaveNormals Then
                            triangleWithNormalsList = New List(Of Triangle3DWithNormals)(triangleCount)
                            For k = 0 To triangleCount - 1
                                reader.SetCurrentReadPosition(actorIndexStart + k * 3 * 4)
                                index1 = reader.ReadInt32()
                                index2 = reader.ReadInt32()
                                index3 = reader.ReadInt32()

                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index1, 6, vertexCount))
                                normalVertexA = New Vertex3DWithNormal(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index2, 6, vertexCount))
                                normalVertexB = New Vertex3DWithNormal(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index3, 6, vertexCount))
                                normalVertexC = New Vertex3DWithNormal(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())

                                triangleWithNormals = New Triangle3DWithNormals(normalVertexA, normalVertexB, normalVertexC)
                                triangleWithNormalsList.Add(triangleWithNormals)
                            Next

                            If actorKeyMap Is Nothing Then
                                geometry3D.Actors.CreateActorFromTrianglesWithNormals(actorKey, triangleWithNormalsList, triangleWithNormalsList.Count)
                            Else
                                actor3DInstance = geometry3D.Actors.Add(triangleWithNormalsList, triangleWithNormalsList.Count)
                                actorKeyMap.Add(actorKey, actor3DInstance.KeyValue)
                            End If
                        Else
                            triangleList = New List(Of Triangle3D)(triangleCount)
                            For k = 0 To triangleCount - 1
                                reader.SetCurrentReadPosition(actorIndexStart + k * 3 * 4)
                                index1 = reader.ReadInt32()
                                index2 = reader.ReadInt32()
                                index3 = reader.ReadInt32()

                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index1, 3, vertexCount))
                                vertexA = New Vertex3D(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index2, 3, vertexCount))
                                vertexB = New Vertex3D(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())
                                reader.SetCurrentReadPosition(vertexStart + GetVertexOffset(index3, 3, vertexCount))
                                vertexC = New Vertex3D(reader.ReadSingle(), reader.ReadSingle(), reader.ReadSingle())

                                triangle = New Triangle3D(vertexA, vertexB, vertexC)
                                triangleList.Add(triangle)
                            Next

                            If actorKeyMap Is Nothing Then
                                geometry3D.Actors.CreateActorFromTriangles(actorKey, triangleList, triangleList.Count)
                            Else
                                actor3DInstance = geometry3D.Actors.Add(triangleList, triangleList.Count)
                                actorKeyMap.Add(actorKey, actor3DInstance.KeyValue)
                            End If
                        End If

                        ' Resumes after the current actor's header once its triangles have been
                        ' gathered by seeking.
                        reader.SetCurrentReadPosition(nextActorPosition)
                    Next

                    ' The trailing name table is read only to move past it.
                    If reader.ReadBoolean() Then
                        nameCount = reader.ReadInt32()
                        For j = 1 To nameCount
                            reader.ReadString()
                            actorKey = reader.ReadInt32()
                        Next
                    End If

                Case Else
                    ' Unhandled section types, including layouts 5 and 6 and 2D, are passed to the
                    ' reader's skip routine.
                    reader.SkipMisinterpretedStreamId("" & sectionType.ToString())

            End Select
        Next

        Return keyMap

    End Function

    ''' <summary>
    ''' firstIndex and triangleCount must be non-negative, and the actor's 3 * triangleCount entries
    ''' must fit in the index block. With indexCount 12 and firstIndex 3, a count of 3 ends exactly
    ''' at 12 and passes, while 4 reaches 15 and throws. Long arithmetic keeps large counts from
    ''' overflowing.
    ''' </summary>
    Private Shared Sub VerifyTriangleRange(ByVal firstIndex As Integer, ByVal triangleCount As Integer, ByVal indexCount As Integer)
        If firstIndex < 0 OrElse triangleCount < 0 OrElse CLng(firstIndex) + CLng(triangleCount) * 3 > indexCount Then
            Throw New InvalidDataException()
        End If
    End Sub

    ''' <summary>
    ''' Returns the byte offset of a vertex inside the float block. vertexCount is a count of
    ''' Singles, so vertex index needs (index + 1) * vertexSize of them. With vertexCount 18 and
    ''' size 6, index 2 needs 18 and returns 48, while index 3 needs 24 and throws.
    ''' </summary>
    Private Shared Function GetVertexOffset(ByVal index As Integer, ByVal vertexSize As Integer, ByVal vertexCount As Integer) As Long
        If index < 0 OrElse (CLng(index) + 1) * vertexSize > vertexCount Then
            Throw New InvalidDataException()
        End If
        Return CLng(index) * vertexSize * 4
    End Function
#End Region

#Region "Overrides IEnumerable"
    ''' <summary>
    ''' The non-generic enumerator delegates to the typed one, so both yield the same values.
    ''' </summary>
    Private Function GetEnumerator1() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Set only by Destruct.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me._isDisposed

        End Get
    End Property

    ''' <summary>
    ''' Disposes each geometry during enumeration but clears the dictionary only after the loop, so
    ''' the enumerator is never invalidated. A second call does nothing.
    ''' </summary>
    Friend Sub Destruct()
        Dim r As ReferenceGeometryBase

        If Not Me.IsDisposed Then

            For Each r In Me

                r.Dispose()

            Next

            Me._collection.Clear()
            Me._parent = Nothing
            Me._collection = Nothing
            Me._isDisposed = True

        End If

    End Sub

    ''' <summary>
    ''' Raises ObjectDisposedException, with the full type name, once Destruct has run.
    ''' </summary>
    Private Sub VerifyDisposing()
        If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
    End Sub
#End Region

#Region "Private Variables"
    ''' <summary>
    ''' The owning cube. It provides the storage setting used while reading and is passed to node
    ''' and actor readers.
    ''' </summary>
    Private _parent As Cube
    ''' <summary>
    ''' Keyed by each geometry's KeyValue. It is Nothing after Destruct.
    ''' </summary>
    Private _collection As Dictionary(Of Integer, ReferenceGeometryBase)
    Private _isDisposed As Boolean
#End Region

End Class
End Namespace
