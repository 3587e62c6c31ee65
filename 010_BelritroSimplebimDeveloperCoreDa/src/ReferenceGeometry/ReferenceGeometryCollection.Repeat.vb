Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.Units


Namespace ReferenceGeometry

    ''' <summary>
    ''' Keyed collection of the reference geometries of one cube. The key comes from GetKeyForItem,
    ''' and disposal drops the link to the owning cube.
    ''' </summary>
    Public NotInheritable Class ReferenceGeometryCollection
        Inherits ChainedKeyedCollection(Of Integer, ReferenceGeometryBase)
#Region "Constructors"

        ''' <summary>
        ''' Friend, so only code in this assembly creates the collection. The cube is kept because
        ''' LoadInternal asks it for the storage kind of every item, and Dispose later sets it to
        ''' Nothing.
        ''' </summary>
        Friend Sub New(parent As Cube)
            MyBase.New()
            '
            parent_Cube = parent
        End Sub

#End Region


#Region "Fields"
        ''' <summary>
        ''' Read by LoadInternal for each item and exposed through Cube. It is Nothing after
        ''' Dispose, so a later Load throws NullReferenceException on reaching the storage-kind
        ''' switch.
        ''' </summary>
        Private parent_Cube As Cube
        ''' <summary>
        ''' Set only by Dispose and read through IsDisposed. It makes a repeated Dispose return at
        ''' once and is what CheckDisposed tests.
        ''' </summary>
        Private _disposed As Boolean
#End Region


