' Turns the class's encoded index, vertex and normal streams into indexed mesh arrays, merging
' each position-and-normal combination that compares equal into one output vertex. BuildMeshArrays
' first walks the triangle index streams, then a second run of entries from the face index and
' header streams. Both runs feed one dictionary that hands out consecutive indices, and the method
' finally writes single-precision vertex and normal arrays, optionally transformed by a matrix and
' shifted by a position. BuildIndexedPositions does the same triangle merge without the second run
' or the transform, and returns interleaved Double positions and normals. Both methods rewind the
' streams they read before starting, so they can be called repeatedly on the same writer.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
    Partial Friend NotInheritable Class MeshWriter
        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

        ''' <param name="n">The transformation matrix values</param>
        ''' <param name="position">The position vector</param>
        <CLSCompliant(False)>
        Friend Sub BuildMeshArrays(
            ByVal n As Double(),
            ByVal position As Belritro.Simplebim.Developer.Core.Math.Double.Vector3,
            ByRef vertices As Single(),
            ByRef normals As Single(),
            ByRef triangles As UInteger(),
            ByRef ids As UInteger())
            ' Maps each distinct position-and-normal key to the output index it was first given,
            ' so its count becomes the number of output vertices.
            Dim normalPairs As Dictionary(Of Vertex3DWithNormal, UInteger)
            Dim vertex As Vertex3DWithNormal
            Dim numOfVerts As UInteger
            Dim _readPosition As Integer
            Dim _readPositionNormal As Integer
            Dim i As Integer

            ' Reads below run sequentially from the start or seek explicitly, so leftover
            ' positions from an earlier call would shift every index that is read.
            indexStream.Position = 0
            normalIndexStream.Position = 0
            faceIndexStream.Position = 0
            headerStream.Position = 0
            vertexStream.Position = 0
            normalStream.Position = 0

            normalPairs = New Dictionary(Of Vertex3DWithNormal, UInteger)
            numOfVerts = 0

            ' Three indices per triangle; with zero triangles this gives an empty array rather
            ' than Nothing.
            triangles = New UInteger(GetTriangleCount() * 3 - 1) {}
            ' With no extra entries ids is left as Nothing, so callers must handle a null array.
            If NormalCount() > 0 Then
                ids = New UInteger(NormalCount() - 1) {}
            Else
                ids = Nothing
            End If

            For i = 0 To GetTriangleCount() * 3 - 1
                ' Each stored index is scaled by 24 to a byte offset, three 8-byte components per
                ' record, so index 3 seeks to byte 72. Position and normal indices are read
                ' independently, so one position can pair with several normals.
                _readPosition = ReadValue(indexStream, indexEncoding) * 24
                vertexStream.Seek(_readPosition, SeekOrigin.Begin)
                _readPositionNormal = ReadValue(normalIndexStream, normalEncoding) * 24
                normalStream.Seek(_readPositionNormal, SeekOrigin.Begin)
                vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream),
                                                ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
                Dim ci As UInteger = 0
                ' A key already seen reuses its index; otherwise it takes the next counter value,
                ' so indices run 0, 1, 2 and so on in first-seen order.
                If normalPairs.TryGetValue(vertex, ci) Then
                    triangles(i) = ci
                Else
                    triangles(i) = numOfVerts
                    normalPairs.Add(vertex, numOfVerts)
                    numOfVerts += 1UI
                End If
            Next

            ' The numeric value of the parsed kind is used as the byte width of one
            ' faceIndexStream entry, so the first GetSkippedCount() entries are jumped over. For
            ' example, with 5 skipped entries and a value of 4 the reads start at byte 20.
            Dim kind = ParseEnumValueFallback(GetSkippedCount() + NormalCount(), faceEncoding)
            faceIndexStream.Position = GetSkippedCount() * CByte(kind)

            ' This second run reads positions from faceIndexStream and normals from headerStream,
            ' one pair per id. It merges them into the same dictionary, so an id can point at a
            ' vertex already used by the triangles.
            For i = 0 To NormalCount() - 1
                _readPosition = ReadValue(faceIndexStream, indexEncoding) * 24
                _readPositionNormal = ReadValue(headerStream, normalEncoding) * 24
                If _readPosition < 0 Then
                    ids(i) = CUInt(_readPosition / 24)
                Else
                    vertexStream.Seek(_readPosition, SeekOrigin.Begin)
                    normalStream.Seek(_readPositionNormal, SeekOrigin.Begin)
                    vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream),
                                                    ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
                    Dim ci As UInteger = 0
                    If normalPairs.TryGetValue(vertex, ci) Then
                        ids(i) = ci
                    Else
                        ids(i) = numOfVerts
                        normalPairs.Add(vertex, numOfVerts)
                        numOfVerts += 1UI
                    End If
                End If
            Next

            ' Sized from the merged key count rather than the triangle count, because repeated
            ' keys were collapsed.
            vertices = New Single(normalPairs.Count * 3 - 1) {}
            normals = New Single(normalPairs.Count * 3 - 1) {}

            Dim vShift As Double = 0
            Dim yShift As Double = 0
            Dim zShift As Double = 0
            ' Without a position the shifts stay zero and coordinates pass through unshifted.
            If position IsNot Nothing Then
                vShift = position.X
                yShift = position.Y
                zShift = position.Z
            End If

            i = 0
            ' A null or identity matrix takes the branch that copies keys directly, without any
            ' matrix math.
            If n IsNot Nothing AndAlso Not CheckIdentityMatrix(n) Then
                Dim shift As New Belritro.Simplebim.Developer.Core.Math.Double.Matrix4(n)
                ' Normals use only the rotation part, so the matrix's translation does not move
                ' them.
                Dim rotation As Belritro.Simplebim.Developer.Core.Math.Double.Matrix4 = CType(GetRotation(shift), Belritro.Simplebim.Developer.Core.Math.Double.Matrix4)
                Dim temp As Belritro.Simplebim.Developer.Core.Math.Double.Vector3
                Dim tempNormal As Belritro.Simplebim.Developer.Core.Math.Double.Vector3
                ' Slots are filled in Keys enumeration order, three floats per key. Triangles and
                ' ids refer to keys by their insertion number.
                For Each key As Vertex3DWithNormal In normalPairs.Keys
                    temp = New Belritro.Simplebim.Developer.Core.Math.Double.Vector3(key.X, key.Y, key.Z)
                    tempNormal = New Belritro.Simplebim.Developer.Core.Math.Double.Vector3(key.Xn, key.Yn, key.Zn)
                    temp = CType(TransformVector(temp, shift), Belritro.Simplebim.Developer.Core.Math.Double.Vector3)
                    ' normal cannot be translated
                    tempNormal = CType(TransformVector(tempNormal, rotation), Belritro.Simplebim.Developer.Core.Math.Double.Vector3)
                    ' The shift is subtracted in Double before narrowing to Single, which keeps
                    ' precision for coordinates far from the origin.
                    vertices(i) = CSng(temp.X - vShift)
                    vertices(i + 1) = CSng(temp.Y - yShift)
                    vertices(i + 2) = CSng(temp.Z - zShift)
                    normals(i) = CSng(tempNormal.X)
                    normals(i + 1) = CSng(tempNormal.Y)
                    normals(i + 2) = CSng(tempNormal.Z)
                    i += 3
                Next
            Else
                For Each key As Vertex3DWithNormal In normalPairs.Keys
                    vertices(i) = CSng(key.X - vShift)
                    vertices(i + 1) = CSng(key.Y - yShift)
                    vertices(i + 2) = CSng(key.Z - zShift)
                    normals(i) = CSng(key.Xn)
                    normals(i + 1) = CSng(key.Yn)
                    normals(i + 2) = CSng(key.Zn)
                    i += 3
                Next
            End If
        End Sub

        ''' <summary>
        ''' Repeats the triangle merge of BuildMeshArrays without the extra id run, shift or matrix,
        ''' and returns Double data with Integer indices.
        ''' </summary>
        Friend Sub BuildIndexedPositions(ByRef positions As Double(), ByRef indices As Integer())
            Dim vertexMap As Dictionary(Of Vertex3DWithNormal, Integer)
            Dim vertex As Vertex3DWithNormal
            Dim numOfVerts As Integer
            Dim _readPosition As Integer
            Dim _readPositionNormal As Integer
            Dim i As Integer

            ' Only the four streams this method reads are rewound.
            indexStream.Position = 0
            normalIndexStream.Position = 0
            vertexStream.Position = 0
            normalStream.Position = 0

            ' numOfVerts starts at zero by default, so the first new key gets index 0.
            vertexMap = New Dictionary(Of Vertex3DWithNormal, Integer)
            indices = New Integer(GetTriangleCount() * 3 - 1) {}

            For i = 0 To GetTriangleCount() * 3 - 1
                _readPosition = ReadValue(indexStream, indexEncoding) * 24
                vertexStream.Seek(_readPosition, SeekOrigin.Begin)
                _readPositionNormal = ReadValue(normalIndexStream, normalEncoding) * 24
                normalStream.Seek(_readPositionNormal, SeekOrigin.Begin)
                vertex = New Vertex3DWithNormal(ReadDouble2(vertexStream), ReadDouble2(vertexStream), ReadDouble2(vertexStream),
                                                ReadDouble2(normalStream), ReadDouble2(normalStream), ReadDouble2(normalStream))
                Dim ci As Integer = 0
                If vertexMap.TryGetValue(vertex, ci) Then
                    indices(i) = ci
                Else
                    indices(i) = numOfVerts
                    vertexMap.Add(vertex, numOfVerts)
                    numOfVerts += 1
                End If
            Next

            ' Six doubles per vertex, position then normal, interleaved: vertex k occupies
            ' positions(6k) through positions(6k+5).
            positions = New Double(vertexMap.Count * 6 - 1) {}
            i = 0
            For Each key As Vertex3DWithNormal In vertexMap.Keys
                positions(i) = key.X
                positions(i + 1) = key.Y
                positions(i + 2) = key.Z
                positions(i + 3) = key.Xn
                positions(i + 4) = key.Yn
                positions(i + 5) = key.Zn
                i += 6
            Next
        End Sub
    End Class
End Namespace
