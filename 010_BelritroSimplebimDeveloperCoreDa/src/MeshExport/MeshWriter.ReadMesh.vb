' Rebuilds indexed triangle meshes from the class's shared streams: index streams hold one vertex
' or normal number per item, and the vertex and normal streams hold records of three doubles, so
' each number times 24 is the byte offset of its record. Each method rewinds the streams it uses,
' reads the index streams in order, and seeks the record streams for every item. A dictionary
' gives equal vertices one shared index, numbered from 0 in order of first appearance. ReadMesh
' welds by position, ReadMeshWithNormals by position and normal, and ReadMeshFaces by position
' while writing coordinates as it goes. The last two also read a second pair of index streams,
' sized by GetSkippedCount, into a separate index array.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
    Partial Friend NotInheritable Class MeshWriter
        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

#Region "SinglyIndexedMesh Methods"
        ''' <summary>
        ''' Fills Indices with one welded index per triangle corner and Vertices with x, y, z per
        ''' distinct position. Both arrays are reallocated here, so callers need not size them. With
        ''' no triangles, Indices comes back empty because ReDim to -1 gives a zero-length array.
        ''' </summary>
        Friend Sub ReadMesh(ByRef Vertices As Double(), ByRef Indices As Integer())
            Dim Counter As Integer
            Dim Offset As Integer
            Dim VertexCount As Integer
            Dim EndOfStream As Integer
            Dim Tester As Integer
            Dim VertexHistogramRepresentation As System.Collections.Generic.Dictionary(Of Vertex3D, Integer)
            Dim Vertex As Vertex3D

            ' Rewinding makes the result independent of earlier reads. The index stream is then
            ' consumed sequentially while the vertex stream is repositioned for every corner.
            SetStreamPosition(indexStream, 0L)
            SetStreamPosition(vertexStream, 0L)
            VertexHistogramRepresentation = New System.Collections.Generic.Dictionary(Of Vertex3D, Integer)()
            ReDim Indices(GetTriangleCount() * 3 - 1)
            EndOfStream = GetTriangleCount() * 3 - 1
            Counter = 0
            Do While (Counter <= EndOfStream)
                ' A vertex record is three doubles, or 24 bytes, so index 5 seeks to byte 120 and
                ' the three reads cover bytes 120 to 143.
                Offset = ReadValue(indexStream, indexEncoding) * 24
                SeekStream(vertexStream, Offset, SeekOrigin.Begin)
                Vertex = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
                Tester = 0
                ' A position already seen reuses its index. A new one takes VertexCount, which
                ' starts at 0 and rises by one, so the indices stay dense.
                If (VertexHistogramRepresentation.TryGetValue(Vertex, Tester)) Then
                    Indices(Counter) = Tester
                Else
                    Indices(Counter) = VertexCount
                    VertexHistogramRepresentation.Add(Vertex, VertexCount)
                    VertexCount = VertexCount + 1
                End If
                Counter = Counter + 1
            Loop
            ReDim Vertices(CountVertexIndexMap(VertexHistogramRepresentation) * 3 - 1)
            Counter = 0
            ' The slot Counter / 3 must equal the index assigned above. This relies on the keys
            ' enumerating in the order they were added; nothing is removed from the dictionary.
            For Each Vertex In VertexHistogramRepresentation.Keys
                Vertices(Counter) = Vertex.X
                Vertices((Counter + 1)) = Vertex.Y
                Vertices((Counter + 2)) = Vertex.Z
                Counter = Counter + 3
            Next
        End Sub
#End Region

#Region "NormalAndSinglyIndexedMesh Methods"
        ''' <summary>
        ''' Indices and Nindices are filled in place. The caller must size them to three per
        ''' triangle and to GetSkippedCount. Vertices and Normals are allocated only when Vertices
        ''' is Nothing or empty; otherwise the given arrays are written, and Normals must be at
        ''' least as long. VCount returns the number of distinct position-and-normal pairs.
        ''' </summary>
        Private Sub ReadMeshWithNormals(ByRef VCount As Integer, ByRef Vertices As Double(), ByRef Normals As Double(), ByVal Indices As Integer(), ByVal Nindices As Integer())
            Dim Vertex As Vertex3DWithNormal
            Dim VertexDifferentiator As Integer
            Dim Ends As Integer
            Dim VertexCounter As Integer
            Dim Iterator As Integer
            Dim VertexHistogramRepresentation As System.Collections.Generic.Dictionary(Of Vertex3DWithNormal, Integer)
            Dim EndOfStream As Integer
            Dim NEndOfStream As Integer

            SetStreamPosition(indexStream, 0L)
            SetStreamPosition(normalIndexStream, 0L)
            SetStreamPosition(faceIndexStream, 0L)
            SetStreamPosition(headerStream, 0L)
            SetStreamPosition(vertexStream, 0L)
            SetStreamPosition(normalStream, 0L)
            ' Keys combine position and normal, so one position seen with two different normals
            ' becomes two vertices.
            VertexHistogramRepresentation = New System.Collections.Generic.Dictionary(Of Vertex3DWithNormal, Integer)()
            Ends = GetTriangleCount() * 3 - 1
            For Iterator = 0 To Ends
                EndOfStream = ReadValue(indexStream, indexEncoding) * 24
                SeekStream(vertexStream, EndOfStream, SeekOrigin.Begin)
                ' Normal records are also 24 bytes. They are addressed through their own index
                ' stream and encoding.
                NEndOfStream = ReadValue(normalIndexStream, normalEncoding) * 24
                SeekStream(normalStream, NEndOfStream, SeekOrigin.Begin)
                Vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
                VertexDifferentiator = 0
                If (VertexHistogramRepresentation.TryGetValue(Vertex, VertexDifferentiator)) Then
                    Indices(Iterator) = VertexDifferentiator
                Else
                    Indices(Iterator) = VertexCounter
                    VertexHistogramRepresentation.Add(Vertex, VertexCounter)
                    VertexCounter = VertexCounter + 1
                End If
            Next

            ' Skipped entries share the dictionary and counter with the triangle corners. A vertex
            ' seen in either list therefore gets a single index.
            Ends = GetSkippedCount() - 1
            For Iterator = 0 To Ends
                EndOfStream = ReadValue(faceIndexStream, indexEncoding) * 24
                ' The header stream is read on every pass, even when the face value is negative,
                ' so it stays in step with the face index stream.
                NEndOfStream = ReadValue(headerStream, normalEncoding) * 24
                ' A negative value marks an entry without a vertex and is passed through
                ' unchanged: -1 becomes -24, and -24 / 24 rounds back to -1.
                If (EndOfStream >= 0) Then
                    SeekStream(vertexStream, EndOfStream, SeekOrigin.Begin)
                    SeekStream(normalStream, NEndOfStream, SeekOrigin.Begin)
                    Vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
                    VertexDifferentiator = 0
                    If (VertexHistogramRepresentation.TryGetValue(Vertex, VertexDifferentiator)) Then
                        Nindices(Iterator) = VertexDifferentiator
                    Else
                        Nindices(Iterator) = VertexCounter
                        VertexHistogramRepresentation.Add(Vertex, VertexCounter)
                        VertexCounter = VertexCounter + 1
                    End If
                Else
                    Nindices(Iterator) = CInt(RoundToNearest(EndOfStream / 24))
                End If
            Next

            If (Vertices Is Nothing OrElse Vertices.Length = 0) Then
                ReDim Vertices(CountVertexWithNormalMap(VertexHistogramRepresentation) * 3 - 1)
                ReDim Normals(CountVertexWithNormalMap(VertexHistogramRepresentation) * 3 - 1)
            End If
            Iterator = 0
            ' The slot for each vertex comes from enumeration order. That order must match the
            ' insertion order that produced its index.
            For Each Vertex In VertexHistogramRepresentation.Keys
                Vertices(Iterator) = Vertex.X
                Vertices((Iterator + 1)) = Vertex.Y
                Vertices((Iterator + 2)) = Vertex.Z
                Normals(Iterator) = Vertex.Xn
                Normals((Iterator + 1)) = Vertex.Yn
                Normals((Iterator + 2)) = Vertex.Zn
                Iterator = Iterator + 3
            Next
            VCount = CountVertexWithNormalMap(VertexHistogramRepresentation)
        End Sub
#End Region

#Region "SinglyIndexedMeshSupportMethod"
        ''' <summary>
        ''' Works like ReadMeshWithNormals but welds on position alone. Each new position is written
        ''' straight into the caller's Vertices at three times its index, so Vertices, Indices and
        ''' NormalIndices must all be presized.
        ''' </summary>
        Private Sub ReadMeshFaces(ByRef VerticesCount As Integer, ByVal Vertices As Double(), ByVal Indices As Integer(), ByVal NormalIndices As Integer())
            Dim Index As Integer
            Dim Ends As Integer
            Dim Max As Integer
            Dim Tester As Integer
            Dim ToroMax As Integer
            Dim Vertex As Vertex3D
            Dim VertexRepresentation As System.Collections.Generic.Dictionary(Of Vertex3D, Integer)
            Dim EndOfStream As Integer
            Dim ESF As Integer

            SetStreamPosition(indexStream, 0L)
            SetStreamPosition(normalIndexStream, 0L)
            SetStreamPosition(faceIndexStream, 0L)
            SetStreamPosition(headerStream, 0L)
            SetStreamPosition(vertexStream, 0L)
            SetStreamPosition(normalStream, 0L)
            VertexRepresentation = New System.Collections.Generic.Dictionary(Of Vertex3D, Integer)()
            Ends = GetTriangleCount() * 3 - 1
            Index = 0
            Do While (Index <= Ends)
                EndOfStream = ReadValue(indexStream, indexEncoding) * 24
                SeekStream(vertexStream, EndOfStream, SeekOrigin.Begin)
                ' The normal index is consumed and the normal stream is seeked, but no normal is
                ' read. Normals take no part in the key.
                ESF = ReadValue(normalIndexStream, normalEncoding) * 24
                SeekStream(normalStream, ESF, SeekOrigin.Begin)
                Vertex = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
                Tester = 0
                If (VertexRepresentation.TryGetValue(Vertex, Tester)) Then
                    Indices(Index) = Tester
                Else
                    ' Max starts at 0 and is the next free index. For example, the fourth new
                    ' position (Max = 3) fills Vertices(9) through Vertices(11).
                    ToroMax = Max * 3
                    Vertices(ToroMax) = Vertex.X
                    Vertices((ToroMax + 1)) = Vertex.Y
                    Vertices((ToroMax + 2)) = Vertex.Z
                    Indices(Index) = Max
                    VertexRepresentation.Add(Vertex, Max)
                    Max = Max + 1
                End If
                Index = Index + 1
            Loop

            Ends = GetSkippedCount() - 1
            Index = 0
            Do While (Index <= Ends)
                EndOfStream = ReadValue(faceIndexStream, indexEncoding) * 24
                ESF = ReadValue(headerStream, normalEncoding) * 24
                ' Negative values are passed through as in ReadMeshWithNormals. The header value
                ' has already been read, which keeps the two streams aligned.
                If (EndOfStream >= 0) Then
                    SeekStream(vertexStream, EndOfStream, SeekOrigin.Begin)
                    SeekStream(normalStream, ESF, SeekOrigin.Begin)
                    Vertex = New Vertex3D(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream))
                    Tester = 0
                    If (VertexRepresentation.TryGetValue(Vertex, Tester)) Then
                        NormalIndices(Index) = Tester
                    Else
                        ToroMax = Max * 3
                        Vertices(ToroMax) = Vertex.X
                        Vertices((ToroMax + 1)) = Vertex.Y
                        Vertices((ToroMax + 2)) = Vertex.Z
                        NormalIndices(Index) = Max
                        VertexRepresentation.Add(Vertex, Max)
                        Max = Max + 1
                    End If
                Else
                    NormalIndices(Index) = CInt(RoundToNearest(EndOfStream / 24))
                End If
                Index = Index + 1
            Loop
            ' Returns the number of distinct positions from the triangle corners and the skipped
            ' entries combined.
            VerticesCount = CountVertexIndexMap(VertexRepresentation)
        End Sub
#End Region

    End Class
End Namespace
