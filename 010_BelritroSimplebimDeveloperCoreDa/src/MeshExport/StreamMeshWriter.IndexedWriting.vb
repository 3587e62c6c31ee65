' Writes a triangle mesh into the writer's encoded streams after merging repeated coordinates.
' Each routine first walks the flat coordinate array and builds two things: a table from
' coordinate value to a compact index, and a map from input vertex number to that index. It then
' sets the counts, creates streams sized from them, and writes triangle indices, coordinates and
' any extra per-entry indices. Counts must be set before the Create calls, since those calls read
' them back through the Get methods. The submesh entry points forward to the mixed routines with
' no separate normal data.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
    Partial Friend NotInheritable Class StreamMeshWriter
        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

        ''' <summary>
        ''' Expects six doubles per input vertex, the position followed by the normal. Positions and
        ''' normals are deduplicated independently, so each triangle corner gets one index into the
        ''' position list and one into the normal list.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedTrianglesWithNormals(ByVal vertexData() As Double, ByVal triangleIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer)
            Dim nextVertexIndex As Integer
            Dim nextNormalIndex As Integer
            Dim vertex As Vertex3D
            Dim normal As VertexNormal3D
            Dim vertexIndices As Dictionary(Of Vertex3D, Integer)
            Dim vertexMap As Dictionary(Of Integer, Integer)
            Dim vertices As List(Of Vertex3D)
            Dim normalIndices As Dictionary(Of VertexNormal3D, Integer)
            Dim normalMap As Dictionary(Of Integer, Integer)
            Dim normals As List(Of VertexNormal3D)
            Dim position As Integer
            Dim lastVertexPosition As Integer
            Dim lastIndexPosition As Integer

            SetTriangleCount(triangleCount)
            vertexIndices = New Dictionary(Of Vertex3D, Integer)
            vertexMap = New Dictionary(Of Integer, Integer)
            vertices = New List(Of Vertex3D)
            normalIndices = New Dictionary(Of VertexNormal3D, Integer)
            normalMap = New Dictionary(Of Integer, Integer)
            normals = New List(Of VertexNormal3D)

            ' Example: vertexCount 3 gives 17, so position takes 0, 6 and 12, and position \ 6
            ' yields input vertices 0, 1 and 2. If vertex 2 repeats vertex 0's position, vertexMap
            ' becomes 0→0, 1→1, 2→0 and vertices holds two entries. A zero count gives -1 and
            ' skips the loop.
            lastVertexPosition = vertexCount * 6 - 1
            For position = 0 To lastVertexPosition Step 6
                vertex = New Vertex3D(vertexData(position), vertexData(position + 1), vertexData(position + 2))
                ' Whether two coordinates merge depends on how Vertex3D compares and hashes as a
                ' dictionary key. A first occurrence takes the next free index, so indices follow
                ' first-appearance order.
                If vertexIndices.ContainsKey(vertex) Then
                    vertexMap.Add(position \ 6, vertexIndices(vertex))
                Else
                    vertexIndices.Add(vertex, nextVertexIndex)
                    vertexMap.Add(position \ 6, nextVertexIndex)
                    vertices.Add(vertex)
                    nextVertexIndex += 1
                End If

                normal = New VertexNormal3D(vertexData(position + 3), vertexData(position + 4), vertexData(position + 5))
                If normalIndices.ContainsKey(normal) Then
                    normalMap.Add(position \ 6, normalIndices(normal))
                Else
                    normalIndices.Add(normal, nextNormalIndex)
                    normalMap.Add(position \ 6, nextNormalIndex)
                    normals.Add(normal)
                    nextNormalIndex += 1
                End If
            Next

            ' The counts come from the merge tables, not from vertexCount, so stream sizes match
            ' the merged entries.
            CreateFaceIndexStreams(triangleCount, CountVertexIndexMap(vertexIndices), CountNormalVertexMap(normalIndices))
            SetVertexCount(CountVertices(vertices))
            ' The merged normal count is stored as the unique vertex count and read back on the
            ' next line, so this call must come first.
            SetUniqueVertexCount(CountNormals(normals))
            CreateCoordinateStreams(GetVertexCount(), GetUniqueVertexCount())

            lastIndexPosition = triangleCount * 3 - 1
            For position = 0 To lastIndexPosition Step 3
                ' Each triangle index must be an input vertex number below vertexCount, or the map
                ' lookup throws KeyNotFoundException. The DirectCast also requires indexStream to
                ' be a ContiguousMemoryStream.
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexMap(triangleIndices(position)))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexMap(triangleIndices(position + 1)))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexMap(triangleIndices(position + 2)))
                WriteValue(DirectCast(normalIndexStream, ContiguousMemoryStream), normalEncoding, normalMap(triangleIndices(position)))
                WriteValue(DirectCast(normalIndexStream, ContiguousMemoryStream), normalEncoding, normalMap(triangleIndices(position + 1)))
                WriteValue(DirectCast(normalIndexStream, ContiguousMemoryStream), normalEncoding, normalMap(triangleIndices(position + 2)))
            Next

            ' The list is in first-appearance order, which is the order the compact indices
            ' written above refer to.
            For Each vertex In vertices
                WriteDouble2(vertexStream, vertex.X)
                WriteDouble2(vertexStream, vertex.Y)
                WriteDouble2(vertexStream, vertex.Z)
            Next

            For Each normal In normals
                ' When the check fails, (1, 0, 0) is written instead, so every normal still takes
                ' three doubles and the normal indices stay aligned.
                If IsValidNormal(normal.Xn, normal.Yn, normal.Zn) Then
                    WriteDouble2(normalStream, normal.Xn)
                    WriteDouble2(normalStream, normal.Yn)
                    WriteDouble2(normalStream, normal.Zn)
                Else
                    WriteDouble2(normalStream, 1.0)
                    WriteDouble2(normalStream, 0.0)
                    WriteDouble2(normalStream, 0.0)
                End If
            Next

            vertexIndices = Nothing
            vertexMap = Nothing
            vertices = Nothing
            normalIndices = Nothing
            normalMap = Nothing
            normals = Nothing
        End Sub

        ''' <summary>
        ''' Passes Nothing for the normal data and 0 for the normal count. WriteIndexedMixed
        ''' therefore skips its normal pass and resolves non-negative corner entries through
        ''' vertexMap.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedSubmesh(ByVal vertexData() As Double, ByVal triangleIndices() As Integer, ByVal normalIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal mode As Integer)
            WriteIndexedMixed(vertexData, triangleIndices, normalIndices, Nothing, vertexCount, triangleCount, mode, 0)
        End Sub

        ''' <summary>
        ''' Forwards in the same way, with no separate normal data and a zero normal count.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedSubmeshWithNormals(ByVal vertexData() As Double, ByVal triangleIndices() As Integer, ByVal normalIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal mode As Integer)
            WriteIndexedMixedWithNormals(vertexData, triangleIndices, normalIndices, Nothing, vertexCount, triangleCount, mode, 0)
        End Sub

        ''' <summary>
        ''' Expects three doubles per vertex. Optional normal vectors share one table and list with
        ''' the positions, so a normal equal to a position reuses its index and both end up in
        ''' vertexStream. The mode value controls how many normalIndices entries are written.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedMixed(ByVal vertexData() As Double, ByVal triangleIndices() As Integer, ByVal normalIndices() As Integer, ByVal normalData() As Double, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal mode As Integer, ByVal normalCount As Integer)
            Dim nextIndex As Integer
            Dim point As Vertex3D
            Dim pointIndices As Dictionary(Of Vertex3D, Integer)
            Dim vertexMap As Dictionary(Of Integer, Integer)
            Dim normalMap As Dictionary(Of Integer, Integer)
            Dim points As List(Of Vertex3D)
            Dim position As Integer
            Dim lastVertexPosition As Integer
            Dim lastNormalPosition As Integer
            Dim lastIndexPosition As Integer
            Dim lastCornerPosition As Integer
            Dim normalIndex As Integer

            SetTriangleCount(triangleCount)
            ' The mode value is stored as the skipped count. It later sizes the corner index
            ' stream and bounds the loop over normalIndices.
            SetSkippedCount(mode)
            pointIndices = New Dictionary(Of Vertex3D, Integer)
            vertexMap = New Dictionary(Of Integer, Integer)
            normalMap = New Dictionary(Of Integer, Integer)
            points = New List(Of Vertex3D)

            lastVertexPosition = vertexCount * 3 - 1
            For position = 0 To lastVertexPosition Step 3
                point = New Vertex3D(vertexData(position), vertexData(position + 1), vertexData(position + 2))
                If pointIndices.ContainsKey(point) Then
                    vertexMap.Add(position \ 3, pointIndices(point))
                Else
                    pointIndices.Add(point, nextIndex)
                    vertexMap.Add(position \ 3, nextIndex)
                    points.Add(point)
                    nextIndex += 1
                End If
            Next

            ' nextIndex continues from the position pass, so new normals are numbered after the
            ' positions. For example, with two unique positions, a new normal gets index 2.
            If normalCount > 0 Then
                lastNormalPosition = normalCount * 3 - 1
                For position = 0 To lastNormalPosition Step 3
                    point = New Vertex3D(normalData(position), normalData(position + 1), normalData(position + 2))
                    If pointIndices.ContainsKey(point) Then
                        normalMap.Add(position \ 3, pointIndices(point))
                    Else
                        pointIndices.Add(point, nextIndex)
                        normalMap.Add(position \ 3, nextIndex)
                        points.Add(point)
                        nextIndex += 1
                    End If
                Next
            End If

            ' The combined count of positions and normals sizes the face index stream, since
            ' triangle indices address that shared list.
            CreateFaceIndexStreams(triangleCount, CountVertices(points), 0)
            SetVertexCount(CountVertices(points))
            SetUniqueVertexCount(0)
            ' The skipped count is read back here, which depends on the SetSkippedCount call made
            ' at the start.
            CreateCornerIndexStreams(GetSkippedCount(), CountVertices(points), 0)
            CreateCoordinateStreams(GetVertexCount(), GetUniqueVertexCount())

            lastIndexPosition = triangleCount * 3 - 1
            For position = 0 To lastIndexPosition Step 3
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexMap(triangleIndices(position)))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexMap(triangleIndices(position + 1)))
                WriteValue(DirectCast(indexStream, ContiguousMemoryStream), indexEncoding, vertexMap(triangleIndices(position + 2)))
            Next

            ' Any merged normals follow the positions in this list, so they are written to
            ' vertexStream as ordinary coordinates.
            For Each point In points
                WriteDouble2(vertexStream, point.X)
                WriteDouble2(vertexStream, point.Y)
                WriteDouble2(vertexStream, point.Z)
            Next

            ' normalIndices is read once per entry counted by GetSkippedCount(), not once per triangle
            ' index.
            lastCornerPosition = GetSkippedCount() - 1
            For position = 0 To lastCornerPosition
                normalIndex = normalIndices(position)
                ' Negative entries are written unchanged and never looked up. Non-negative entries
                ' are input numbers that still need remapping to compact indices.
                If normalIndex >= 0 Then
                    ' With normal data, an entry numbers a normal; without it, the same value
                    ' numbers an input vertex. The choice of map therefore depends on normalCount
                    ' and not on the entry itself.
                    If normalCount <> 0 Then
                        WriteValue(DirectCast(faceIndexStream, ContiguousMemoryStream), faceEncoding, normalMap(normalIndices(position)))
                    Else
                        WriteValue(DirectCast(faceIndexStream, ContiguousMemoryStream), faceEncoding, vertexMap(normalIndices(position)))
                    End If
                Else
                    WriteValue(DirectCast(faceIndexStream, ContiguousMemoryStream), faceEncoding, normalIndex)
                End If
            Next

            ' The merge tables and point list are local to this call. Clearing them here ends
            ' their use once every stream has been written.
            pointIndices = Nothing
            vertexMap = Nothing
            points = Nothing
        End Sub

    End Class
End Namespace