#Region "Methods"
#Region "Methods (ChainedKeyedCollection)"
        ''' <summary>
        ''' LoadInternal stores this same value as the new key in its returned map, so the map's
        ''' values are the keys this collection is indexed by.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(item As ReferenceGeometryBase) As Integer
            Return item.AxZ2VKRTF()
        End Function
#End Region
#Region "Methods (Load / Save)"
        ''' <summary>
        ''' Reads every geometry section. If actorMap is Nothing, the keys in the file are kept.
        ''' Otherwise new keys are assigned: actorMap receives file actor key to new actor key, and
        ''' the returned map holds the same pairs for geometry keys. In that mode a repeated file
        ''' key makes Dictionary.Add throw.
        ''' </summary>
        Friend Function Load(a As StreamSectionReader,
                             actorMap As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)
            ' The actorMap instance is filled in place. A caller reads actor remaps from its own
            ' argument and geometry remaps from the return value.
            Return LoadInternal(a, actorMap)
        End Function

        ''' <summary>
        ''' The reader must stand at the section count. Each section is one geometry, read in full
        ''' before the next. Buffer sizes gathered from item-format sections are applied only after
        ''' the last section, so they reflect the whole stream and not one geometry.
        ''' </summary>
        Private Function LoadInternal(a As StreamSectionReader,
                                      actorMap As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)

            Dim referenceGeometry As ReferenceGeometry3D
            Dim actor As Actor3D
            ' Values per vertex when sizing the shared vertex buffers: 3 for positions only, 6
            ' with normals. For 300 vertices that gives 900 or 1800.
            Dim verticesCountMarker As Integer = 3
            ' Largest triangle count times 3 over every item of every item-format section. It
            ' stays 0 when the stream holds only format 20 geometries or no sections, and then
            ' every buffer size set at the end is 0.
            Dim initialVerticesCount As Integer
            ' Largest FaceIndiciesCount of any item, used only for the faces buffer size.
            Dim markerGeo As Integer
            ' Chosen per item by the storage switch. True copies the triangles out of the reader
            ' into new storage, and False keeps the reader object itself as storage.
            Dim convertItems As Boolean
            ' Filled only when actorMap is given, and returned to the caller.
            Dim referenceGeometryKeyMap As New Dictionary(Of Integer, Integer)

            Dim numGeometryItemData, geoItemKeyValue, geometryItemKeyValue As Integer
            Dim vertexIndex1, vertexIndex2, vertexIndex3, triangleCount As Integer
            Dim position1, position2, position3, dataPosition As Long
            Dim refItemGeometry As MeshExport.FaceGroupMeshWriter
            Dim geoStorage As BoundingBoxGeometry.IBoundingBoxBuilder
            Dim vertexIndex As Integer
            Dim refItemKey As ReferenceGeometryItemKey
            ' Maps file item keys to the item keys assigned while loading, not to actors. It is
            ' created anew for each section, so an instance can resolve only items of its own
            ' section.
            Dim referenceGeometry2ActorMap As Dictionary(Of Integer, Integer)
            Dim actorKey As Integer
            Dim isInstance As Boolean
            Dim transformationData As Boolean
            Dim verticesHaveNormals As Boolean
            Dim geoLenUnit As DimensionalUnitName
            Dim sectionId As Cube.p3EV0IwRdmMq1NTcND
            Dim instanceName As String
            ' With zero sections the loop is skipped, the returned map is empty and all shared
            ' buffer sizes are set to 0.
            Dim numSections As Integer = a.ReadInt32()
            '
            For iii01 As Integer = 1 To numSections
                ' The cast to the cube's type is used only for the error text. The Select compares
                ' the raw integer.
                sectionId = CType(a.ReadByte(), Cube.p3EV0IwRdmMq1NTcND)
                Select Case CInt(sectionId)

                    ' These three ids share one layout, and the id is handed on to ReadSection for
                    ' each item. Save writes id 48.
                    Case 27, 46, 48

                        Call a.mPKP9gSqm()
                        ' The header is read as key, unit, normals flag, in the same order Save
                        ' writes them.
                        geoItemKeyValue = a.ReadInt32()
                        geoLenUnit = CType(a.ReadInt32(), DimensionalUnitName)
                        verticesHaveNormals = a.ReadBoolean()
                        ' Without a map, the key from the file is kept. With one, the geometry
                        ' gets a new key and the old-to-new pair is recorded, so the returned map
                        ' stays empty when actorMap is Nothing.
                        If (actorMap Is Nothing) Then
                            referenceGeometry = New ReferenceGeometry3D(Me, New Units.LengthUnit(geoLenUnit), verticesHaveNormals, geoItemKeyValue)
                        Else
                            referenceGeometry = New ReferenceGeometry3D(Me, New Units.LengthUnit(geoLenUnit), verticesHaveNormals)
                            Call referenceGeometryKeyMap.Add(geoItemKeyValue, referenceGeometry.AxZ2VKRTF())
                        End If

                        ' The geometry joins the collection before its items and actors are read.
                        ' If a later read throws, it stays in the collection with whatever was
                        ' read so far.
                        Call Add(referenceGeometry)

                        ' Save writes this count just before the items, in the same order.
                        numGeometryItemData = a.ReadInt32()
                        referenceGeometry2ActorMap = New Dictionary(Of Integer, Integer)

                        For iii As Integer = 1 To numGeometryItemData
                            geometryItemKeyValue = a.ReadInt32()
                            ' A new reader is created for each item. In Compressed mode that
                            ' object becomes the item's storage, so it must not be shared between
                            ' items.
                            refItemGeometry = New MeshExport.FaceGroupMeshWriter()
                            Call refItemGeometry.ReadSection(a, sectionId)

                            ' The shared buffers are sized for the largest single item at three
                            ' vertices per triangle, with no vertex shared. An item of 100
                            ' triangles gives 300, and only the maximum over all items is kept.
                            If (refItemGeometry.TriangleCount * 3) > initialVerticesCount Then
                                initialVerticesCount = refItemGeometry.TriangleCount * 3
                            End If

                            ' Only the maximum over all items is kept, as for the vertex count.
                            If refItemGeometry.FaceIndiciesCount > markerGeo Then
                                markerGeo = refItemGeometry.FaceIndiciesCount
                            End If

                            If (refItemGeometry.VerticiesHaveNormals) Then
                                ' Once any item has normals, the factor stays 6 for the rest of
                                ' the load, because it is never set back to 3.
                                verticesCountMarker = 6
                            End If

                            ' Reset for every item, so storage from the previous item is never
                            ' reused.
                            geoStorage = Nothing

                            ' Each case decides whether geoStorage is the reader itself, with no
                            ' copy, or a new object filled from it. A value outside the three
                            ' cases leaves geoStorage Nothing and convertItems as the previous
                            ' item left it.
                            Select Case parent_Cube.ReferenceGeometryStorageTypeResolved

                                Case GeometryStorageType.Compressed
                                    geoStorage = refItemGeometry
                                    convertItems = False

                                Case GeometryStorageType.Native

                                    geoStorage = New j.A46P5WjsPfl2dRFr83y()
                                    convertItems = True

                                Case GeometryStorageType.Array
                                    ' This storage is built around the same object that TQZ8TEcGv
                                    ' is then called on to register it.
                                    geoStorage = New P16WpdjOXufWrZOdpZ7.LXV2PDjYYcNuIJX95H6(referenceGeometry.RqTF9GWlD())
                                    convertItems = True

                            End Select

                            If (actorMap Is Nothing) Then
                                ' Without a map, the item is registered under its key from the
                                ' file.
                                refItemKey = referenceGeometry.RqTF9GWlD().TQZ8TEcGv(geoStorage, geometryItemKeyValue)
                            Else
                                ' When remapping, the storage assigns the key, so -1 is passed.
                                ' The file key is kept only in the per-section map, which
                                ' translates the instance references below.
                                refItemKey = referenceGeometry.RqTF9GWlD().TQZ8TEcGv(geoStorage, -1)
                                ' A repeated item key within one section makes Dictionary.Add
                                ' throw ArgumentException.
                                referenceGeometry2ActorMap.Add(geometryItemKeyValue, refItemKey.Value)
                            End If
                            '
                            ' Item Geometry Data
                            '

                            If (convertItems) Then
                                ' The choice follows the geometry-level flag from the section
                                ' header, not the item's own VerticiesHaveNormals, so every item
                                ' of a geometry is decoded the same way.
                                If (verticesHaveNormals) Then
                                    Dim faces2 As Triangle3DWithNormalsCollection
                                    faces2 = refItemGeometry.ReadTrianglesWithNormals()
                                    Call CType(geoStorage, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).fYgW8dupu(faces2, faces2.Count)
                                Else
                                    Dim faces1 As Triangle3DCollection
                                    faces1 = refItemGeometry.ReadTriangles()
                                    Call CType(geoStorage, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).Ng3pgGHIA(faces1, faces1.Count)
                                End If
                            Else
                                ' In the Compressed case the reader is the storage, so no triangle
                                ' list is built here.
                                Call CType(geoStorage, BoundingBoxGeometry.AbstractVerticiesAndFacesGroup).Uypnvx1pu()
                            End If
                        Next

                        ' Instances come after all items, so every item key an instance names has
                        ' already been mapped for this section.
                        Dim numInstances As Integer = a.ReadInt32()
                        For iii As Integer = 1 To numInstances
                            actorKey = a.ReadInt32()
                            geometryItemKeyValue = a.ReadInt32()
                            ' Instances refer to items of this same section by their file key. A
                            ' key not listed in this section throws KeyNotFoundException.
                            If actorMap IsNot Nothing Then geometryItemKeyValue = referenceGeometry2ActorMap.Item(geometryItemKeyValue)
                            ' The key is built from the item key as stored, whether remapped or
                            ' not, so the actor points at the registered item.
                            refItemKey = New ReferenceGeometryItemKey(geometryItemKeyValue)
                            If (actorMap Is Nothing) Then
                                ' Without a map, rNpjb2DeY gets the file actor key. With one, Add
                                ' assigns a new key, and the file-to-new pair goes into actorMap.
                                ' actorMap is shared by all sections, so a file actor key repeated
                                ' anywhere in the stream throws.
                                actor = referenceGeometry.Actors.rNpjb2DeY(actorKey, refItemKey)
                            Else
                                actor = referenceGeometry.Actors.Add(refItemKey)
                                actorMap.Add(actorKey, actor.uJ80BVyeZ())
                            End If
                            ' The flag is read for every instance, but the sixteen values follow
                            ' only when it is True.
                            transformationData = a.ReadBoolean()
                            If (transformationData) Then
                                ' Sixteen values are read to match the sixteen that Save writes
                                ' for an actor with a transformation, and the element order must
                                ' match too.
                                Dim data2(0 To 15) As Double
                                For iiz As Integer = 0 To 15
                                    data2(iiz) = a.bme()
                                Next
                                Call actor.SetTransformationMatrix(data2)
                            End If
                        Next

                    ' Format 20 stores one vertex block and one index block for the whole
                    ' geometry, followed by triangle groups that point into them by offset.
                    ' Nothing from this format changes the shared buffer sizes.
                    Case 20

                        Call a.mPKP9gSqm()
                        geoItemKeyValue = a.ReadInt32()
                        geoLenUnit = CType(a.ReadInt32(), DimensionalUnitName)
                        verticesHaveNormals = a.ReadBoolean()
                        '
                        If (actorMap Is Nothing) Then
                            referenceGeometry = New ReferenceGeometry3D(Me, New Units.LengthUnit(geoLenUnit), verticesHaveNormals, geoItemKeyValue)
                        Else
                            referenceGeometry = New ReferenceGeometry3D(Me, New Units.LengthUnit(geoLenUnit), verticesHaveNormals)
                            Call referenceGeometryKeyMap.Add(geoItemKeyValue, referenceGeometry.AxZ2VKRTF())
                        End If

                        Call Add(referenceGeometry)
                        '     ##################################################################
                        '     #                           Geometry data
                        '     ##################################################################

                        Dim numVertexValues As Integer = a.ReadInt32()
                        ' Rejecting a negative count first keeps the end position from being
                        ' computed before the block's start.
                        If numVertexValues < 0 Then Throw New System.IO.InvalidDataException("Invalid vertex value count.")
                        ' Absolute position of the first vertex value. Every vertex position below
                        ' is added to it.
                        position1 = a.ReadInt64()
                        ' Every value takes 4 bytes. CLng keeps the offset from overflowing
                        ' Integer: 600,000,000 values span 2,400,000,000 bytes. The vertex and
                        ' index blocks are stepped over here and read later at computed offsets.
                        a.R15jTH0H4(position1 + CLng(numVertexValues) * 4)
                        Dim numIndices As Integer = a.ReadInt32()
                        If numIndices < 0 Then Throw New System.IO.InvalidDataException("Invalid index count.")
                        ' Absolute position of the first index value, the base for every group's
                        ' dataPosition.
                        position2 = a.ReadInt64()
                        a.R15jTH0H4(position2 + CLng(numIndices) * 4)
                        ' Integer division drops a trailing partial vertex; 18 values with normals
                        ' give 3 vertices.
                        Dim numVertices As Integer = numVertexValues \ If(verticesHaveNormals, 6, 3)
                        '
                        Dim numTriangles As Integer = a.ReadInt32()
                        ' Each group entry holds an actor key, an offset into the index block, a
                        ' triangle count and a position to return to. Each group becomes one
                        ' actor.
                        For iii As Integer = 1 To numTriangles
                            actorKey = a.ReadInt32()
                            vertexIndex = a.ReadInt32()
                            triangleCount = a.ReadInt32()
                            ' vertexIndex is an offset into the index block, and each triangle
                            ' uses three indices. Offset 6 with 2 triangles needs indices 6 to 11,
                            ' so numIndices must be at least 12.
                            If vertexIndex < 0 OrElse triangleCount < 0 OrElse
                               CLng(vertexIndex) + CLng(triangleCount) * 3 > numIndices Then
                                Throw New System.IO.InvalidDataException("Invalid triangle range.")
                            End If
                            ' Byte position of the group's first index. An offset of 6 gives
                            ' position2 + 24.
                            dataPosition = position2 + CLng(vertexIndex) * 4
                            ' The loop below jumps into the data blocks. This position is restored
                            ' afterwards, so the next group header is read where this one ended.
                            position3 = a.ReadInt64()
                            If (verticesHaveNormals) Then
                                Dim tritri2 As New List(Of Triangle3DWithNormals)()
                                '
                                '     ##################################################################
                                '     #                          Triangles with Normals
                                '     ##################################################################
                                '
                                For iiY As Integer = 0 To (triangleCount - 1)
                                    ' The three indices of triangle iiY start 12 bytes after those
                                    ' of the one before. In a group at offset 6, triangle 1 reads
                                    ' from position2 + 24 + 12 = position2 + 36.
                                    a.R15jTH0H4(dataPosition + iiY * 3 * 4)
                                    vertexIndex1 = a.ReadInt32()
                                    vertexIndex2 = a.ReadInt32()
                                    vertexIndex3 = a.ReadInt32()
                                    ' Every index is checked before it is turned into a position.
                                    ' An index past the last whole vertex throws
                                    ' InvalidDataException instead of reading outside the vertex
                                    ' block.
                                    CheckVertexIndex(vertexIndex1, numVertices)
                                    CheckVertexIndex(vertexIndex2, numVertices)
                                    CheckVertexIndex(vertexIndex3, numVertices)
                                    ' With normals, each vertex is six 4-byte values, so vertex n
                                    ' starts 24 times n bytes into the vertex block. Without
                                    ' normals it starts at 12 times n.
                                    a.R15jTH0H4(position1 + CLng(vertexIndex1) * 6 * 4)
                                    ' Visual Basic evaluates arguments left to right, so the six
                                    ' values are taken in file order.
                                    Dim vert12 As New Vertex3DWithNormal(
                                        a.ReadDouble(), a.ReadDouble(), a.ReadDouble(), a.ReadDouble(), a.ReadDouble(), a.ReadDouble())
                                    '
                                    a.R15jTH0H4(position1 + CLng(vertexIndex2) * 6 * 4)
                                    ' Same layout as the first vertex, at the offset of the second
                                    ' index.
                                    Dim vert22 As New Vertex3DWithNormal(
                                        a.ReadDouble(), a.ReadDouble(), a.ReadDouble(), a.ReadDouble(), a.ReadDouble(), a.ReadDouble())
                                    '
                                    a.R15jTH0H4(position1 + CLng(vertexIndex3) * 6 * 4)
                                    Dim vert32 As New Vertex3DWithNormal(
                                        a.ReadDouble(), a.ReadDouble(), a.ReadDouble(), a.ReadDouble(), a.ReadDouble(), a.ReadDouble())
                                    ' The vertices keep the order of the index block, so the
                                    ' triangle's winding is as stored.
                                    Dim tri2 As New Triangle3DWithNormals(vert12, vert22, vert32)
                                    tritri2.Add(tri2)
                                Next
                                ' Each group becomes one actor. Without a map it keeps its actor
                                ' key from the file.
                                If actorMap Is Nothing Then
                                    ' QwBFPw1G2 receives the file actor key, so the actor keeps
                                    ' it.
                                    referenceGeometry.Actors.QwBFPw1G2(actorKey, tritri2, tritri2.Count)
                                Else
                                    actor = referenceGeometry.Actors.Add(tritri2, tritri2.Count)
                                    actorMap.Add(actorKey, actor.uJ80BVyeZ())
                                End If
                            Else
                                Dim tritri1 As New List(Of Triangle3D)()
                                '
                                '     ##################################################################
                                '     #                          Triangles without Normals
                                '     ##################################################################

                                For iiY As Integer = 0 To (triangleCount - 1)
                                    ' Same stride as with normals: three 4-byte indices per
                                    ' triangle.
                                    a.R15jTH0H4(dataPosition + iiY * 3 * 4)
                                    vertexIndex1 = a.ReadInt32()
                                    vertexIndex2 = a.ReadInt32()
                                    vertexIndex3 = a.ReadInt32()
                                    CheckVertexIndex(vertexIndex1, numVertices)
                                    CheckVertexIndex(vertexIndex2, numVertices)
                                    CheckVertexIndex(vertexIndex3, numVertices)
                                    ' Without normals, vertex n starts 12 times n bytes in, so
                                    ' vertex 5 starts at position1 + 60.
                                    a.R15jTH0H4(position1 + CLng(vertexIndex1) * 3 * 4)
                                    Dim vert11 As New Vertex3D(a.ReadDouble(), a.ReadDouble(), a.ReadDouble())
                                    a.R15jTH0H4(position1 + CLng(vertexIndex2) * 3 * 4)
                                    Dim vert21 As New Vertex3D(a.ReadDouble(), a.ReadDouble(), a.ReadDouble())
                                    a.R15jTH0H4(position1 + CLng(vertexIndex3) * 3 * 4)
                                    Dim vert31 As New Vertex3D(a.ReadDouble(), a.ReadDouble(), a.ReadDouble())
                                    Dim tri1 As New Triangle3D(vert11, vert21, vert31)
                                    tritri1.Add(tri1)
                                Next
                                ' kZA8rBuyP receives the file actor key, matching the with-normals
                                ' branch.
                                If actorMap Is Nothing Then
                                    referenceGeometry.Actors.kZA8rBuyP(actorKey, tritri1, tritri1.Count)
                                Else
                                    actor = referenceGeometry.Actors.Add(tritri1, tritri1.Count)
                                    actorMap.Add(actorKey, actor.uJ80BVyeZ())
                                End If
                            End If
                            ' Restores the position read after the group header, since the vertex
                            ' reads left the stream inside the data blocks.
                            a.R15jTH0H4(position3)
                        Next
                        '     ##################################################################
                        '     #                          Instance Information
                        '     ##################################################################

                        isInstance = a.ReadBoolean()
                        If (isInstance) Then
                            Dim numInstanceNames As Integer = a.ReadInt32()
                            For iii As Integer = 1 To numInstanceNames
                                instanceName = a.fYgW8dupu()
                                actorKey = a.ReadInt32()
                            Next
                        End If

                    Case Else
                        ' For any other id, a.RqTF9GWlD receives a message naming the id, and no
                        ' section body is read here.
                        a.RqTF9GWlD("Unknown geometryID Version: " & sectionId.ToString())

                End Select
            Next
            '
            Call SharedGeometryArrays.SetInstanceVerticesSize(initialVerticesCount * verticesCountMarker)
            ' Example without normals: a largest item of 100 triangles gives 300, so both vertex
            ' sizes are 900. With normals anywhere in the stream they are 1800.
            Call SharedGeometryArrays.SetInstanceVerticesSingleSize(initialVerticesCount * verticesCountMarker)
            ' Normals are sized at 3 values per vertex whatever the marker is, so 300 gives 900 in
            ' both cases.
            Call SharedGeometryArrays.SetInstanceNormalsSize(initialVerticesCount * 3)
            Call SharedGeometryArrays.SetInstanceNormalsSingleSize(initialVerticesCount * 3)
            ' One index per vertex, since the count already assumes no shared vertices.
            Call SharedGeometryArrays.SetInstanceIndicesIntegerSize(initialVerticesCount)
            ' The largest count is always a multiple of 3, so the division is exact: 300 gives
            ' 400.
            Call SharedGeometryArrays.SetInstanceIndicesIntegerHelperSize(CInt(initialVerticesCount / 3 * 4))
            Call SharedGeometryArrays.SetInstanceIndicesUIntegerSize(initialVerticesCount)
            ' The faces size comes from markerGeo alone, not from the triangle count.
            Call SharedGeometryArrays.SetInstanceFacesIntegerSize(markerGeo)
            '
            Return referenceGeometryKeyMap
        End Function

        ''' <summary>
        ''' With b Nothing, every geometry is listed. Otherwise a geometry is listed only when some
        ''' model's ReferenceGeometry has the same Key. The order follows this collection, not the
        ''' models.
        ''' </summary>
        Friend Sub Save(a As StreamSectionWriter, b As ModelCollection)
            '
            Dim referenceGeometryItems As New List(Of ReferenceGeometryBase)
            '
            Dim geoitm As ReferenceGeometryBase
            If b Is Nothing Then
                For Each geoitm In Me
                    referenceGeometryItems.Add(geoitm)
                Next
            Else
                Dim model As Model
                For Each geoitm In Me
                    '
                    For Each model In b
                        ' Exit For stops at the first matching model, so a geometry used by
                        ' several models is listed once.
                        If model.ReferenceGeometry IsNot Nothing AndAlso model.ReferenceGeometry.Key = geoitm.Key Then

                            referenceGeometryItems.Add(geoitm)
                            Exit For

                        End If
                    Next
                    '
                Next
            End If

            ' The count goes first, matching the section count that Load reads before any section.
            Call a.WriteInt32(referenceGeometryItems.Count)
            '
            For Each referenceGeometryItem As ReferenceGeometryBase In referenceGeometryItems
                '
                If TypeOf referenceGeometryItem Is ReferenceGeometry3D Then
                    '
                    Dim refgeo3 As ReferenceGeometry3D
                    refgeo3 = DirectCast(referenceGeometryItem, ReferenceGeometry3D)
                    '
                    Dim triangleCount As Integer
                    triangleCount = refgeo3.TriangleCount
                    ' Each geometry is written as section 48, one of the ids Load reads with the
                    ' item format.
                    Dim strmL05 As New StreamSectionWriter(48, a)
                    '
                    With strmL05
                        '
                        .WriteInt32(referenceGeometryItem.Key.Value)
                        ' The unit is written as its integer value, which Load casts back to
                        ' DimensionalUnitName.
                        .WriteInt32(CInt(referenceGeometryItem.LengthUnit.UnitName))
                        .WriteBoolean(refgeo3.VerticesHaveNormals)
                        '
                        .WriteInt32(refgeo3.RqTF9GWlD().a1ArJoTvt())

                        For Each refItemGeometry0 As BoundingBoxGeometry.IBoundingBoxBuilder In refgeo3.RqTF9GWlD()
                            '
                            Dim refItemGeometry0Item As MeshExport.FaceGroupMeshWriter
                            ' An item that is already a FaceGroupMeshWriter, as the Compressed
                            ' storage kind keeps it, is written directly. Any other item is copied
                            ' into a new writer first.
                            If TypeOf refItemGeometry0 Is MeshExport.FaceGroupMeshWriter Then
                                refItemGeometry0Item = DirectCast(refItemGeometry0, MeshExport.FaceGroupMeshWriter)
                            Else
                                refItemGeometry0Item = New MeshExport.FaceGroupMeshWriter()
                                ' The copy carries the item's KeyValue, so a Load that keeps file
                                ' keys restores the same item key.
                                refItemGeometry0Item.KeyValue = refItemGeometry0.KeyValue
                                '
                                If refItemGeometry0.VerticiesHaveNormals Then
                                    Dim faces01 As Triangle3DWithNormalsCollection
                                    faces01 = refItemGeometry0.ReadTrianglesWithNormals()
                                    refItemGeometry0Item.fYgW8dupu(faces01, faces01.Count)
                                Else
                                    Dim faces0 As Triangle3DCollection
                                    faces0 = refItemGeometry0.ReadTriangles()
                                    refItemGeometry0Item.Ng3pgGHIA(faces0, faces0.Count)
                                End If
                            End If
                            '
                            refItemGeometry0Item.WriteSections(strmL05)
                        Next

                        ' Load reads this as numInstances, after all the items.
                        .WriteInt32(refgeo3.Actors.Count)
                        '
                        Dim actorx As Actor3D
                        Dim markermx As Integer
                        For Each actorx In refgeo3.Actors
                            '
                            .WriteInt32(actorx.uJ80BVyeZ())
                            .WriteInt32(actorx.GeometryItemkey.Value)
                            .WriteBoolean(actorx.HasTransformation)
                            '
                            If actorx.HasTransformation Then
                                '
                                For markermx = 0 To 15
                                    ' Elements 0 to 15 are written in index order, which is the
                                    ' order Load fills data2.
                                    .Uypnvx1pu(actorx.TransformationMatrix(markermx))
                                Next
                            End If
                        Next
                    End With
                    '
                    Call strmL05.R15jTH0H4()
                End If
            Next
        End Sub
#End Region


        ''' <summary>
        ''' Only Geometry3D is supported. Any other type returns Nothing and adds nothing.
        ''' </summary>
        Public Overloads Function Add(type As ReferenceGeometryType,
                                      lengthUnit As Units.LengthUnit,
                                      verticesHaveNormals As Boolean) As ReferenceGeometryBase

            ' Only Geometry3D produces an object. For any other type geo stays Nothing and the
            ' collection is left unchanged.
            Dim geo As ReferenceGeometryBase
            Select Case type
                Case ReferenceGeometryType.Geometry3D
                    geo = New ReferenceGeometry3D(Me, lengthUnit, verticesHaveNormals)
                Case Else
                    geo = Nothing
            End Select
            '
            If geo Is Nothing Then
                Return Nothing
            Else
                ' geo is typed ReferenceGeometryBase, so this calls the base collection's Add of
                ' one item, not this overload.
                Call Add(geo)
                Return geo
            End If
        End Function



        Public ReadOnly Property Cube As Cube
            Get
                ' Nothing once Dispose has run.
                Return parent_Cube
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property


