' Turns interleaved per-vertex data into indexed mesh streams, with positions and normals
' deduplicated separately. Each input vertex is six doubles: a position followed by a normal. The
' single override first numbers each input vertex's position and normal across the main array and
' an optional extra array. It then sizes the output streams through inherited calls, and only
' after that writes triangle corners, unique coordinates, unique normals and the polyline index
' list. The inherited streams and encodings are used by every WriteValue call, so the sizing block
' has to stay ahead of the writing loops.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
    Friend NotInheritable Class TriangleNormalStreamWriter
        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Overrides Sub WriteIndexedMixedWithNormals(vertexData As Double(), triangleIndices As Integer(), polylineIndices As Integer(), extraVertexData As Double(), vertexCount As Integer, triangleCount As Integer, polylineIndexCount As Integer, extraVertexCount As Integer)
            ' Next free unique position number; after both loops it equals the number of unique
            ' positions.
            Dim vertexIndex As Integer = 0
            ' Next free unique normal number, counted independently of positions.
            Dim normalIndex As Integer = 0
            Dim vertex As Vertex3D
            Dim normal As VertexNormal3D
            Dim i As Integer
            Dim index As Integer
            Dim px, py, pz As Double
            Dim nx, ny, nz As Double

            SetTriangleCount(triangleCount)
            SetSkippedCount(polylineIndexCount)
            m_VertexCount = vertexCount

            ' Positions and normals are deduplicated independently. Each has a value-to-number
            ' lookup, a list in first-seen order that becomes the written table, and maps from
            ' input vertex number to unique number for the main and the extra arrays.
            Dim vertexLookup As New Dictionary(Of Vertex3D, Integer)()
            Dim vertexIndexMap As New Dictionary(Of Integer, Integer)()
            Dim extraVertexIndexMap As New Dictionary(Of Integer, Integer)()
            Dim uniqueVertices As New List(Of Vertex3D)()
            Dim normalLookup As New Dictionary(Of VertexNormal3D, Integer)()
            Dim normalIndexMap As New Dictionary(Of Integer, Integer)()
            Dim extraNormalIndexMap As New Dictionary(Of Integer, Integer)()
            Dim uniqueNormals As New List(Of VertexNormal3D)()

            ' i steps through array offsets, so i \ 6 recovers the input vertex number. Example:
            ' positions (0,0,0), (1,0,0), (0,0,0) give vertexIndexMap 0→0, 1→1, 2→0 and two unique
            ' positions.
            For i = 0 To vertexCount * 6 - 1 Step 6
                px = vertexData(i)
                py = vertexData(i + 1)
                pz = vertexData(i + 2)
                vertex = New Vertex3D(px, py, pz)
                ' An equal key reuses the number assigned when it was first seen, so a repeated
                ' position adds no coordinate entry.
                If vertexLookup.ContainsKey(vertex) Then
                    vertexIndexMap.Add(i \ 6, vertexLookup(vertex))
                Else
                    vertexLookup.Add(vertex, vertexIndex)
                    vertexIndexMap.Add(i \ 6, vertexIndex)
                    uniqueVertices.Add(vertex)
                    vertexIndex += 1
                End If

                nx = vertexData(i + 3)
                ny = vertexData(i + 4)
                nz = vertexData(i + 5)
                normal = New VertexNormal3D(nx, ny, nz)
                If normalLookup.ContainsKey(normal) Then
                    normalIndexMap.Add(i \ 6, normalLookup(normal))
                Else
                    normalLookup.Add(normal, normalIndex)
                    normalIndexMap.Add(i \ 6, normalIndex)
                    uniqueNormals.Add(normal)
                    normalIndex += 1
                End If
            Next

            ' Extra vertices share vertexLookup and normalLookup with the main ones. A value
            ' already seen in vertexData keeps its earlier number, and new values continue from
            ' the current counters.
            If extraVertexCount > 0 Then
                For i = 0 To extraVertexCount * 6 - 1 Step 6
                    px = extraVertexData(i)
                    py = extraVertexData(i + 1)
                    pz = extraVertexData(i + 2)
                    vertex = New Vertex3D(px, py, pz)
                    If vertexLookup.ContainsKey(vertex) Then
                        extraVertexIndexMap.Add(i \ 6, vertexLookup(vertex))
                    Else
                        vertexLookup.Add(vertex, vertexIndex)
                        extraVertexIndexMap.Add(i \ 6, vertexIndex)
                        uniqueVertices.Add(vertex)
                        vertexIndex += 1
                    End If

                    nx = extraVertexData(i + 3)
                    ny = extraVertexData(i + 4)
                    nz = extraVertexData(i + 5)
                    normal = New VertexNormal3D(nx, ny, nz)
                    If normalLookup.ContainsKey(normal) Then
                        extraNormalIndexMap.Add(i \ 6, normalLookup(normal))
                    Else
                        normalLookup.Add(normal, normalIndex)
                        extraNormalIndexMap.Add(i \ 6, normalIndex)
                        uniqueNormals.Add(normal)
                        normalIndex += 1
                    End If
                Next
            End If

            ' The unique counts are final only after both loops, which is why the output streams
            ' are created here and not before deduplication.
            CreateFaceIndexStreams(triangleCount, CountVertices(uniqueVertices), CountNormals(uniqueNormals))
            SetVertexCount(CountVertices(uniqueVertices))
            SetUniqueVertexCount(CountNormals(uniqueNormals))
            CreateCornerIndexStreams(GetSkippedCount(), CountVertices(uniqueVertices), CountNormals(uniqueNormals))
            CreateCoordinateStreams(GetVertexCount(), GetUniqueVertexCount())

            ' Each triangle corner is written twice: its position number to indexStream and its
            ' normal number to normalIndexStream, giving both streams three entries per triangle
            ' in the same order. A triangle index missing from the main maps makes the dictionary
            ' indexer throw KeyNotFoundException.
            For i = 0 To triangleCount * 3 - 1 Step 3
                WriteValue(CType(indexStream, ContiguousMemoryStream), indexEncoding, vertexIndexMap(triangleIndices(i)))
                WriteValue(CType(indexStream, ContiguousMemoryStream), indexEncoding, vertexIndexMap(triangleIndices(i + 1)))
                WriteValue(CType(indexStream, ContiguousMemoryStream), indexEncoding, vertexIndexMap(triangleIndices(i + 2)))
                WriteValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding, normalIndexMap(triangleIndices(i)))
                WriteValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding, normalIndexMap(triangleIndices(i + 1)))
                WriteValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding, normalIndexMap(triangleIndices(i + 2)))
            Next

            ' Coordinates are written in first-seen order, which is the order the numbers in the
            ' index maps refer to.
            For Each vertex In uniqueVertices
                WriteDouble2(vertexStream, vertex.X)
                WriteDouble2(vertexStream, vertex.Y)
                WriteDouble2(vertexStream, vertex.Z)
            Next

            For Each normal In uniqueNormals
                ' A normal that fails IsValidNormal is written as the unit X axis. This keeps one
                ' entry per unique normal, so stored normal numbers stay aligned with the table.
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

            ' Polyline entries go to faceIndexStream as position numbers and to headerStream as
            ' normal numbers. Non-negative entries refer to extraVertexData whenever any extra
            ' vertices were given, and to vertexData otherwise.
            For i = 0 To GetSkippedCount() - 1
                index = polylineIndices(i)
                If index >= 0 Then
                    If extraVertexCount <> 0 Then
                        WriteValue(CType(faceIndexStream, ContiguousMemoryStream), faceEncoding, extraVertexIndexMap(polylineIndices(i)))
                        WriteValue(CType(headerStream, ContiguousMemoryStream), faceEncoding, extraNormalIndexMap(polylineIndices(i)))
                    Else
                        WriteValue(CType(faceIndexStream, ContiguousMemoryStream), faceEncoding, vertexIndexMap(polylineIndices(i)))
                        WriteValue(CType(headerStream, ContiguousMemoryStream), faceEncoding, normalIndexMap(polylineIndices(i)))
                    End If
                Else
                    ' Negative entries bypass the maps and are copied unchanged to both streams;
                    ' for example, -1 is written as -1 twice.
                    WriteValue(CType(faceIndexStream, ContiguousMemoryStream), faceEncoding, index)
                    WriteValue(CType(headerStream, ContiguousMemoryStream), faceEncoding, index)
                End If
            Next

            vertexLookup = Nothing
            vertexIndexMap = Nothing
            uniqueVertices = Nothing
            normalLookup = Nothing
            normalIndexMap = Nothing
            uniqueNormals = Nothing
        End Sub
    End Class
End Namespace
