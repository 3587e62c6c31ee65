' Rebuilds welded vertex buffers for export. Index streams are read one entry at a time, and each
' entry times 24 gives a byte offset into a vertex stream, and optionally a normal stream, of
' fixed-size records. The record read there is looked up in a dictionary so that identical
' vertices share one output index. The two Private methods fill arrays the caller has sized and
' report the distinct count; the two Friend methods allocate and return their own arrays. Each
' method rewinds the streams it uses first, so they can be called in any order, and negative face
' index entries are passed through instead of being looked up.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Collections.Generic
Imports System.IO

Namespace Global.MeshExport
Partial Friend NotInheritable Class MeshWriter
    Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

    ''' <summary>
    ''' Fills vertices with x,y,z triples and indexes with one entry per triangle corner. The caller
    ''' sizes both: indexes needs GetTriangleCount()*3 slots and vertices three per distinct corner.
    ''' For two triangles sharing an edge, six corners with four distinct positions give indexes
    ''' such as 0,1,2,2,1,3 and uniqueCount 4.
    ''' </summary>
    Private Sub ReadIndexedVertices(ByRef uniqueCount As Integer, vertices As Double(), indexes As Integer())

        ' Rewinding makes the result independent of any earlier read on these shared streams.
        SetStreamPosition(indexStream, 0)
        SetStreamPosition(normalIndexStream, 0)
        SetStreamPosition(vertexStream, 0)
        SetStreamPosition(normalStream, 0)

        Dim vertexByIndex As New Dictionary(Of Vertex3D, Integer)()
        Dim numVertices As Integer = 0

        For i As Integer = 0 To GetTriangleCount() * 3 - 1

            ' An index value of 5 becomes byte offset 120, the start of the sixth 24-byte record.
            Dim vertexOffset As Integer = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
            Dim normalOffset As Integer = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

            Dim vertex As New Vertex3D(
            ReadDouble2(vertexStream),
            ReadDouble2(vertexStream),
            ReadDouble2(vertexStream))

            Dim existingIndex As Integer = 0
            ' A repeat of an earlier vertex reuses its first-assigned index, so no vertex is
            ' written twice.
            If vertexByIndex.TryGetValue(vertex, existingIndex) Then
                indexes(i) = existingIndex
            Else
                ' New vertices are appended in first-seen order, so numVertices is both the next
                ' free index and the count of triples written so far.
                Dim counter As Integer = numVertices * 3
                vertices(counter) = vertex.X
                vertices(counter + 1) = vertex.Y
                vertices(counter + 2) = vertex.Z
                indexes(i) = numVertices
                vertexByIndex.Add(vertex, numVertices)
                numVertices += 1
            End If
        Next

        ' Equals numVertices here, since each new vertex is added to the dictionary once.
        uniqueCount = vertexByIndex.Count

    End Sub

    ''' <summary>
    ''' Same welding as ReadIndexedVertices but keyed on position plus normal, so one position seen
    ''' with two different normals yields two entries of six doubles each. A second pass over
    ''' GetSkippedCount() entries writes faceIndexes. It shares the dictionary and numVertices with
    ''' the first pass, so its vertices reuse indices already given to triangle corners and new ones
    ''' continue the numbering.
    ''' </summary>
    Private Sub ReadIndexedVerticesWithNormals(ByRef uniqueCount As Integer, vertices As Double(), indexes As Integer(), faceIndexes As Integer())

        SetStreamPosition(indexStream, 0)
        SetStreamPosition(normalIndexStream, 0)
        SetStreamPosition(faceIndexStream, 0)
        SetStreamPosition(headerStream, 0)
        SetStreamPosition(vertexStream, 0)
        SetStreamPosition(normalStream, 0)

        Dim vertexIndexPairs As New Dictionary(Of Vertex3DWithNormal, Integer)()
        Dim numVertices As Integer = 0

        For i As Integer = 0 To GetTriangleCount() * 3 - 1

            ' The vertex and normal index streams advance in lockstep, one entry each per corner.
            Dim vertexOffset As Integer = ReadValue(indexStream, indexEncoding) * 24
            SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
            Dim normalOffset As Integer = ReadValue(normalIndexStream, normalEncoding) * 24
            SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

            Dim vertex As New Vertex3DWithNormal(
            ReadDouble2(vertexStream),
            ReadDouble2(vertexStream),
            ReadDouble2(vertexStream),
            ReadDouble2(normalStream),
            ReadDouble2(normalStream),
            ReadDouble2(normalStream))

            Dim existingIndex As Integer = 0
            If vertexIndexPairs.TryGetValue(vertex, existingIndex) Then
                indexes(i) = existingIndex
            Else
                ' Six slots per vertex: position first, then normal.
                Dim counter As Integer = numVertices * 6
                vertices(counter) = vertex.X
                vertices(counter + 1) = vertex.Y
                vertices(counter + 2) = vertex.Z
                vertices(counter + 3) = vertex.Xn
                vertices(counter + 4) = vertex.Yn
                vertices(counter + 5) = vertex.Zn
                indexes(i) = numVertices
                vertexIndexPairs.Add(vertex, numVertices)
                numVertices += 1
            End If
        Next

        For i As Integer = 0 To GetSkippedCount() - 1

            ' Here the face index stream pairs with the header stream, which is read with the
            ' normal encoding, in the same lockstep as the first pass.
            Dim vertexOffset As Integer = ReadValue(faceIndexStream, indexEncoding) * 24
            Dim normalOffset As Integer = ReadValue(headerStream, normalEncoding) * 24

            ' Only non-negative offsets address a record.
            If vertexOffset >= 0 Then
                SeekStream(vertexStream, vertexOffset, SeekOrigin.Begin)
                SeekStream(normalStream, normalOffset, SeekOrigin.Begin)

                Dim vertex As New Vertex3DWithNormal(
                ReadDouble2(vertexStream),
                ReadDouble2(vertexStream),
                ReadDouble2(vertexStream),
                ReadDouble2(normalStream),
                ReadDouble2(normalStream),
                ReadDouble2(normalStream))

                Dim existingIndex As Integer = 0
                If vertexIndexPairs.TryGetValue(vertex, existingIndex) Then
                    faceIndexes(i) = existingIndex
                Else
                    Dim counter As Integer = numVertices * 6
                    vertices(counter) = vertex.X
                    vertices(counter + 1) = vertex.Y
                    vertices(counter + 2) = vertex.Z
                    vertices(counter + 3) = vertex.Xn
                    vertices(counter + 4) = vertex.Yn
                    vertices(counter + 5) = vertex.Zn
                    faceIndexes(i) = numVertices
                    vertexIndexPairs.Add(vertex, numVertices)
                    numVertices += 1
                End If
            Else
                ' A negative entry is stored back as its original value, e.g. -1 becomes -24 and
                ' then -1 again, with no record read and numVertices unchanged.
                faceIndexes(i) = CInt(vertexOffset / 24)
            End If
        Next

        uniqueCount = vertexIndexPairs.Count

    End Sub

    ''' <summary>
    ''' Welds positions from the face index stream alone and returns freshly allocated arrays.
    ''' indexes gets one Long per entry, and vertices is sized from the distinct count after the
    ''' loop, so the caller needs no upper bound.
    ''' </summary>
    Friend Sub ReadVertexMap(ByRef vertices As Double(), ByRef indexes As Long())

        SetStreamPosition(faceIndexStream, 0)
        SetStreamPosition(vertexStream, 0)

        Dim vertexByIndex As New Dictionary(Of Vertex3D, Long)()
        indexes = New Long(GetSkippedCount() - 1) {}
        Dim numVertices As Long = 0
        Dim counter As Integer

        For counter = 0 To GetSkippedCount() - 1

            Dim bufferStreamIndex As Integer = ReadValue(faceIndexStream, indexEncoding) * 24

            ' Non-negative entries are looked up; negative ones skip the seek and read.
            If bufferStreamIndex >= 0 Then
                SeekStream(vertexStream, bufferStreamIndex, SeekOrigin.Begin)

                Dim vertex As New Vertex3D(
                ReadDouble2(vertexStream),
                ReadDouble2(vertexStream),
                ReadDouble2(vertexStream))

                Dim existingIndex As Long = 0
                If vertexByIndex.TryGetValue(vertex, existingIndex) Then
                    indexes(counter) = existingIndex
                Else
                    ToInt64Value(numVertices * 3)
                    indexes(counter) = numVertices
                    vertexByIndex.Add(vertex, numVertices)
                    numVertices += 1
                End If
            Else
                ' Negative entries pass through unchanged, as in ReadIndexedVerticesWithNormals.
                indexes(counter) = CInt(bufferStreamIndex / 24)
            End If
        Next

        ' Positions are copied three at a time in the order the dictionary enumerates its keys. An
        ' empty stream gives a count of 0 and so an empty array.
        vertices = New Double(vertexByIndex.Count * 3 - 1) {}
        counter = 0
        For Each i As Vertex3D In vertexByIndex.Keys
            vertices(counter) = i.X
            vertices(counter + 1) = i.Y
            vertices(counter + 2) = i.Z
            counter += 3
        Next

    End Sub

    ''' <summary>
    ''' Position-plus-normal counterpart of ReadVertexMap, reading the face index and header streams
    ''' in lockstep. A vertex is shared only when both position and normal match.
    ''' </summary>
    Friend Sub ReadNormalVertexMap(ByRef vertices As Double(), ByRef indexes As Long())

        indexes = New Long(GetSkippedCount() - 1) {}

        SetStreamPosition(faceIndexStream, 0)
        SetStreamPosition(headerStream, 0)
        SetStreamPosition(vertexStream, 0)
        SetStreamPosition(normalStream, 0)

        Dim vertexIndexPairs As New Dictionary(Of Vertex3DWithNormal, Long)()
        Dim numVertices As Long = 0
        Dim counter As Integer

        For counter = 0 To GetSkippedCount() - 1

            Dim bufferStreamIndex As Integer = ReadValue(faceIndexStream, indexEncoding) * 24
            Dim normalStreamIndex As Integer = ReadValue(headerStream, normalEncoding) * 24

            ' Only non-negative offsets are seeked and read; the rest pass through below.
            If bufferStreamIndex >= 0 Then
                SeekStream(vertexStream, bufferStreamIndex, SeekOrigin.Begin)
                SeekStream(normalStream, normalStreamIndex, SeekOrigin.Begin)

                Dim vertex As New Vertex3DWithNormal(
                ReadDouble2(vertexStream),
                ReadDouble2(vertexStream),
                ReadDouble2(vertexStream),
                ReadDouble2(normalStream),
                ReadDouble2(normalStream),
                ReadDouble2(normalStream))

                Dim existingIndex As Long = 0
                If vertexIndexPairs.TryGetValue(vertex, existingIndex) Then
                    indexes(counter) = existingIndex
                Else
                    ToInt64Value(numVertices * 6)
                    indexes(counter) = numVertices
                    vertexIndexPairs.Add(vertex, numVertices)
                    numVertices += 1
                End If
            Else
                indexes(counter) = CInt(bufferStreamIndex / 24)
            End If
        Next

        ' Six doubles per distinct pair, position then normal. With no entries, both returned
        ' arrays are empty.
        vertices = New Double(vertexIndexPairs.Count * 6 - 1) {}
        counter = 0
        For Each i As Vertex3DWithNormal In vertexIndexPairs.Keys
            vertices(counter) = i.X
            vertices(counter + 1) = i.Y
            vertices(counter + 2) = i.Z
            vertices(counter + 3) = i.Xn
            vertices(counter + 4) = i.Yn
            vertices(counter + 5) = i.Zn
            counter += 6
        Next
    End Sub

End Class
End Namespace
