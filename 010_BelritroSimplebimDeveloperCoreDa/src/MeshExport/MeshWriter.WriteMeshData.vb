' Turns interleaved per-vertex position and normal data into an indexed mesh: positions and
' normals are deduplicated separately, and each source vertex is mapped to one unique position
' slot and one unique normal slot. WriteMeshData builds these maps first. It then has the stream
' setup calls create and size the streams, and only then writes triangle indices, unique
' positions, unique normals and the face and edge index lists, so setup must come before every
' write. IsValidNormal decides whether a stored normal is written as is or replaced by a fixed
' vector.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshExport
Partial Friend NotInheritable Class MeshWriter
    Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

    ''' <summary>
    ''' Each vertex takes six doubles in vertexData (x, y, z, then normal x, y, z), and
    ''' extraVertexData uses the same layout. Every entry of triangleIndices, and every non-negative
    ''' entry of faceIndices or edgeIndices, must be a vertex number present in the relevant map, or
    ''' the dictionary lookup throws.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Overrides Sub WriteMeshData _
        ( _
            vertexData As Double(),
            triangleIndices As Integer(),
            faceIndices As Integer(),
            edgeIndices As Integer(),
            extraVertexData As Double(),
            sourceVertexCount As Integer,
            triangleCount As Integer,
            skippedCount As Integer,
            edges As Integer,
            extraVertexCount As Integer
        )

        Dim nextVertexIndex, nextNormalIndex As Integer

        Dim vertex As Vertex3D
        Dim normal As VertexNormal3D

        Dim px,
            py,
            pz,
            nx,
            ny,
            nz As Double

        Dim i As Integer

        SetTriangleCount(triangleCount)
        SetSkippedCount(skippedCount)
        m_VertexCount = sourceVertexCount
        m_NormalCount = edges

        ' Positions and normals are kept in separate maps, so a vertex can share its position with
        ' one vertex and its normal with another. The Integer-keyed maps translate a vertex number
        ' into its unique slot.
        Dim vertexIndexMap As New Dictionary(Of Vertex3D, Integer)()
        Dim vertexIndices As New Dictionary(Of Integer, Integer)()
        Dim extraVertexIndices As New Dictionary(Of Integer, Integer)()
        Dim uniqueVertices As New List(Of Vertex3D)()
        Dim normalIndexMap As New Dictionary(Of VertexNormal3D, Integer)()
        Dim normalIndices As New Dictionary(Of Integer, Integer)()
        Dim extraNormalIndices As New Dictionary(Of Integer, Integer)()
        Dim uniqueNormals As New List(Of VertexNormal3D)()

        ' With sourceVertexCount = 0 the bound is -1 and the loop does not run. With 3 vertices it
        ' is 17, so i takes 0, 6 and 12, and i \ 6 gives vertex numbers 0, 1 and 2.
        Dim lastVertexComponent = sourceVertexCount * 6 - 1
        For i = 0 To lastVertexComponent Step 6
            px = vertexData(i)
            py = vertexData(i + 1)
            pz = vertexData(i + 2)
            vertex = New Vertex3D(px, py, pz)

            ' Equal positions collapse to the first slot handed out. If vertices 0 and 2 share a
            ' position, the map gives 0→0, 1→1, 2→0, and uniqueVertices holds two entries whose
            ' order is the slot order written later.
            If vertexIndexMap.ContainsKey(vertex) Then
                vertexIndices.Add(i \ 6, vertexIndexMap(vertex))
            Else
                vertexIndexMap.Add(vertex, nextVertexIndex)
                vertexIndices.Add(i \ 6, nextVertexIndex)
                uniqueVertices.Add(vertex)
                nextVertexIndex += 1
            End If

            nx = vertexData(i + 3)
            ny = vertexData(i + 4)
            nz = vertexData(i + 5)
            normal = New VertexNormal3D(nx, ny, nz)

            If normalIndexMap.ContainsKey(normal) Then
                normalIndices.Add(i \ 6, normalIndexMap(normal))
            Else
                normalIndexMap.Add(normal, nextNormalIndex)
                normalIndices.Add(i \ 6, nextNormalIndex)
                uniqueNormals.Add(normal)
                nextNormalIndex += 1
            End If
        Next

        ' Extra vertices are numbered from zero in their own maps, but they draw slots from the
        ' same unique lists and counters, so an extra vertex matching a source position reuses
        ' that slot.
        If extraVertexCount > 0 Then
            Dim lastExtraComponent = extraVertexCount * 6 - 1
            For i = 0 To lastExtraComponent Step 6
                px = extraVertexData(i)
                py = extraVertexData(i + 1)
                pz = extraVertexData(i + 2)
                vertex = New Vertex3D(px, py, pz)

                If vertexIndexMap.ContainsKey(vertex) Then
                    extraVertexIndices.Add(i \ 6, vertexIndexMap(vertex))
                Else
                    vertexIndexMap.Add(vertex, nextVertexIndex)
                    extraVertexIndices.Add(i \ 6, nextVertexIndex)
                    uniqueVertices.Add(vertex)
                    nextVertexIndex += 1
                End If

                nx = extraVertexData(i + 3)
                ny = extraVertexData(i + 4)
                nz = extraVertexData(i + 5)
                normal = New VertexNormal3D(nx, ny, nz)

                If normalIndexMap.ContainsKey(normal) Then
                    extraNormalIndices.Add(i \ 6, normalIndexMap(normal))
                Else
                    normalIndexMap.Add(normal, nextNormalIndex)
                    extraNormalIndices.Add(i \ 6, nextNormalIndex)
                    uniqueNormals.Add(normal)
                    nextNormalIndex += 1
                End If
            Next
        End If

        ' Stream creation and sizing use the deduplicated counts and must run before any
        ' WriteValue or WriteDouble2 call below.
        CreateIndexStreams(triangleCount, CountVertices(uniqueVertices), CountNormals(uniqueNormals))
        SetVertexCount(CountVertices(uniqueVertices))
        SetUniqueVertexCount(CountNormals(uniqueNormals))
        CreateFaceStreams(GetSkippedCount(), CountVertices(uniqueVertices), CountNormals(uniqueNormals))
        InitializeStreams(GetVertexCount(), GetUniqueVertexCount())

        Dim lastTriangleIndex = triangleCount * 3 - 1
        ' Each triangle writes three position slots to indexStream and, for the same three
        ' corners, three normal slots to normalIndexStream.
        For i = 0 To lastTriangleIndex Step 3
            WriteValue(indexStream, indexEncoding, vertexIndices(triangleIndices(i)))
            WriteValue(indexStream, indexEncoding, vertexIndices(triangleIndices(i + 1)))
            WriteValue(indexStream, indexEncoding, vertexIndices(triangleIndices(i + 2)))
            WriteValue(normalIndexStream, normalEncoding, normalIndices(triangleIndices(i)))
            WriteValue(normalIndexStream, normalEncoding, normalIndices(triangleIndices(i + 1)))
            WriteValue(normalIndexStream, normalEncoding, normalIndices(triangleIndices(i + 2)))
        Next

        For Each vertex In uniqueVertices
            WriteDouble2(vertexStream, vertex.X)
            WriteDouble2(vertexStream, vertex.Y)
            WriteDouble2(vertexStream, vertex.Z)
        Next

        ' A normal that fails IsValidNormal is still written, as (1, 0, 0), so the normal slots
        ' already emitted keep pointing at the right entries.
        For Each normal In uniqueNormals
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

        ' Face entries use the extra maps whenever extraVertexCount is non-zero and the source
        ' maps otherwise. The position slot goes to faceIndexStream and the matching normal slot
        ' to headerStream, while negative entries are copied unchanged to both.
        Dim lastFace = GetSkippedCount() - 1
        Dim faceIndex As Integer
        For i = 0 To lastFace
            faceIndex = faceIndices(i)
            If faceIndex >= 0 Then
                If extraVertexCount <> 0 Then
                    WriteValue(faceIndexStream, faceEncoding, extraVertexIndices(faceIndices(i)))
                    WriteValue(headerStream, faceEncoding, extraNormalIndices(faceIndices(i)))
                Else
                    WriteValue(faceIndexStream, faceEncoding, vertexIndices(faceIndices(i)))
                    WriteValue(headerStream, faceEncoding, normalIndices(faceIndices(i)))
                End If
            Else
                WriteValue(faceIndexStream, faceEncoding, faceIndex)
                WriteValue(headerStream, faceEncoding, faceIndex)
            End If
        Next

        ' Edge entries follow the same rules as face entries and are appended to the same two
        ' streams after them; the loop runs NormalCount() times over edgeIndices.
        Dim lastEdge = NormalCount() - 1
        Dim edgeIndex As Integer
        For i = 0 To lastEdge
            edgeIndex = edgeIndices(i)
            If edgeIndex >= 0 Then
                If extraVertexCount <> 0 Then
                    WriteValue(faceIndexStream, faceEncoding, extraVertexIndices(edgeIndices(i)))
                    WriteValue(headerStream, faceEncoding, extraNormalIndices(edgeIndices(i)))
                Else
                    WriteValue(faceIndexStream, faceEncoding, vertexIndices(edgeIndices(i)))
                    WriteValue(headerStream, faceEncoding, normalIndices(edgeIndices(i)))
                End If
            Else
                WriteValue(faceIndexStream, faceEncoding, edgeIndex)
                WriteValue(headerStream, faceEncoding, edgeIndex)
            End If
        Next

        vertexIndexMap = Nothing
        vertexIndices = Nothing
        uniqueVertices = Nothing
        normalIndexMap = Nothing
        normalIndices = Nothing
        uniqueNormals = Nothing
    End Sub

    ''' <summary>
    ''' Accepts a normal only if every component lies in [-1, 1], it is not the zero vector and no
    ''' component is NaN. The NaN test is needed because comparisons with NaN are false, so a NaN
    ''' component passes all the range checks.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function IsValidNormal _
        ( _
            ByVal nx As Double,
            ByVal ny As Double,
            ByVal nz As Double
        ) As Boolean

        If nx > 1.0 Then
            Return False
        ElseIf nx < -1.0 Then
            Return False
        ElseIf ny > 1.0 Then
            Return False
        ElseIf ny < -1.0 Then
            Return False
        ElseIf nz > 1.0 Then
            Return False
        ElseIf nz < -1.0 Then
            Return False
        ElseIf nx = 0.0 AndAlso ny = 0.0 AndAlso nz = 0.0 Then
            ' The vector is the zero vector
            Return False
        ElseIf IsNotANumber(nx) OrElse IsNotANumber(ny) OrElse IsNotANumber(nz) Then
            Return False
        Else
            Return True
        End If

    End Function

End Class
End Namespace
