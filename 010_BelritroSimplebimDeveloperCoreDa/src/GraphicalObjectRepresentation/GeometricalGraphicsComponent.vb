' Turns the mesh held in the class's shared streams into indexed vertex arrays, merging repeated
' vertices. Each method rewinds the shared index and coordinate streams and reads one index per
' step with ReadIndex. It multiplies that index by 24 to seek into the vertex stream, and into the
' normal stream where normals are used, then reads three Single values there. A dictionary maps
' each distinct vertex, or each vertex-and-normal pair, to the index it was first given, so
' repeats point back at that one entry. The two private methods fill arrays the caller supplies,
' while the two Friend methods allocate their own arrays. Every method moves the shared stream
' positions, so calls must not overlap.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace GraphicalObjectRepresentation

    Partial Friend NotInheritable Class GeometricalGraphicsComponent
        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

        ''' <summary>
        ''' Builds a position-only indexed list for the triangle corners counted by
        ''' GetTriangleCount. It writes the merged results into the given arrays and returns the
        ''' number of distinct vertices through distinctVertexCount.
        ''' </summary>
        Private Sub GetVertexCoordinateArrayIndexedTriangles(ByRef distinctVertexCount As Integer, vertexCoordinates As Double(), triangleIndices As Integer())

            Dim _distinctedVertexCounter As Integer = 0
            ' Byte stride per stored vertex: an index of 5 seeks to byte 120, and only the first
            ' 12 bytes there (three Singles) are read.
            Const _vertexSize As Integer = 24
            Dim _vertexOffset As Integer
            Dim _normalOffset As Integer
            Dim _singleVertexCoordinates As Vertex3D
            Dim _distinctedVertex As Dictionary(Of Vertex3D, Integer)

            ' All four streams are rewound because earlier calls can leave them anywhere; the
            ' index reads below assume they start at the first entry.
            STREAM_VERTEX_INDICES.Position = 0
            STREAM_NORMAL_INDICES.Position = 0
            STREAM_VERTEX.Position = 0
            STREAM_NORMALS.Position = 0

            _distinctedVertex = New Dictionary(Of Vertex3D, Integer)()
            ' Each iteration reads one index, three per unit of GetTriangleCount(). triangleIndices must
            ' hold that many entries and vertexCoordinates three per distinct vertex, or the
            ' writes throw IndexOutOfRangeException.
            For _indexCounter As Integer = 0 To GetTriangleCount() * 3 - 1
                _vertexOffset = ReadIndex(DirectCast(STREAM_VERTEX_INDICES, ContiguousMemoryStream), VERTEX_INDEX_SIZE) * _vertexSize
                STREAM_VERTEX.Seek(_vertexOffset, IO.SeekOrigin.Begin)
                _normalOffset = ReadIndex(DirectCast(STREAM_NORMAL_INDICES, ContiguousMemoryStream), NORMAL_INDEX_SIZE) * _vertexSize
                STREAM_NORMALS.Seek(_normalOffset, IO.SeekOrigin.Begin)
                ' The three Singles are read from the seeked offset in X, Y, Z order.
                _singleVertexCoordinates = New Vertex3D(STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle())

                Dim _existingIndex As Integer = 0
                ' Coordinates already seen reuse their earlier index. For example, triangles
                ' (A,B,C) and (C,B,D) give indices 0,1,2,2,1,3 and four coordinate triples.
                If _distinctedVertex.TryGetValue(_singleVertexCoordinates, _existingIndex) Then
                    triangleIndices(_indexCounter) = _existingIndex
                Else
                    ' A new vertex takes the next slot in first-seen order; slot k fills
                    ' vertexCoordinates(3k) through vertexCoordinates(3k+2).
                    Dim _coordinateOffset As Integer = _distinctedVertexCounter * 3
                    vertexCoordinates(_coordinateOffset) = _singleVertexCoordinates.X
                    vertexCoordinates(_coordinateOffset + 1) = _singleVertexCoordinates.Y
                    vertexCoordinates(_coordinateOffset + 2) = _singleVertexCoordinates.Z
                    triangleIndices(_indexCounter) = _distinctedVertexCounter
                    _distinctedVertex.Add(_singleVertexCoordinates, _distinctedVertexCounter)
                    _distinctedVertexCounter = _distinctedVertexCounter + 1
                End If
            Next

            ' This equals _distinctedVertexCounter, because each new key raises both together.
            distinctVertexCount = _distinctedVertex.Count
        End Sub


        ''' <summary>
        ''' Works like the position-only version but keys on position and normal together, so one
        ''' point with two different normals becomes two entries. A second pass over GetSkippedCount
        ''' entries from the triangle streams fills triangleWedgeIndices using the same dictionary,
        ''' so wedges can point at vertices created by the first pass.
        ''' </summary>
        Private Sub GetVertexCoordinateArrayIndexedTrianglesWithNormals(ByRef distinctVertexCount As Integer, vertexCoordinates As Double(), triangleVertexIndexes As Integer(), triangleWedgeIndices As Integer())

            Dim _distinctedVertexCounter As Integer = 0
            Const _vertexSize As Integer = 24
            Dim _vertexOffset As Integer
            Dim _normalOffset As Integer
            Dim _vertexPair As Vertex3DWithNormal
            Dim _distinctedVertex As Dictionary(Of Vertex3DWithNormal, Integer)
            Dim _indexCounter As Integer

            STREAM_VERTEX_INDICES.Position = 0
            STREAM_NORMAL_INDICES.Position = 0
            STREAM_TRIANGLES.Position = 0
            STREAM_TRIANGLE_NORMALS.Position = 0
            STREAM_VERTEX.Position = 0
            STREAM_NORMALS.Position = 0

            _distinctedVertex = New Dictionary(Of Vertex3DWithNormal, Integer)()
            ' First pass: one entry per triangle corner, with the normal read from the normal
            ' stream at its own index times 24.
            For _indexCounter = 0 To GetTriangleCount() * 3 - 1
                _vertexOffset = ReadIndex(DirectCast(STREAM_VERTEX_INDICES, ContiguousMemoryStream), VERTEX_INDEX_SIZE) * _vertexSize
                STREAM_VERTEX.Seek(_vertexOffset, IO.SeekOrigin.Begin)
                _normalOffset = ReadIndex(DirectCast(STREAM_NORMAL_INDICES, ContiguousMemoryStream), NORMAL_INDEX_SIZE) * _vertexSize
                STREAM_NORMALS.Seek(_normalOffset, IO.SeekOrigin.Begin)
                _vertexPair = New Vertex3DWithNormal(STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle(), STREAM_NORMALS.ReadSingle(), STREAM_NORMALS.ReadSingle(), STREAM_NORMALS.ReadSingle())

                Dim _existingIndex As Integer = 0
                If _distinctedVertex.TryGetValue(_vertexPair, _existingIndex) Then
                    triangleVertexIndexes(_indexCounter) = _existingIndex
                Else
                    ' Stride is six: slot k holds the position at 6k..6k+2 and the normal at
                    ' 6k+3..6k+5. vertexCoordinates must therefore hold six values per distinct
                    ' pair across both passes.
                    Dim _coordinateOffset As Integer = _distinctedVertexCounter * 6
                    vertexCoordinates(_coordinateOffset) = _vertexPair.X
                    vertexCoordinates(_coordinateOffset + 1) = _vertexPair.Y
                    vertexCoordinates(_coordinateOffset + 2) = _vertexPair.Z
                    vertexCoordinates(_coordinateOffset + 3) = _vertexPair.Xn
                    vertexCoordinates(_coordinateOffset + 4) = _vertexPair.Yn
                    vertexCoordinates(_coordinateOffset + 5) = _vertexPair.Zn
                    triangleVertexIndexes(_indexCounter) = _distinctedVertexCounter
                    _distinctedVertex.Add(_vertexPair, _distinctedVertexCounter)
                    _distinctedVertexCounter = _distinctedVertexCounter + 1
                End If
            Next

            ' The second pass continues _distinctedVertexCounter and the dictionary rather than
            ' resetting them, so its new pairs follow the first pass's slots.
            For _indexCounter = 0 To GetSkippedCount() - 1
                _vertexOffset = ReadIndex(DirectCast(STREAM_TRIANGLES, ContiguousMemoryStream), VERTEX_INDEX_SIZE) * _vertexSize
                _normalOffset = ReadIndex(DirectCast(STREAM_TRIANGLE_NORMALS, ContiguousMemoryStream), NORMAL_INDEX_SIZE) * _vertexSize
                ' A negative index gives a negative offset, which is not seeked; that entry is
                ' passed through as an index instead.
                If _vertexOffset >= 0 Then
                    STREAM_VERTEX.Seek(_vertexOffset, IO.SeekOrigin.Begin)
                    STREAM_NORMALS.Seek(_normalOffset, IO.SeekOrigin.Begin)
                    _vertexPair = New Vertex3DWithNormal(STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle(), STREAM_NORMALS.ReadSingle(), STREAM_NORMALS.ReadSingle(), STREAM_NORMALS.ReadSingle())

                    Dim _existingIndex As Integer = 0
                    If _distinctedVertex.TryGetValue(_vertexPair, _existingIndex) Then
                        triangleWedgeIndices(_indexCounter) = _existingIndex
                    Else
                        Dim _coordinateOffset As Integer = _distinctedVertexCounter * 6
                        vertexCoordinates(_coordinateOffset) = _vertexPair.X
                        vertexCoordinates(_coordinateOffset + 1) = _vertexPair.Y
                        vertexCoordinates(_coordinateOffset + 2) = _vertexPair.Z
                        vertexCoordinates(_coordinateOffset + 3) = _vertexPair.Xn
                        vertexCoordinates(_coordinateOffset + 4) = _vertexPair.Yn
                        vertexCoordinates(_coordinateOffset + 5) = _vertexPair.Zn
                        triangleWedgeIndices(_indexCounter) = _distinctedVertexCounter
                        _distinctedVertex.Add(_vertexPair, _distinctedVertexCounter)
                        _distinctedVertexCounter = _distinctedVertexCounter + 1
                    End If
                Else
                    ' Dividing undoes the multiply, so a stored index of -1 (offset -24) is
                    ' written back as -1.
                    triangleWedgeIndices(_indexCounter) = CInt(_vertexOffset / _vertexSize)
                End If
            Next

            distinctVertexCount = _distinctedVertex.Count
        End Sub

        ''' <summary>
        ''' Builds its own arrays from the STREAM_TRIANGLES entries only. It returns one Long index
        ''' per entry and three coordinates per distinct position.
        ''' </summary>
        Friend Sub GetVertexCoordinateIndexedVertices(ByRef vertexCoordinates As Double(), ByRef triangleVertexIndices As Long())

            Dim _distinctedVertexCounter As Long = 0
            Const _vertexSize As Integer = 24
            Dim _byteOffset As Integer
            Dim _singleVertexCoordinates As Vertex3D
            Dim _distinctedVertex As Dictionary(Of Vertex3D, Long)
            Dim _indexCounter As Integer

            ' Without a triangle stream, both outputs become empty arrays rather than Nothing, so
            ' callers can loop over them directly.
            If STREAM_TRIANGLES Is Nothing Then
                vertexCoordinates = New Double(-1) {}
                triangleVertexIndices = New Long(-1) {}
                Return
            End If

            STREAM_TRIANGLES.Position = 0
            STREAM_VERTEX.Position = 0
            _distinctedVertex = New Dictionary(Of Vertex3D, Long)()
            ' Allocates one slot per entry from GetSkippedCount, which is called again for the
            ' loop bound; the two calls must return the same count.
            triangleVertexIndices = New Long(GetSkippedCount() - 1) {}

            For _indexCounter = 0 To GetSkippedCount() - 1
                _byteOffset = ReadIndex(DirectCast(STREAM_TRIANGLES, ContiguousMemoryStream), VERTEX_INDEX_SIZE) * _vertexSize
                ' Negative entries skip the lookup and keep their own value through the division
                ' below. They neither use up a slot nor appear in vertexCoordinates.
                If _byteOffset >= 0 Then
                    STREAM_VERTEX.Seek(_byteOffset, IO.SeekOrigin.Begin)
                    _singleVertexCoordinates = New Vertex3D(STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle())

                    Dim _existingIndex As Long = 0
                    If _distinctedVertex.TryGetValue(_singleVertexCoordinates, _existingIndex) Then
                        triangleVertexIndices(_indexCounter) = _existingIndex
                    Else
                        Console.WriteLine(_distinctedVertexCounter * 3)
                        ' Indices are handed out as 0, 1, 2 and so on, in first-seen order.
                        triangleVertexIndices(_indexCounter) = _distinctedVertexCounter
                        _distinctedVertex.Add(_singleVertexCoordinates, _distinctedVertexCounter)
                        _distinctedVertexCounter = _distinctedVertexCounter + 1
                    End If
                Else
                    triangleVertexIndices(_indexCounter) = CInt(_byteOffset / _vertexSize)
                End If
            Next

            ' Sized after the loop because the distinct count is known only then; for example, 6
            ' entries over 4 distinct positions give 12 doubles.
            vertexCoordinates = New Double(_distinctedVertex.Count * 3 - 1) {}
            _indexCounter = 0
            ' Coordinates are written by walking Keys, so slot k matches index k only while the
            ' dictionary enumerates keys in the order they were added.
            For Each _vertex As Vertex3D In _distinctedVertex.Keys
                vertexCoordinates(_indexCounter) = _vertex.X
                vertexCoordinates(_indexCounter + 1) = _vertex.Y
                vertexCoordinates(_indexCounter + 2) = _vertex.Z
                _indexCounter = _indexCounter + 3
            Next
        End Sub


        ''' <summary>
        ''' Works like GetVertexCoordinateIndexedVertices but pairs each position with the normal
        ''' found through STREAM_TRIANGLE_NORMALS, so distinct pairs, not distinct positions, get
        ''' indices.
        ''' </summary>
        Friend Sub GetVertexCoordinateIndexedVerticesWithNormals(ByRef vertexCoordinates As Double(), ByRef vertexIndices As Long())

            Dim _distinctedVertexCounter As Long = 0
            Const _vertexSize As Integer = 24
            Dim _vertexOffset As Integer
            Dim _normalOffset As Integer
            Dim _vertexPair As Vertex3DWithNormal
            Dim _distinctedVertex As Dictionary(Of Vertex3DWithNormal, Long)
            Dim _indexCounter As Integer

            If STREAM_TRIANGLES Is Nothing Then
                vertexCoordinates = New Double(-1) {}
                vertexIndices = New Long(-1) {}
                Return
            End If

            vertexIndices = New Long(GetSkippedCount() - 1) {}
            STREAM_TRIANGLES.Position = 0
            STREAM_TRIANGLE_NORMALS.Position = 0
            STREAM_VERTEX.Position = 0
            STREAM_NORMALS.Position = 0
            _distinctedVertex = New Dictionary(Of Vertex3DWithNormal, Long)()

            For _indexCounter = 0 To GetSkippedCount() - 1
                _vertexOffset = ReadIndex(DirectCast(STREAM_TRIANGLES, ContiguousMemoryStream), VERTEX_INDEX_SIZE) * _vertexSize
                ' The normal index is read before the sign test, even for negative vertex entries,
                ' so the two index streams advance in step.
                _normalOffset = ReadIndex(DirectCast(STREAM_TRIANGLE_NORMALS, ContiguousMemoryStream), NORMAL_INDEX_SIZE) * _vertexSize
                If _vertexOffset >= 0 Then
                    STREAM_VERTEX.Seek(_vertexOffset, IO.SeekOrigin.Begin)
                    STREAM_NORMALS.Seek(_normalOffset, IO.SeekOrigin.Begin)
                    _vertexPair = New Vertex3DWithNormal(STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle(), STREAM_VERTEX.ReadSingle(), STREAM_NORMALS.ReadSingle(), STREAM_NORMALS.ReadSingle(), STREAM_NORMALS.ReadSingle())

                    Dim _existingIndex As Long = 0
                    If _distinctedVertex.TryGetValue(_vertexPair, _existingIndex) Then
                        vertexIndices(_indexCounter) = _existingIndex
                    Else
                        Console.WriteLine(_distinctedVertexCounter * 6)
                        vertexIndices(_indexCounter) = _distinctedVertexCounter
                        _distinctedVertex.Add(_vertexPair, _distinctedVertexCounter)
                        _distinctedVertexCounter = _distinctedVertexCounter + 1
                    End If
                Else
                    vertexIndices(_indexCounter) = CInt(_vertexOffset / _vertexSize)
                End If
            Next

            ' Six doubles per distinct pair, position first and then normal, laid out in the order
            ' the pairs were first seen.
            vertexCoordinates = New Double(_distinctedVertex.Count * 6 - 1) {}
            _indexCounter = 0
            For Each _vertex As Vertex3DWithNormal In _distinctedVertex.Keys
                vertexCoordinates(_indexCounter) = _vertex.X
                vertexCoordinates(_indexCounter + 1) = _vertex.Y
                vertexCoordinates(_indexCounter + 2) = _vertex.Z
                vertexCoordinates(_indexCounter + 3) = _vertex.Xn
                vertexCoordinates(_indexCounter + 4) = _vertex.Yn
                vertexCoordinates(_indexCounter + 5) = _vertex.Zn
                _indexCounter = _indexCounter + 6
            Next
        End Sub
    End Class
End Namespace
