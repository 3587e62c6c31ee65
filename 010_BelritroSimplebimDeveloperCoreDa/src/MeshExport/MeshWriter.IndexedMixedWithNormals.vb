' Turns interleaved position-and-normal records, plus an optional second record array, into an
' indexed mesh whose positions and normals are deduplicated separately. The method first maps each
' record index to a unique position index and a unique normal index. It then sizes and initializes
' the output streams from the unique counts. Last, it writes triangle corners, unique positions,
' unique normals and face entries, in that order. The main and extra records share one position
' lookup and one normal lookup, so equal values from either array get the same output index.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshExport
Partial Friend NotInheritable Class MeshWriter
    Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Friend Overrides Sub WriteIndexedMixedWithNormals(vertexData() As Double, _
                  triangleIndices() As Integer, _
                  faceIndices() As Integer, extraVertexData() As Double, _
                  vertexRecordCount As Integer, triangleCount As Integer, skippedCount As Integer, extraVertexCount As Integer)
        Dim uniqueVertexIndex As Integer
        Dim uniqueNormalIndex As Integer
        Dim vertex As Vertex3D
        Dim normal As VertexNormal3D
        Dim vertexLookup As Dictionary(Of Vertex3D, Integer)
        Dim vertexIndexMap As Dictionary(Of Integer, Integer)
        Dim extraVertexIndexMap As Dictionary(Of Integer, Integer)
        Dim vertexList As List(Of Vertex3D)
        Dim normalLookup As Dictionary(Of VertexNormal3D, Integer)
        Dim normalIndexMap As Dictionary(Of Integer, Integer)
        Dim extraNormalIndexMap As Dictionary(Of Integer, Integer)
        Dim normalList As List(Of VertexNormal3D)
        Dim pos As Integer
        Dim x As Double, y As Double, z As Double
        Dim xn As Double, yn As Double, zn As Double
        Dim lastVertexPos As Integer
        Dim lastExtraPos As Integer
        Dim lastTrianglePos As Integer
        Dim lastFace As Integer
        Dim faceValue As Integer

        SetTriangleCount(triangleCount)
        SetSkippedCount(skippedCount)
        ' Stores the input record count before deduplication; the unique position count is passed
        ' to SetVertexCount further down.
        m_VertexCount = vertexRecordCount

        vertexLookup = New Dictionary(Of Vertex3D, Integer)
        vertexIndexMap = New Dictionary(Of Integer, Integer)
        extraVertexIndexMap = New Dictionary(Of Integer, Integer)
        vertexList = New List(Of Vertex3D)
        normalLookup = New Dictionary(Of VertexNormal3D, Integer)
        normalIndexMap = New Dictionary(Of Integer, Integer)
        extraNormalIndexMap = New Dictionary(Of Integer, Integer)
        normalList = New List(Of VertexNormal3D)

        ' Each record is six doubles, x, y, z, xn, yn, zn, so 4 records give a last start position
        ' of 18 and a last element of 23; zero records give -1 and the loop is skipped.
        lastVertexPos = vertexRecordCount * 6 - 1
        pos = 0
        Do While pos <= lastVertexPos
            x = vertexData(pos)
            y = vertexData(pos + 1)
            z = vertexData(pos + 2)

            vertex = New Vertex3D(x, y, z)
            If vertexLookup.ContainsKey(vertex) Then
                ' pos \ 6 is the record index, for example pos 12 is record 2; a repeated position
                ' reuses the first index, so this map gains an entry per record while vertexList
                ' only grows for new values.
                vertexIndexMap.Add(pos \ 6, vertexLookup(vertex))
            Else
                vertexLookup.Add(vertex, uniqueVertexIndex)
                vertexIndexMap.Add(pos \ 6, uniqueVertexIndex)
                vertexList.Add(vertex)
                uniqueVertexIndex += 1
            End If

            xn = vertexData(pos + 3)
            yn = vertexData(pos + 4)
            zn = vertexData(pos + 5)

            ' Normals are deduplicated independently of positions, so one record's position index
            ' and normal index can differ.
            normal = New VertexNormal3D(xn, yn, zn)
            If normalLookup.ContainsKey(normal) Then
                normalIndexMap.Add(pos \ 6, normalLookup(normal))
            Else
                normalLookup.Add(normal, uniqueNormalIndex)
                normalIndexMap.Add(pos \ 6, uniqueNormalIndex)
                normalList.Add(normal)
                uniqueNormalIndex += 1
            End If
            pos += 6
        Loop

        If extraVertexCount > 0 Then
            ' Extra records use the same six-double layout, but their maps are keyed from record 0
            ' of the extra array; new values continue the numbering after the main array's unique
            ' values.
            lastExtraPos = extraVertexCount * 6 - 1
            pos = 0
            Do While pos <= lastExtraPos
                x = extraVertexData(pos)
                y = extraVertexData(pos + 1)
                z = extraVertexData(pos + 2)

                vertex = New Vertex3D(x, y, z)
                If vertexLookup.ContainsKey(vertex) Then
                    extraVertexIndexMap.Add(pos \ 6, vertexLookup(vertex))
                Else
                    vertexLookup.Add(vertex, uniqueVertexIndex)
                    extraVertexIndexMap.Add(pos \ 6, uniqueVertexIndex)
                    vertexList.Add(vertex)
                    uniqueVertexIndex += 1
                End If

                xn = extraVertexData(pos + 3)
                yn = extraVertexData(pos + 4)
                zn = extraVertexData(pos + 5)

                normal = New VertexNormal3D(xn, yn, zn)
                If normalLookup.ContainsKey(normal) Then
                    extraNormalIndexMap.Add(pos \ 6, normalLookup(normal))
                Else
                    normalLookup.Add(normal, uniqueNormalIndex)
                    extraNormalIndexMap.Add(pos \ 6, uniqueNormalIndex)
                    normalList.Add(normal)
                    uniqueNormalIndex += 1
                End If
                pos += 6
            Loop
        End If

        ' Counts are taken only after both arrays are processed, so the streams are sized for
        ' every unique value.
        CreateIndexStreams(triangleCount, CountVertices(vertexList), CountNormals(normalList))
        SetVertexCount(CountVertices(vertexList))
        ' The unique normal count is passed here and later read back through GetUniqueVertexCount
        ' for InitializeStreams.
        SetUniqueVertexCount(CountNormals(normalList))
        CreateFaceStreams(GetSkippedCount(), CountVertices(vertexList), CountNormals(normalList))
        InitializeStreams(GetVertexCount(), GetUniqueVertexCount())

        ' Each triangle takes three entries of triangleIndices, each a main record index; an index
        ' with no entry in the maps throws KeyNotFoundException. Every corner writes one position
        ' index and one normal index.
        lastTrianglePos = triangleCount * 3 - 1
        pos = 0
        Do While pos <= lastTrianglePos
            WriteValue(indexStream, indexEncoding, vertexIndexMap(triangleIndices(pos)))
            WriteValue(indexStream, indexEncoding, vertexIndexMap(triangleIndices(pos + 1)))
            WriteValue(indexStream, indexEncoding, vertexIndexMap(triangleIndices(pos + 2)))
            WriteValue(normalIndexStream, normalEncoding, normalIndexMap(triangleIndices(pos)))
            WriteValue(normalIndexStream, normalEncoding, normalIndexMap(triangleIndices(pos + 1)))
            WriteValue(normalIndexStream, normalEncoding, normalIndexMap(triangleIndices(pos + 2)))
            pos += 3
        Loop

        ' Output order matches the assigned indices, because a value is appended to the list at
        ' the moment its index is handed out.
        For Each vertex In vertexList
            WriteDouble2(vertexStream, vertex.X)
            WriteDouble2(vertexStream, vertex.Y)
            WriteDouble2(vertexStream, vertex.Z)
        Next

        For Each normal In normalList
            ' A normal that fails the check is written as (1, 0, 0) rather than dropped, so the
            ' stream keeps one triple per unique normal and the written normal indices stay
            ' aligned.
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

        ' faceIndices is read for as many entries as the skipped count set at the start.
        lastFace = GetSkippedCount() - 1
        pos = 0
        Do While pos <= lastFace
            faceValue = faceIndices(pos)
            ' Non-negative entries are record indices, resolved through the extra maps whenever
            ' any extra records exist, otherwise through the main maps; negative entries are
            ' copied unchanged to both streams, so -1 stays -1.
            If faceValue >= 0 Then
                If extraVertexCount <> 0 Then
                    WriteValue(faceIndexStream, faceEncoding, extraVertexIndexMap(faceIndices(pos)))
                    WriteValue(headerStream, faceEncoding, extraNormalIndexMap(faceIndices(pos)))
                Else
                    WriteValue(faceIndexStream, faceEncoding, vertexIndexMap(faceIndices(pos)))
                    WriteValue(headerStream, faceEncoding, normalIndexMap(faceIndices(pos)))
                End If
            Else
                WriteValue(faceIndexStream, faceEncoding, faceValue)
                WriteValue(headerStream, faceEncoding, faceValue)
            End If
            pos += 1
        Loop

        ' Releases the lookup tables once all streams are written.
        vertexLookup = Nothing
        vertexIndexMap = Nothing
        vertexList = Nothing
        normalLookup = Nothing
        normalIndexMap = Nothing
        normalList = Nothing
    End Sub
End Class
End Namespace