#Region "Methods (Dispose)"

        ''' <summary>
        ''' A second call returns at once. Each geometry is released before Clear, since after Clear
        ''' this collection no longer reaches them.
        ''' </summary>
        Friend Sub Dispose()
            ' A second call returns at once.
            If (IsDisposed) Then
                Return
            End If
            ' Every geometry gets R15jTH0H4 while the collection is still intact. Clear runs only
            ' after the loop, so the collection is not changed during enumeration.
            For Each referencegeometry1 As ReferenceGeometryBase In Me
                Call referencegeometry1.R15jTH0H4()
            Next
            Call Clear()
            parent_Cube = Nothing
            ' The flag is set last. If releasing a geometry throws, it stays False, and a later
            ' Dispose starts again from the first geometry.
            _disposed = True
        End Sub

#End Region

#End Region


#Region "Methods (Helper)"

        Private Sub CheckDisposed()
            ' The message carries this type's full name.
            If IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub

        ''' <summary>
        ''' Valid indices run from 0 to count - 1.
        ''' </summary>
        Private Shared Sub CheckVertexIndex(index As Integer, count As Integer)
            ' With a count of 0 every index fails. A vertex block of 5 values without normals
            ' gives 5 \ 3 = 1 vertex, so only index 0 passes.
            If index < 0 OrElse index >= count Then
                Throw New System.IO.InvalidDataException("Vertex index out of range.")
            End If
        End Sub

#End Region

    End Class

End Namespace
