' Writes triangle meshes into in-memory streams as a table of distinct vertices plus index lists,
' with an optional table of distinct normals and its own normal index list. Each write method
' first walks its input and gives every distinct vertex (and, with normals, every distinct normal)
' a zero-based number in first-seen order. It then sets up the streams through
' CreateFaceIndexStreams and CreateCoordinateStreams. After that it writes three indices per
' triangle and three doubles per table entry. The stream fields are shared state: the write
' methods fill them after the create calls, and Close releases and clears them, after which
' HasNormals returns False.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
    ' ****************************************************************************************************************************
    Partial Friend NotInheritable Class StreamMeshWriter : Inherits BoundingBoxGeometry.BoundingBoxBuilderBase
        ' ----------------------------------------------------------------------------------------------------------------------------
        ' Close streams ----------------------------------------------------------------------------------------------------------
        ' ----------------------------------------------------------------------------------------------------------------------------
        Friend Overrides Sub Close()
            ' The whole body is skipped while isOpen is set, so a second Close does nothing.
            ' Each field is set to Nothing right after it is closed, so no stream is closed twice.
            If Not isOpen Then
                CloseStream(vertexStream)
                vertexStream = Nothing
                CloseStream(indexStream)
                indexStream = Nothing
                ' normalStream and normalIndexStream are closed as a pair, and only when normalStream exists.
                ' If normalIndexStream is ever created without normalStream, this block will not close it.
                If normalStream IsNot Nothing Then
                    CloseStream(normalStream)
                    normalStream = Nothing
                    CloseStream(normalIndexStream)
                    normalIndexStream = Nothing
                End If
                ' faceIndexStream and headerStream are each checked on their own, so either one
                ' may be absent without affecting the other closes.
                If faceIndexStream IsNot Nothing Then
                    CloseStream(faceIndexStream)
                    faceIndexStream = Nothing
                End If
                If headerStream IsNot Nothing Then
                    CloseStream(headerStream)
                    headerStream = Nothing
                End If
            End If
        End Sub
        ' ----------------------------------------------------------------------------------------------------------------------------
        Friend Overrides Function HasNormals() As Boolean
            ' This is true only until Close runs, because Close sets normalStream to Nothing.
            Return normalStream IsNot Nothing
        End Function
        ' ----------------------------------------------------------------------------------------------------------------------------
        Friend Function VertexCount() As Int32
            ' Returns the stored field directly, while the write methods record their counts
            ' through SetVertexCount and read them back with GetVertexCount.
            Return m_VertexCount
        End Function
        ' ----------------------------------------------------------------------------------------------------------------------------
        Friend Function NormalCount() As Int32
            ' Returns m_NormalCount as stored; WriteTrianglesWithNormals records its distinct
            ' normal count through SetUniqueVertexCount instead.
            Return m_NormalCount
        End Function
        ' ----------------------------------------------------------------------------------------------------------------------------
        ' Indexed mesh -----------------------------------------------------------------------------------------------------------
        ' ----------------------------------------------------------------------------------------------------------------------------
        Friend Overrides Sub WriteTriangles(ByVal triangles As IEnumerable(Of Triangle3D), ByVal triangleCount As Int32)

            ' Calculate number of vertices and build a vertex index
            Dim vertexCount As Int32, triangle As Triangle3D, vertex As Vertex3D, vertexIndex As Dictionary(Of Vertex3D, Int32), vertexList As List(Of Vertex3D)
            ' Both collections grow together: vertexList holds each distinct vertex at the
            ' position equal to its dictionary value, so list order is the order of the vertex
            ' table written below.
            vertexIndex = New Dictionary(Of Vertex3D, Int32)
            vertexList = New List(Of Vertex3D)
            ' Resets the triangle count before the pass; CreateFaceIndexStreams then receives
            ' GetTriangleCount() as the count for the header.
            SetTriangleCount(0)

            ' The triangles sequence is enumerated twice, here and when the indices are written,
            ' so it must yield the same triangles both times; a vertex first seen on the second
            ' pass makes vertexIndex.Item throw KeyNotFoundException. For triangles (A,B,C) and
            ' (B,C,D) this pass numbers A=0, B=1, C=2, D=3.
            For Each triangle In triangles
                ' Called once per triangle, before that triangle's vertices are numbered.
                jvRYSrLWTg()
                ' Equality of Vertex3D as a dictionary key decides which vertices share an index;
                ' keys already present are skipped, so Add never sees a duplicate.
                If Not vertexIndex.ContainsKey(triangle.Vertex1) Then
                    vertexIndex.Add(triangle.Vertex1, vertexCount)
                    vertexList.Add(triangle.Vertex1)
                    vertexCount = vertexCount + 1
                End If
                If Not vertexIndex.ContainsKey(triangle.Vertex2) Then
                    vertexIndex.Add(triangle.Vertex2, vertexCount)
                    vertexList.Add(triangle.Vertex2)
                    vertexCount = vertexCount + 1
                End If
                If Not vertexIndex.ContainsKey(triangle.Vertex3) Then
                    vertexIndex.Add(triangle.Vertex3, vertexCount)
                    vertexList.Add(triangle.Vertex3)
                    vertexCount = vertexCount + 1
                End If
            Next

            ' Write stream header
            CreateFaceIndexStreams(GetTriangleCount(), vertexIndex.Count, 0)

            ' Write the list of vertices
            SetVertexCount(vertexList.Count)
            ' The second argument is 0 here and in WriteIndexedTriangles, and the distinct normal
            ' count in WriteTrianglesWithNormals. The writes below depend on the create calls
            ' having assigned indexStream and vertexStream.
            CreateCoordinateStreams(GetVertexCount(), 0)
            Dim writer As BinaryWriter
            writer = New BinaryWriter(DirectCast(indexStream, Stream))
            ' Each triangle becomes three indices in its own vertex order, so winding is kept;
            ' with the example above the stream receives 0,1,2,1,2,3.
            For Each triangle In triangles
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexIndex.Item(triangle.Vertex1))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexIndex.Item(triangle.Vertex2))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexIndex.Item(triangle.Vertex3))
            Next
            ' Vertex table: three doubles per distinct vertex in index order, so the four vertices
            ' of the example give 12 doubles, and index n refers to doubles 3n to 3n+2.
            For Each vertex In vertexList
                DirectCast(vertexStream, ContiguousMemoryStream).WriteDouble(vertex.X)
                DirectCast(vertexStream, ContiguousMemoryStream).WriteDouble(vertex.Y)
                DirectCast(vertexStream, ContiguousMemoryStream).WriteDouble(vertex.Z)
            Next
            ' Clean up
            vertexIndex = Nothing
            vertexList = Nothing
        End Sub
        ' ----------------------------------------------------------------------------------------------------------------------------
        ' Indexed mesh with normals ----------------------------------------------------------------------------------------------
        ' ----------------------------------------------------------------------------------------------------------------------------
        Friend Overrides Sub WriteTrianglesWithNormals(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal triangleCount As Int32)

            ' Calculate number of vertices and normals and build a vertex and normal index
            Dim vertexCount As Int32, normalCount As Int32, triangle As Triangle3DWithNormals, vertex As Vertex3DWithNormal, normal As VertexNormal3D, vertexIndex As Dictionary(Of Vertex3DWithNormal, Int32), normalIndex As Dictionary(Of VertexNormal3D, Int32), vertexList As List(Of Vertex3DWithNormal), normalList As List(Of VertexNormal3D)
            ' Vertices are keyed by the whole Vertex3DWithNormal, while normals get their own
            ' dictionary. Positions and normals are therefore numbered independently, and one
            ' normal entry can serve many vertices.
            vertexIndex = New Dictionary(Of Vertex3DWithNormal, Int32)
            vertexList = New List(Of Vertex3DWithNormal)
            normalIndex = New Dictionary(Of VertexNormal3D, Int32)
            normalList = New List(Of VertexNormal3D)
            SetTriangleCount(0)

            ' As in WriteTriangles, the sequence is read twice and must give the same triangles in
            ' the same order both times.
            For Each triangle In triangles
                jvRYSrLWTg()
                If Not vertexIndex.ContainsKey(triangle.Vertex1) Then
                    vertexIndex.Add(triangle.Vertex1, vertexCount)
                    vertexList.Add(triangle.Vertex1)
                    vertexCount = vertexCount + 1
                End If
                If Not vertexIndex.ContainsKey(triangle.Vertex2) Then
                    vertexIndex.Add(triangle.Vertex2, vertexCount)
                    vertexList.Add(triangle.Vertex2)
                    vertexCount = vertexCount + 1
                End If
                If Not vertexIndex.ContainsKey(triangle.Vertex3) Then
                    vertexIndex.Add(triangle.Vertex3, vertexCount)
                    vertexList.Add(triangle.Vertex3)
                    vertexCount = vertexCount + 1
                End If
                ' Normals are numbered by first appearance across all triangles; if the three
                ' vertices of a triangle share one normal N, N gets 0 and that triangle's three
                ' normal indices are 0,0,0.
                vertex = triangle.Vertex1
                If Not normalIndex.ContainsKey(vertex.Normal) Then
                    normalIndex.Add(vertex.Normal, normalCount)
                    normalList.Add(vertex.Normal)
                    normalCount = normalCount + 1
                End If
                vertex = triangle.Vertex2
                If Not normalIndex.ContainsKey(vertex.Normal) Then
                    normalIndex.Add(vertex.Normal, normalCount)
                    normalList.Add(vertex.Normal)
                    normalCount = normalCount + 1
                End If
                vertex = triangle.Vertex3
                If Not normalIndex.ContainsKey(vertex.Normal) Then
                    normalIndex.Add(vertex.Normal, normalCount)
                    normalList.Add(vertex.Normal)
                    normalCount = normalCount + 1
                End If
            Next

            ' Write stream header
            CreateFaceIndexStreams(triangleCount, vertexIndex.Count, normalIndex.Count)

            ' Write the list of vertices
            SetVertexCount(vertexList.Count)

            ' Write the list of normals
            SetUniqueVertexCount(normalList.Count)
            ' Write the list of facets
            CreateCoordinateStreams(GetVertexCount(), GetUniqueVertexCount())
            ' For each triangle, three vertex indices go to indexStream and three normal indices go
            ' to normalIndexStream. The two index streams must stay the same length and in the same
            ' order.
            For Each triangle In triangles
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexIndex.Item(triangle.Vertex1))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexIndex.Item(triangle.Vertex2))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexIndex.Item(triangle.Vertex3))
                ' Normal indices use normalEncoding rather than indexEncoding, so the two index
                ' streams may be encoded differently.
                WriteValue(DirectCast(normalIndexStream, ContiguousMemoryStream), normalEncoding, normalIndex.Item(triangle.Vertex1.Normal))
                WriteValue(DirectCast(normalIndexStream, ContiguousMemoryStream), normalEncoding, normalIndex.Item(triangle.Vertex2.Normal))
                WriteValue(DirectCast(normalIndexStream, ContiguousMemoryStream), normalEncoding, normalIndex.Item(triangle.Vertex3.Normal))
            Next
            ' Write the list of vertices and normals
            For Each vertex In vertexList
                DirectCast(vertexStream, ContiguousMemoryStream).WriteDouble(vertex.X)
                DirectCast(vertexStream, ContiguousMemoryStream).WriteDouble(vertex.Y)
                DirectCast(vertexStream, ContiguousMemoryStream).WriteDouble(vertex.Z)
            Next
            ' Entry n of the normal table is the normal that was numbered n in the first pass,
            ' matching the indices already written to normalIndexStream.
            For Each normal In normalList
                ' When IsValidNormal rejects a normal, (1, 0, 0) is written in its slot. The slot is
                ' still filled, so the normal count in the header and the normal indices already
                ' written stay valid.
                If IsValidNormal(normal.Xn, normal.Yn, normal.Zn) Then
                    DirectCast(normalStream, ContiguousMemoryStream).WriteDouble(normal.Xn)
                    DirectCast(normalStream, ContiguousMemoryStream).WriteDouble(normal.Yn)
                    DirectCast(normalStream, ContiguousMemoryStream).WriteDouble(normal.Zn)
                Else
                    DirectCast(normalStream, ContiguousMemoryStream).WriteDouble(1.0)
                    DirectCast(normalStream, ContiguousMemoryStream).WriteDouble(0.0)
                    DirectCast(normalStream, ContiguousMemoryStream).WriteDouble(0.0)
                End If
            Next
            ' Clean up
            vertexIndex = Nothing
            vertexList = Nothing
            normalIndex = Nothing
            normalList = Nothing
        End Sub
        ' ----------------------------------------------------------------------------------------------------------------------------
        ' Indexed triangle mesh with double coordinates --------------------------------------------------------------------------
        ' ----------------------------------------------------------------------------------------------------------------------------
        Friend Overrides Sub WriteIndexedTriangles(ByVal coordinates As Double(), ByVal indices As Int32(), ByVal vertexCount As Int32, ByVal triangleCount As Int32)
            ' coordinates is a flat x,y,z array, so vertex k occupies coordinates(3k) to
            ' coordinates(3k+2) and vertexCount*3 entries are read; indices holds three vertex
            ' positions per triangle.
            Dim uniqueCount As Int32, vertex As Vertex3D, vertexIndex As Dictionary(Of Vertex3D, Int32), indexMap As Dictionary(Of Int32, Int32), vertexList As List(Of Vertex3D), i As Int32, vx As Double, vy As Double, vz As Double
            ' The triangle count comes straight from the caller here, and the header below
            ' receives the same value.
            SetTriangleCount(triangleCount)
            vertexIndex = New Dictionary(Of Vertex3D, Int32)
            ' indexMap translates an input vertex position to its deduplicated number, because the
            ' input indices refer to positions in coordinates, not to entries of vertexList.
            indexMap = New Dictionary(Of Int32, Int32)
            vertexList = New List(Of Vertex3D)

            ' Build a vertex index
            For i = 0 To vertexCount * 3 - 1 Step 3
                ' With vertexCount 0 the loop bound is -1 and nothing is read. Example: three
                ' input vertices where vertex 2 repeats vertex 0 give indexMap {0:0, 1:1, 2:0} and
                ' two unique vertices.
                vx = coordinates(i)
                vy = coordinates(i + 1)
                vz = coordinates(i + 2)
                vertex = New Vertex3D(vx, vy, vz)
                If Not vertexIndex.ContainsKey(vertex) Then
                    vertexIndex.Add(vertex, uniqueCount)
                    ' i \ 3 is the input vertex position. Every position gets an entry: the new
                    ' number when the vertex is first seen, the existing number otherwise.
                    indexMap.Add(i \ 3, uniqueCount)
                    vertexList.Add(vertex)
                    uniqueCount = uniqueCount + 1
                Else
                    indexMap.Add(i \ 3, vertexIndex.Item(vertex))
                End If
            Next

            ' Write stream header
            CreateFaceIndexStreams(triangleCount, vertexIndex.Count, 0)

            ' Write the list of vertices
            SetVertexCount(vertexList.Count)
            CreateCoordinateStreams(GetVertexCount(), 0)

            ' Write the list of facets
            For i = 0 To triangleCount * 3 - 1 Step 3
                ' Each input index goes through indexMap, so a triangle (0,1,2) from the example
                ' is written as 0,1,0; an index outside 0 to vertexCount-1 has no entry and throws
                ' KeyNotFoundException.
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, indexMap.Item(indices(i)))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, indexMap.Item(indices(i + 1)))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, indexMap.Item(indices(i + 2)))
            Next

            ' Write the list of vertices
            For Each vertex In vertexList
                ' Only distinct vertices are written, so this table can be shorter than the input
                ' coordinates array, and its length matches the count passed to SetVertexCount.
                DirectCast(vertexStream, ContiguousMemoryStream).WriteDouble(vertex.X)
                DirectCast(vertexStream, ContiguousMemoryStream).WriteDouble(vertex.Y)
                DirectCast(vertexStream, ContiguousMemoryStream).WriteDouble(vertex.Z)
            Next

            ' Clean up
            vertexIndex = Nothing
            indexMap = Nothing
            vertexList = Nothing
        End Sub
        ' ----------------------------------------------------------------------------------------------------------------------------
    End Class
    ' ****************************************************************************************************************************
End Namespace
