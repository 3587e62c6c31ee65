' Serializes triangle meshes into one byte array and reads them back. The layout is three vertex
' indices per triangle, then one record per vertex, then, in some overloads, a run of face
' indices. A vertex record holds three position doubles, plus three normal doubles when normals
' are kept. Each Push overload sets the counts and index formats, sizes a ContiguousMemoryStream,
' writes the blocks in that order and hands the stream to SaveStorageCapacity, which keeps the
' bytes in _geometryData. In the array overloads, when the input vertex count equals three times
' the triangle count, equal vertices are merged first; otherwise the given indices and vertices
' are written as they are. The Get and Extract methods open a read stream over _geometryData and
' rely on TriangleCount, VertexCount, FaceIndiciesCount, _indexFormat, _faceIndexFormat and
' _hasNormals still describing the most recent push.
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Serialization

    ''' <summary>
    ''' Extends GeometryFormat_v2 by overriding its push and read paths. The counts, the two index
    ''' formats, _hasNormals, _geometryData and _isClosed act as state shared between a push and
    ''' every later read, so a push replaces everything a previous push stored.
    ''' </summary>
    Friend NotInheritable Class GeometryFormat_v3
        Inherits GeometryFormat_v2

        ''' <summary>
        ''' Tells readers whether records are 48 bytes (position plus normal) or VertexSize bytes.
        ''' GetTriangles, ExtractGeometry, ExtractIndexedGeometry and ExtractFaceIndices pick their
        ''' stride from it, so it must match the layout written by the last push.
        ''' </summary>
        Friend Overrides ReadOnly Property VerticiesHaveNormals As Boolean
            Get
                ' _hasNormals is assigned at the start of every push, so it always describes the
                ' geometry currently in _geometryData.
                Return _hasNormals
            End Get
        End Property

#Region "Push Methods"

        ''' <summary>
        ''' Builds an indexed mesh from a triangle sequence in two passes. The first pass gives each
        ''' distinct vertex the next free index in order of first appearance. The second pass writes
        ''' three indices per triangle, and then the distinct vertices are written in that same
        ''' order. The sequence is enumerated twice, so it must yield the same triangles both times;
        ''' a vertex first met in the second pass has no dictionary entry, and the lookup throws
        ''' KeyNotFoundException.
        ''' </summary>
        Friend Overrides Sub PushGeometry(ByVal triangles As IEnumerable(Of Triangle3D), ByVal key As Integer)

            Dim geometry As ContiguousMemoryStream
            Dim triangle As Triangle3D
            Dim serializedFacesSize As Integer

            ' Cleared before writing so readers use VertexSize-byte records for this geometry,
            ' even if an earlier push stored normals.
            _hasNormals = False

            ' Maps each distinct vertex, by the vertex type's equality, to its output index, while
            ' vertexList keeps the same vertices in index order. Together they keep index k in the
            ' triangle block pointing at the k-th record written below.
            Dim originElementSequence As New Dictionary(Of Vertex3D, Integer) 'Dient zur Reihenfolgebestimmung
            Dim vertexList As New List(Of Vertex3D)
            Me.SetTriangleCount(0)
            Dim vertex As Vertex3D
            Dim i As Integer = 0

            ' Example: triangles (A,B,C) and (C,B,D) give A=0, B=1, C=2, D=3, so four vertex
            ' records are written instead of six.
            For Each triangle In triangles
                Me.IncrementIterator()
                If Not originElementSequence.ContainsKey(triangle.Vertex1) Then
                    originElementSequence.Add(triangle.Vertex1, i)
                    vertexList.Add(triangle.Vertex1)
                    i += 1
                End If

                If Not originElementSequence.ContainsKey(triangle.Vertex2) Then
                    originElementSequence.Add(triangle.Vertex2, i)
                    vertexList.Add(triangle.Vertex2)
                    i += 1
                End If

                If Not originElementSequence.ContainsKey(triangle.Vertex3) Then
                    originElementSequence.Add(triangle.Vertex3, i)
                    vertexList.Add(triangle.Vertex3)
                    i += 1
                End If
            Next

            ' The index width can only be chosen after the first pass, because it depends on the
            ' number of distinct vertices. CByte of the returned format is used throughout as the
            ' number of bytes per index.
            _indexFormat = Me.Checksum(originElementSequence.Count)
            ' The buffer size is the index block plus the vertex block. Example: 2 triangles, 4
            ' distinct vertices and a format converting to 2 give 2*3*2 = 12 bytes plus
            ' 4*VertexSize.
            serializedFacesSize = Me.TriangleCount * 3 * CByte(_indexFormat)
            Me.SetVertexCount(originElementSequence.Count)
            serializedFacesSize += Me.VertexCount * VertexSize
            geometry = New ContiguousMemoryStream(serializedFacesSize)

            ' Second pass: each corner is translated through the dictionary, so the triangle block
            ' holds output indices and not positions.
            For Each triangle In triangles
                ''Store the triangle
                Me.PushCooidneates(geometry, _indexFormat, originElementSequence(triangle.Vertex1))
                Me.PushCooidneates(geometry, _indexFormat, originElementSequence(triangle.Vertex2))
                Me.PushCooidneates(geometry, _indexFormat, originElementSequence(triangle.Vertex3))
            Next

            'Jetzt vertexpositions schreiben
            For Each vertex In vertexList
                ''Speichere die Koordinaten
                geometry.WriteDouble(vertex.X)
                geometry.WriteDouble(vertex.Y)
                geometry.WriteDouble(vertex.Z)
            Next
            ' Only the stored byte array outlives the call; the stream, dictionary and list are
            ' released here.
            Me.SaveStorageCapacity(geometry)
            geometry = Nothing

            originElementSequence = Nothing
            vertexList = Nothing
        End Sub

        ''' <summary>
        ''' Uses the same two-pass scheme as the position-only PushGeometry, but vertices are keyed
        ''' on position and normal together. Two corners at one point with different normals
        ''' therefore keep separate indices. Each record is six doubles, and the normals are written
        ''' exactly as given, without the IsValidNormal substitution the array overloads apply.
        ''' </summary>
        Friend Overrides Sub PushGeometryWithNormals(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal id As Integer)

            Dim geometry As ContiguousMemoryStream
            Dim triangle As Triangle3DWithNormals
            Dim serializedFacesSize As Integer

            _hasNormals = True

            ' Equality here includes the normal components, so merging happens only for vertices
            ' that agree in all six values.
            Dim originElementSequence As New Dictionary(Of Vertex3DWithNormal, Integer) 'Dient zur Reihenfolgebestimmung
            Dim vertexList As New List(Of Vertex3DWithNormal)
            Me.SetTriangleCount(0)
            Dim vertex As Vertex3DWithNormal
            Dim i As Integer = 0

            For Each triangle In triangles
                Me.IncrementIterator()
                If Not originElementSequence.ContainsKey(triangle.Vertex1) Then
                    originElementSequence.Add(triangle.Vertex1, i)
                    vertexList.Add(triangle.Vertex1)
                    i += 1
                End If

                If Not originElementSequence.ContainsKey(triangle.Vertex2) Then
                    originElementSequence.Add(triangle.Vertex2, i)
                    vertexList.Add(triangle.Vertex2)
                    i += 1
                End If

                If Not originElementSequence.ContainsKey(triangle.Vertex3) Then
                    originElementSequence.Add(triangle.Vertex3, i)
                    vertexList.Add(triangle.Vertex3)
                    i += 1
                End If
            Next

            _indexFormat = Me.Checksum(originElementSequence.Count)
            serializedFacesSize = Me.TriangleCount * 3 * CByte(_indexFormat)
            ' Vertex and normal counts are equal because every record carries exactly one normal.
            Me.SetVertexCount(vertexList.Count)
            Me.SetNormalCount(vertexList.Count)
            ' 48 bytes is six doubles of 8 bytes each: X, Y, Z, Xn, Yn, Zn.
            serializedFacesSize += Me.VertexCount * 48
            geometry = New ContiguousMemoryStream(serializedFacesSize)

            ' The indices written here are record numbers in the 48-byte vertex block that
            ' follows.
            For Each triangle In triangles
                ''Store the triangle
                Me.PushCooidneates(geometry, _indexFormat, originElementSequence(triangle.Vertex1))
                Me.PushCooidneates(geometry, _indexFormat, originElementSequence(triangle.Vertex2))
                Me.PushCooidneates(geometry, _indexFormat, originElementSequence(triangle.Vertex3))
            Next

            'Jetzt vertexpositions schreiben
            For Each vertex In vertexList
                ''Speichere die Koordinaten
                geometry.WriteDouble(vertex.X)
                geometry.WriteDouble(vertex.Y)
                geometry.WriteDouble(vertex.Z)
                geometry.WriteDouble(vertex.Xn)
                geometry.WriteDouble(vertex.Yn)
                geometry.WriteDouble(vertex.Zn)
            Next
            Me.SaveStorageCapacity(geometry)
            geometry = Nothing

            originElementSequence = Nothing
            vertexList = Nothing
        End Sub

#End Region

#Region "Extract Indexed Vertecies Analog Methods"

        ''' <summary>
        ''' Takes flat arrays: VertexArray holds three doubles per vertex and TriangleArray three
        ''' indices per triangle. When the vertex count is not three times the triangle count, the
        ''' input is treated as already indexed and copied straight through. When it is, each
        ''' triangle corner is taken to own one vertex, and equal vertices are merged before
        ''' writing.
        ''' </summary>
        Friend Overrides Sub PushGeometry(ByVal VertexArray() As Double, ByVal TriangleArray() As Integer, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer)

            Dim VertexCounter As Integer
            Dim vertexMapingCounter As Integer
            Dim TriangleCounter As Integer
            Dim originIndex As Integer
            Dim triangleIndex As Integer
            Dim geometryContent As ContiguousMemoryStream
            Dim serializedGeometrySize As Integer
            Dim originElementSequence As Dictionary(Of Vertex3D, Integer)
            Dim vertex As Vertex3D
            Dim mappingDictionary As Dictionary(Of Integer, Integer)
            Dim vertexList As List(Of Vertex3D)

            _hasNormals = False
            Me.SetTriangleCount(inputTriangleCount)

            ' Example: 4 vertices for 2 triangles (4 <> 6) take this branch; 6 vertices for 2
            ' triangles take the merging branch. Indices in this branch are written unchecked, so
            ' they must already lie between 0 and inputVertexCount - 1.
            If inputVertexCount <> inputTriangleCount * 3 Then
                Me.SetVertexCount(inputVertexCount)
                _indexFormat = Me.Checksum(Me.VertexCount)
                serializedGeometrySize = Me.TriangleCount * 3 * CByte(_indexFormat)
                serializedGeometrySize += Me.VertexCount * VertexSize
                geometryContent = New ContiguousMemoryStream(serializedGeometrySize)

                ' The index block comes first and keeps TriangleArray order.
                For TriangleCounter = 0 To Me.TriangleCount * 3 - 1
                    Me.PushCooidneates(geometryContent, _indexFormat, TriangleArray(TriangleCounter))
                Next

                'Jetzt vertexpositions schreiben
                For VertexCounter = 0 To Me.VertexCount * 3 - 1
                    ' Positions are copied unchanged, three doubles per vertex in array order, so
                    ' VertexArray must hold at least VertexCount*3 values.
                    geometryContent.WriteDouble(VertexArray(VertexCounter))
                Next
            Else
                ' Merging branch. originElementSequence finds the first occurrence of each vertex
                ' value, and vertexList keeps the surviving vertices in index order.
                ' mappingDictionary turns an input vertex position into its merged index.
                originElementSequence = New Dictionary(Of Vertex3D, Integer) 'Dient zur Reihenfolgebestimmung
                vertexList = New List(Of Vertex3D)
                mappingDictionary = New Dictionary(Of Integer, Integer)(inputVertexCount)
                originIndex = 0
                vertexMapingCounter = 0

                ' The bound (inputVertexCount - 1) * 3 makes VertexCounter the start of each
                ' vertex triple: 0, 3, 6 and so on. With zero vertices the bound is negative and
                ' the loop does not run.
                For VertexCounter = 0 To (inputVertexCount - 1) * 3 Step 3
                    'Get the next vertex
                    vertex = New Vertex3D(VertexArray(VertexCounter), VertexArray(VertexCounter + 1), VertexArray(VertexCounter + 2))
                    'If vertex is new, add it to the vertexlist and update the indexlist
                    If Not originElementSequence.TryGetValue(vertex, triangleIndex) Then
                        ' A new vertex takes the next merged index; a repeated vertex keeps the
                        ' index that TryGetValue returned.
                        triangleIndex = vertexMapingCounter
                        'Update the indexlist (orginElementSequence)
                        originElementSequence.Add(vertex, triangleIndex)
                        'Add the vertex to the vertexlist
                        vertexList.Add(vertex)
                        'Increment the counter for the next vertex
                        vertexMapingCounter += 1
                    End If
                    ' Every input position gets an entry, duplicate or not, so the keys never
                    ' collide. Example: input A,B,C,A,C,D maps 0 to 0, 1 to 1, 2 to 2, 3 to 0, 4
                    ' to 2 and 5 to 3.
                    mappingDictionary.Add(originIndex, triangleIndex)
                    originIndex += 1
                Next

                ' The count and index width now follow the merged vertices, so the buffer can be
                ' smaller than the input implied.
                Me.SetVertexCount(vertexList.Count)
                _indexFormat = Me.Checksum(Me.VertexCount)
                serializedGeometrySize = Me.TriangleCount * 3 * CByte(_indexFormat)
                serializedGeometrySize += Me.VertexCount * VertexSize
                geometryContent = New ContiguousMemoryStream(serializedGeometrySize)

                ' TriangleArray entries are input vertex positions and are rewritten through
                ' mappingDictionary. An entry outside 0 to inputVertexCount - 1 has no key and
                ' throws KeyNotFoundException.
                For TriangleCounter = 0 To Me.TriangleCount * 3 - 1
                    Me.PushCooidneates(geometryContent, _indexFormat, mappingDictionary(TriangleArray(TriangleCounter)))
                Next

                'Jetzt vertexpositions schreiben
                For Each vertex In vertexList
                    ''Speichere die Koordinaten
                    geometryContent.WriteDouble(vertex.X)
                    geometryContent.WriteDouble(vertex.Y)
                    geometryContent.WriteDouble(vertex.Z)
                Next
            End If

            ' Both branches leave geometryContent assigned, so the stored bytes always come from
            ' the branch taken.
            Me.SaveStorageCapacity(geometryContent)

            geometryContent = Nothing
            originElementSequence = Nothing
            mappingDictionary = Nothing
            vertexList = Nothing
        End Sub

        ''' <summary>
        ''' Erstelle Dreiecke aus Koordinaten und Normalvektoren. Die Values der Dreiecke liegen mit der TriangleArray noch ungeordnet vor.
        ''' </summary>
        Friend Overrides Sub PushGeometryWithNormals(ByVal VertexArray() As Double, ByVal TriangleArray() As Integer, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer)

            ' The arrays interleave six doubles per vertex: X, Y, Z, Xn, Yn, Zn. Unlike the
            ' position-only version, the pass-through branch drops triangles that reference
            ' vertices beyond the input. In both branches, normals that fail IsValidNormal are
            ' replaced by (1, 0, 0).
            Dim VertexCounter As Integer
            Dim vertexMapingCounter As Integer
            Dim TriangleCounter As Integer
            Dim originIndex As Integer
            Dim triangleIndex As Integer
            Dim indexBlockSize As Integer
            Dim maxVertexIndex As Integer
            Dim validTriangleCount As Integer
            Dim geometryContent As ContiguousMemoryStream
            Dim serializedGeometrySize As Integer
            Dim originElementSequence As Dictionary(Of Vertex3DWithNormal, Integer)
            Dim vertex As Vertex3DWithNormal
            Dim mappingDictionary As Dictionary(Of Integer, Integer)
            Dim vertexList As List(Of Vertex3DWithNormal)

            _hasNormals = True
            Me.SetTriangleCount(inputTriangleCount)

            If inputVertexCount <> inputTriangleCount * 3 Then
                Me.SetVertexCount(inputVertexCount)
                _indexFormat = Me.Checksum(Me.VertexCount)
                indexBlockSize = 3 * CByte(_indexFormat)
                serializedGeometrySize = Me.TriangleCount * indexBlockSize
                serializedGeometrySize += Me.VertexCount * 48
                geometryContent = New ContiguousMemoryStream(serializedGeometrySize)
                ' Only the upper bound is tested: a triangle with any index greater than
                ' VertexCount - 1 is left out of the triangle block.
                maxVertexIndex = Me.VertexCount - 1
                validTriangleCount = Me.TriangleCount

                ' Example: with VertexCount 4, a triangle (1, 2, 7) is skipped and
                ' validTriangleCount drops by one, so the block holds three fewer indices than
                ' TriangleCount had announced.
                For TriangleCounter = 0 To Me.TriangleCount * 3 - 1 Step 3
                    If TriangleArray(TriangleCounter) > maxVertexIndex OrElse TriangleArray(TriangleCounter + 1) > maxVertexIndex OrElse TriangleArray(TriangleCounter + 2) > maxVertexIndex Then
                        validTriangleCount -= 1
                    Else
                        Me.PushCooidneates(geometryContent, _indexFormat, TriangleArray(TriangleCounter))
                        Me.PushCooidneates(geometryContent, _indexFormat, TriangleArray(TriangleCounter + 1))
                        Me.PushCooidneates(geometryContent, _indexFormat, TriangleArray(TriangleCounter + 2))
                    End If
                Next

                ' TriangleCount is corrected after filtering so readers size the index block from
                ' the triangles actually written. The stream was sized for the unfiltered count,
                ' so it can hold more capacity than was written.
                Me.SetTriangleCount(validTriangleCount)

                'Jetzt vertexpositions schreiben
                For VertexCounter = 0 To Me.VertexCount * 6 - 1 Step 6
                    geometryContent.WriteDouble(VertexArray(VertexCounter))
                    geometryContent.WriteDouble(VertexArray(VertexCounter + 1))
                    geometryContent.WriteDouble(VertexArray(VertexCounter + 2))
                    ' An invalid normal is replaced rather than dropped, keeping every record at
                    ' 48 bytes so a record's offset stays index * 48.
                    If Me.IsValidNormal(VertexArray(VertexCounter + 3), VertexArray(VertexCounter + 4), VertexArray(VertexCounter + 5)) Then
                        geometryContent.WriteDouble(VertexArray(VertexCounter + 3))
                        geometryContent.WriteDouble(VertexArray(VertexCounter + 4))
                        geometryContent.WriteDouble(VertexArray(VertexCounter + 5))
                    Else
                        geometryContent.WriteDouble(1.0)
                        geometryContent.WriteDouble(0.0)
                        geometryContent.WriteDouble(0.0)
                    End If
                Next
            Else
                ' Vertices are merged only when both position and normal match.
                originElementSequence = New Dictionary(Of Vertex3DWithNormal, Integer) 'Dient zur Reihenfolgebestimmung
                vertexList = New List(Of Vertex3DWithNormal)
                mappingDictionary = New Dictionary(Of Integer, Integer)(inputVertexCount)
                originIndex = 0
                vertexMapingCounter = 0

                'In each run one vertex, type vertexWithNormal, made of 2 * 3 coordinates is constructed and the index updated
                For VertexCounter = 0 To (inputVertexCount - 1) * 6 Step 6
                    ' Built from the raw normal values. The IsValidNormal substitution happens
                    ' only on output, so two vertices with different invalid normals stay separate
                    ' records even though both are written as (1, 0, 0).
                    vertex = New Vertex3DWithNormal(VertexArray(VertexCounter), VertexArray(VertexCounter + 1), VertexArray(VertexCounter + 2), VertexArray(VertexCounter + 3), VertexArray(VertexCounter + 4), VertexArray(VertexCounter + 5))

                    If Not originElementSequence.TryGetValue(vertex, triangleIndex) Then
                        triangleIndex = vertexMapingCounter
                        'Update the indexlist (orginElementSequence)
                        originElementSequence.Add(vertex, triangleIndex)
                        'Add the vertex to the vertexlist
                        vertexList.Add(vertex)
                        'Increment the counter for the next vertex
                        vertexMapingCounter += 1
                    End If
                    mappingDictionary.Add(originIndex, triangleIndex)
                    originIndex += 1
                Next

                ' Both counts follow the merged list, because each kept vertex contributes exactly
                ' one normal.
                Me.SetVertexCount(vertexList.Count)
                Me.SetNormalCount(vertexList.Count)
                _indexFormat = Me.Checksum(Me.VertexCount)
                serializedGeometrySize = Me.TriangleCount * 3 * CByte(_indexFormat)
                serializedGeometrySize += Me.VertexCount * 48
                geometryContent = New ContiguousMemoryStream(serializedGeometrySize)

                ' Three merged indices per triangle. This branch does no filtering, so every
                ' TriangleArray entry must be a valid input position.
                For TriangleCounter = 0 To (Me.TriangleCount - 1) * 3 Step 3
                    Me.PushCooidneates(geometryContent, _indexFormat, mappingDictionary(TriangleArray(TriangleCounter)))
                    Me.PushCooidneates(geometryContent, _indexFormat, mappingDictionary(TriangleArray(TriangleCounter + 1)))
                    Me.PushCooidneates(geometryContent, _indexFormat, mappingDictionary(TriangleArray(TriangleCounter + 2)))
                Next

                'Jetzt vertexpositions schreiben
                For Each vertex In vertexList
                    ''Speichere die Koordinaten
                    geometryContent.WriteDouble(vertex.X)
                    geometryContent.WriteDouble(vertex.Y)
                    geometryContent.WriteDouble(vertex.Z)
                    ' The same substitution as in the pass-through branch keeps the merged output
                    ' consistent with it.
                    If Me.IsValidNormal(vertex.Xn, vertex.Yn, vertex.Zn) Then
                        geometryContent.WriteDouble(vertex.Xn)
                        geometryContent.WriteDouble(vertex.Yn)
                        geometryContent.WriteDouble(vertex.Zn)
                    Else
                        geometryContent.WriteDouble(1.0)
                        geometryContent.WriteDouble(0.0)
                        geometryContent.WriteDouble(0.0)
                    End If
                Next
            End If

            ' Storage happens once per call, after whichever branch ran.
            Me.SaveStorageCapacity(geometryContent)

            geometryContent = Nothing
            originElementSequence = Nothing
            mappingDictionary = Nothing
            vertexList = Nothing
        End Sub

        ''' <summary>
        ''' Accepts a normal only if each component lies in [-1, 1], the components are not all
        ''' zero, and none is NaN. The explicit NaN test is needed because NaN fails every
        ''' comparison and would pass the range checks. Example: (0, 0, 1) passes, while (0, 0, 0),
        ''' (1.5, 0, 0) and (NaN, 0, 0) fail. Vector length is not checked, so (1, 1, 1) passes.
        ''' </summary>
        Private Function IsValidNormal(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Boolean
            If x > 1.0 OrElse x < -1.0 Then Return False
            If y > 1.0 OrElse y < -1.0 Then Return False
            If z > 1.0 OrElse z < -1.0 Then Return False
            If x = 0.0 AndAlso y = 0.0 AndAlso z = 0.0 Then Return False
            If Double.IsNaN(x) OrElse Double.IsNaN(y) OrElse Double.IsNaN(z) Then Return False
            Return True
        End Function

#End Region

#Region "Extract Analoge Methods"

        ''' <summary>
        ''' Uses the same split as the two-array overload, adding a trailing block of face indices
        ''' after the vertices. The face indices are written with _faceIndexFormat. In both branches
        ''' they are copied as given and are not remapped through the merged vertex indices.
        ''' </summary>
        Friend Overrides Sub PushGeometry(ByVal coordinates() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer, ByVal inputFaceIndexCount As Integer)

            Dim counter As Integer
            Dim vertexMapingCounter As Integer
            Dim originIndex As Integer
            Dim referenceIndex As Integer
            Dim serializedGeometrySize As Integer
            Dim geometryChunk As ContiguousMemoryStream
            Dim VertexList As List(Of Vertex3D)
            Dim IndexDictionary As Dictionary(Of Vertex3D, Integer)
            Dim mappingDictionary As Dictionary(Of Integer, Integer)
            Dim NewVertex As Vertex3D

            _hasNormals = False
            Me.SetTriangleCount(inputTriangleCount)
            Me.SetFaceIndiciesCount(inputFaceIndexCount)

            ' The pass-through branch writes triangle indices and coordinates unchanged.
            If inputVertexCount <> inputTriangleCount * 3 Then
                Me.SetVertexCount(inputVertexCount)
                _indexFormat = Me.Checksum(Me.VertexCount)
                ' The face index width is derived from how many face indices there are, which is
                ' why FaceIndiciesCount is set before this line.
                _faceIndexFormat = Me.GetFaceIndexFormat(Me.FaceIndiciesCount)
                serializedGeometrySize = Me.TriangleCount * 3 * CByte(_indexFormat)
                serializedGeometrySize += Me.VertexCount * VertexSize
                serializedGeometrySize += Me.FaceIndiciesCount * CByte(_indexFormat)
                geometryChunk = New ContiguousMemoryStream(serializedGeometrySize)

                For counter = 0 To Me.TriangleCount * 3 - 1
                    Me.PushCooidneates(geometryChunk, _indexFormat, triangleIndicies(counter))
                Next

                For counter = 0 To Me.VertexCount * 3 - 1
                    geometryChunk.WriteDouble(coordinates(counter))
                Next

                ' Face indices come last, so a reader must step over the whole index block and
                ' vertex block before reaching them.
                For counter = 0 To Me.FaceIndiciesCount - 1
                    Me.PushCooidneates(geometryChunk, _faceIndexFormat, faceIndicies(counter))
                Next
            Else
                'Replacement class for Dictionary (reference, index)
                IndexDictionary = New Dictionary(Of Vertex3D, Integer)
                VertexList = New List(Of Vertex3D)
                mappingDictionary = New Dictionary(Of Integer, Integer)(inputVertexCount)
                originIndex = 0
                vertexMapingCounter = 0

                'Der Prozess geht durch die Liste der originalen Vertexe indem sie neu indiziert wird
                For counter = 0 To (inputVertexCount - 1) * 3 Step 3
                    ' This merging step matches the two-array overload; originIndex counts input
                    ' positions, which triangleIndicies refers to.
                    NewVertex = New Vertex3D(coordinates(counter), coordinates(counter + 1), coordinates(counter + 2))
                    If Not IndexDictionary.TryGetValue(NewVertex, referenceIndex) Then
                        referenceIndex = vertexMapingCounter
                        IndexDictionary.Add(NewVertex, referenceIndex)
                        VertexList.Add(NewVertex)
                        vertexMapingCounter += 1
                    End If
                    mappingDictionary.Add(originIndex, referenceIndex)
                    originIndex += 1
                Next

                Me.SetVertexCount(VertexList.Count)
                _indexFormat = Me.Checksum(Me.VertexCount)
                _faceIndexFormat = Me.GetFaceIndexFormat(Me.FaceIndiciesCount)
                serializedGeometrySize = Me.TriangleCount * 3 * CByte(_indexFormat)
                serializedGeometrySize += Me.VertexCount * VertexSize
                serializedGeometrySize += Me.FaceIndiciesCount * CByte(_indexFormat)
                geometryChunk = New ContiguousMemoryStream(serializedGeometrySize)

                For counter = 0 To Me.TriangleCount * 3 - 1
                    ' Each stored index is the merged index of the input position named in
                    ' triangleIndicies.
                    Me.PushCooidneates(geometryChunk, _indexFormat, mappingDictionary(triangleIndicies(counter)))
                Next

                For Each NewVertex In VertexList
                    geometryChunk.WriteDouble(NewVertex.X)
                    geometryChunk.WriteDouble(NewVertex.Y)
                    geometryChunk.WriteDouble(NewVertex.Z)
                Next

                ' These values are written as given, so after merging they are not translated to
                ' the new vertex numbering.
                For counter = 0 To Me.FaceIndiciesCount - 1
                    Me.PushCooidneates(geometryChunk, _faceIndexFormat, faceIndicies(counter))
                Next
            End If

            Me.SaveStorageCapacity(geometryChunk)

            geometryChunk = Nothing
            IndexDictionary = Nothing
            mappingDictionary = Nothing
            VertexList = Nothing
        End Sub

        ''' <summary>
        ''' Handles interleaved six-double vertices plus face indices. It combines the triangle
        ''' filtering and normal substitution of the two-array with-normals overload with the
        ''' trailing face index block.
        ''' </summary>
        Friend Overrides Sub PushGeometryWithNormals(ByVal coordinates() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer, ByVal inputFaceIndexCount As Integer)

            Dim counter As Integer
            Dim vertexMapingCounter As Integer
            Dim originIndex As Integer
            Dim referenceIndex As Integer
            Dim indexBlockSize As Integer
            Dim maxVertexIndex As Integer
            Dim validTriangleCount As Integer
            Dim serializedGeometrySize As Integer
            Dim geometryChunk As ContiguousMemoryStream
            Dim VertexList As List(Of Vertex3DWithNormal)
            Dim IndexDictionary As Dictionary(Of Vertex3DWithNormal, Integer)
            Dim mappingDictionary As Dictionary(Of Integer, Integer)
            Dim NewVertex As Vertex3DWithNormal

            _hasNormals = True
            Me.SetTriangleCount(inputTriangleCount)
            Me.SetFaceIndiciesCount(inputFaceIndexCount)

            If inputVertexCount <> inputTriangleCount * 3 Then
                Me.SetVertexCount(inputVertexCount)
                _indexFormat = Me.Checksum(Me.VertexCount)
                _faceIndexFormat = Me.GetFaceIndexFormat(Me.FaceIndiciesCount)
                indexBlockSize = 3 * CByte(_indexFormat)
                serializedGeometrySize = Me.TriangleCount * indexBlockSize
                serializedGeometrySize += Me.VertexCount * 48
                serializedGeometrySize += Me.FaceIndiciesCount * CByte(_indexFormat)
                geometryChunk = New ContiguousMemoryStream(serializedGeometrySize)
                ' As in the two-array version, triangles with an index above VertexCount - 1 are
                ' skipped and TriangleCount is lowered afterwards. Face indices are not filtered.
                maxVertexIndex = Me.VertexCount - 1
                validTriangleCount = Me.TriangleCount

                For counter = 0 To Me.TriangleCount * 3 - 1 Step 3
                    If triangleIndicies(counter) > maxVertexIndex OrElse triangleIndicies(counter + 1) > maxVertexIndex OrElse triangleIndicies(counter + 2) > maxVertexIndex Then
                        validTriangleCount -= 1
                    Else
                        Me.PushCooidneates(geometryChunk, _indexFormat, triangleIndicies(counter))
                        Me.PushCooidneates(geometryChunk, _indexFormat, triangleIndicies(counter + 1))
                        Me.PushCooidneates(geometryChunk, _indexFormat, triangleIndicies(counter + 2))
                    End If
                Next

                Me.SetTriangleCount(validTriangleCount)

                ' Step 6 moves one interleaved vertex per iteration, and invalid normals become
                ' (1, 0, 0).
                For counter = 0 To Me.VertexCount * 6 - 1 Step 6
                    geometryChunk.WriteDouble(coordinates(counter))
                    geometryChunk.WriteDouble(coordinates(counter + 1))
                    geometryChunk.WriteDouble(coordinates(counter + 2))
                    If Me.IsValidNormal(coordinates(counter + 3), coordinates(counter + 4), coordinates(counter + 5)) Then
                        geometryChunk.WriteDouble(coordinates(counter + 3))
                        geometryChunk.WriteDouble(coordinates(counter + 4))
                        geometryChunk.WriteDouble(coordinates(counter + 5))
                    Else
                        geometryChunk.WriteDouble(1.0)
                        geometryChunk.WriteDouble(0.0)
                        geometryChunk.WriteDouble(0.0)
                    End If
                Next

                For counter = 0 To Me.FaceIndiciesCount - 1
                    Me.PushCooidneates(geometryChunk, _faceIndexFormat, faceIndicies(counter))
                Next
            Else
                'Replacement class for Dictionary (reference, index)
                IndexDictionary = New Dictionary(Of Vertex3DWithNormal, Integer)
                VertexList = New List(Of Vertex3DWithNormal)
                mappingDictionary = New Dictionary(Of Integer, Integer)(inputVertexCount)
                originIndex = 0
                vertexMapingCounter = 0

                'Der Prozess geht durch die Liste der originalen Vertexe indem sie neu indiziert wird
                For counter = 0 To (inputVertexCount - 1) * 6 Step 6
                    ' Vertices are merged on all six values, with originIndex counting input
                    ' positions.
                    NewVertex = New Vertex3DWithNormal(coordinates(counter), coordinates(counter + 1), coordinates(counter + 2), coordinates(counter + 3), coordinates(counter + 4), coordinates(counter + 5))
                    If Not IndexDictionary.TryGetValue(NewVertex, referenceIndex) Then
                        referenceIndex = vertexMapingCounter
                        IndexDictionary.Add(NewVertex, referenceIndex)
                        VertexList.Add(NewVertex)
                        vertexMapingCounter += 1
                    End If
                    mappingDictionary.Add(originIndex, referenceIndex)
                    originIndex += 1
                Next

                ' Vertex and normal counts both follow the merged list.
                Me.SetVertexCount(VertexList.Count)
                Me.SetNormalCount(VertexList.Count)
                _indexFormat = Me.Checksum(Me.VertexCount)
                _faceIndexFormat = Me.GetFaceIndexFormat(Me.FaceIndiciesCount)
                serializedGeometrySize = Me.TriangleCount * 3 * CByte(_indexFormat)
                serializedGeometrySize += Me.VertexCount * 48
                serializedGeometrySize += Me.FaceIndiciesCount * CByte(_indexFormat)
                geometryChunk = New ContiguousMemoryStream(serializedGeometrySize)

                ' This branch does no filtering, so every triangle index must be a valid input
                ' position.
                For counter = 0 To (Me.TriangleCount - 1) * 3 Step 3
                    Me.PushCooidneates(geometryChunk, _indexFormat, mappingDictionary(triangleIndicies(counter)))
                    Me.PushCooidneates(geometryChunk, _indexFormat, mappingDictionary(triangleIndicies(counter + 1)))
                    Me.PushCooidneates(geometryChunk, _indexFormat, mappingDictionary(triangleIndicies(counter + 2)))
                Next

                For Each NewVertex In VertexList
                    geometryChunk.WriteDouble(NewVertex.X)
                    geometryChunk.WriteDouble(NewVertex.Y)
                    geometryChunk.WriteDouble(NewVertex.Z)
                    If Me.IsValidNormal(NewVertex.Xn, NewVertex.Yn, NewVertex.Zn) Then
                        geometryChunk.WriteDouble(NewVertex.Xn)
                        geometryChunk.WriteDouble(NewVertex.Yn)
                        geometryChunk.WriteDouble(NewVertex.Zn)
                    Else
                        geometryChunk.WriteDouble(1.0)
                        geometryChunk.WriteDouble(0.0)
                        geometryChunk.WriteDouble(0.0)
                    End If
                Next

                ' Face indices are copied unchanged after the vertex block.
                For counter = 0 To Me.FaceIndiciesCount - 1
                    Me.PushCooidneates(geometryChunk, _faceIndexFormat, faceIndicies(counter))
                Next
            End If

            Me.SaveStorageCapacity(geometryChunk)

            geometryChunk = Nothing
            IndexDictionary = Nothing
            mappingDictionary = Nothing
            VertexList = Nothing
        End Sub

#End Region

#Region "Extraktion WithTransform"

        ''' <summary>
        ''' Appends a second vertex set, additionalCoordinates, after the primary one. In the
        ''' pass-through branch both sets are written back to back, so the first additional vertex
        ''' has index inputVertexCount. In the merging branch, the additional vertices join the same
        ''' dictionary, and input position numbering continues after the primary vertices.
        ''' </summary>
        Friend Overrides Sub PushGeometry(ByVal coordinates() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer, ByVal additionalCoordinates() As Double,
                                          ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer, ByVal inputFaceIndexCount As Integer, ByVal additionalVertexCount As Integer)

            Dim counter As Integer
            Dim vertexMapingCounter As Integer
            Dim originIndex As Integer
            Dim referenceIndex As Integer
            Dim serializedGeometrySize As Integer
            Dim geometryChunk As ContiguousMemoryStream
            Dim VertexList As List(Of Vertex3D)
            Dim IndexDictionary As Dictionary(Of Vertex3D, Integer)
            Dim mappingDictionary As Dictionary(Of Integer, Integer)
            Dim NewVertex As Vertex3D

            _hasNormals = False
            Me.SetTriangleCount(inputTriangleCount)
            Me.SetFaceIndiciesCount(inputFaceIndexCount)

            If inputVertexCount <> inputTriangleCount * 3 Then
                ' VertexCount covers the primary and additional records, and the index width is
                ' chosen for the total. Example: 10 primary and 4 additional vertices give
                ' VertexCount 14 and valid indices 0 to 13.
                Me.SetVertexCount(inputVertexCount + additionalVertexCount)
                _indexFormat = Me.Checksum(Me.VertexCount)
                _faceIndexFormat = Me.GetFaceIndexFormat(Me.FaceIndiciesCount)
                serializedGeometrySize = Me.TriangleCount * 3 * CByte(_indexFormat)
                serializedGeometrySize += Me.VertexCount * VertexSize
                serializedGeometrySize += Me.FaceIndiciesCount * CByte(_indexFormat)
                geometryChunk = New ContiguousMemoryStream(serializedGeometrySize)

                For counter = 0 To Me.TriangleCount * 3 - 1
                    Me.PushCooidneates(geometryChunk, _indexFormat, triangleIndicies(counter))
                Next

                ' Primary positions are written first, three doubles each, and the additional ones
                ' follow directly.
                For counter = 0 To inputVertexCount * 3 - 1
                    geometryChunk.WriteDouble(coordinates(counter))
                Next

                For counter = 0 To additionalVertexCount * 3 - 1
                    geometryChunk.WriteDouble(additionalCoordinates(counter))
                Next

                ' In this overload, face indices are written without any shift.
                For counter = 0 To Me.FaceIndiciesCount - 1
                    Me.PushCooidneates(geometryChunk, _faceIndexFormat, faceIndicies(counter))
                Next
            Else
                'Replacement class for Dictionary (reference, index)
                IndexDictionary = New Dictionary(Of Vertex3D, Integer)
                VertexList = New List(Of Vertex3D)
                mappingDictionary = New Dictionary(Of Integer, Integer)(inputVertexCount)
                originIndex = 0
                vertexMapingCounter = 0

                ' The primary vertices are merged first, so they keep the lowest merged indices.
                For counter = 0 To (inputVertexCount - 1) * 3 Step 3
                    NewVertex = New Vertex3D(coordinates(counter), coordinates(counter + 1), coordinates(counter + 2))
                    If Not IndexDictionary.TryGetValue(NewVertex, referenceIndex) Then
                        referenceIndex = vertexMapingCounter
                        IndexDictionary.Add(NewVertex, referenceIndex)
                        VertexList.Add(NewVertex)
                        vertexMapingCounter += 1
                    End If
                    mappingDictionary.Add(originIndex, referenceIndex)
                    originIndex += 1
                Next

                ' Additional vertices share the dictionary with the primary ones, so an additional
                ' vertex equal to a primary vertex reuses its index. originIndex continues from
                ' the primary count, so input position inputVertexCount + k names the k-th
                ' additional vertex.
                For counter = 0 To (Me.FaceVertexCount - 1) * 3 Step 3
                    NewVertex = New Vertex3D(additionalCoordinates(counter), additionalCoordinates(counter + 1), additionalCoordinates(counter + 2))
                    If Not IndexDictionary.TryGetValue(NewVertex, referenceIndex) Then
                        referenceIndex = vertexMapingCounter
                        IndexDictionary.Add(NewVertex, referenceIndex)
                        VertexList.Add(NewVertex)
                        vertexMapingCounter += 1
                    End If
                    mappingDictionary.Add(originIndex, referenceIndex)
                    originIndex += 1
                Next

                Me.SetVertexCount(VertexList.Count)
                _indexFormat = Me.Checksum(Me.VertexCount)
                _faceIndexFormat = Me.GetFaceIndexFormat(Me.FaceIndiciesCount)
                serializedGeometrySize = Me.TriangleCount * 3 * CByte(_indexFormat)
                serializedGeometrySize += Me.VertexCount * VertexSize
                serializedGeometrySize += Me.FaceIndiciesCount * CByte(_indexFormat)
                geometryChunk = New ContiguousMemoryStream(serializedGeometrySize)

                ' Triangle indices refer to combined input positions and are translated to merged
                ' indices.
                For counter = 0 To Me.TriangleCount * 3 - 1
                    Me.PushCooidneates(geometryChunk, _indexFormat, mappingDictionary(triangleIndicies(counter)))
                Next

                For Each NewVertex In VertexList
                    geometryChunk.WriteDouble(NewVertex.X)
                    geometryChunk.WriteDouble(NewVertex.Y)
                    geometryChunk.WriteDouble(NewVertex.Z)
                Next

                For counter = 0 To Me.FaceIndiciesCount - 1
                    Me.PushCooidneates(geometryChunk, _faceIndexFormat, faceIndicies(counter))
                Next
            End If

            Me.SaveStorageCapacity(geometryChunk)

            geometryChunk = Nothing
            IndexDictionary = Nothing
            mappingDictionary = Nothing
            VertexList = Nothing
        End Sub

        ''' <summary>
        ''' Normal-bearing version of the additional-vertex push. In the pass-through branch,
        ''' triangles may reference only primary vertices, and the size of the appended set is
        ''' recorded. Non-negative face indices are also shifted by inputVertexCount so they point
        ''' into the additional block.
        ''' </summary>
        Friend Overrides Sub PushGeometryWithNormals(ByVal coordinates() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer, ByVal additionalCoordinates() As Double,
                                                     ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer, ByVal inputFaceIndexCount As Integer, ByVal additionalVertexCount As Integer)

            Dim counter As Integer
            Dim vertexMapingCounter As Integer
            Dim originIndex As Integer
            Dim referenceIndex As Integer
            Dim indexBlockSize As Integer
            Dim maxVertexIndex As Integer
            Dim validTriangleCount As Integer
            Dim faceIndex As Integer
            Dim serializedGeometrySize As Integer
            Dim geometryChunk As ContiguousMemoryStream
            Dim VertexList As List(Of Vertex3DWithNormal)
            Dim IndexDictionary As Dictionary(Of Vertex3DWithNormal, Integer)
            Dim mappingDictionary As Dictionary(Of Integer, Integer)
            Dim NewVertex As Vertex3DWithNormal

            _hasNormals = True
            Me.SetTriangleCount(inputTriangleCount)
            Me.SetFaceIndiciesCount(inputFaceIndexCount)

            If inputVertexCount <> inputTriangleCount * 3 Then
                Me.SetVertexCount(inputVertexCount + additionalVertexCount)
                ' Records how many of the VertexCount records belong to the appended set.
                Me.SetSecondaryVertexCount(additionalVertexCount)
                _indexFormat = Me.Checksum(Me.VertexCount)
                _faceIndexFormat = Me.GetFaceIndexFormat(Me.FaceIndiciesCount)
                indexBlockSize = 3 * CByte(_indexFormat)
                serializedGeometrySize = Me.TriangleCount * indexBlockSize
                serializedGeometrySize += Me.VertexCount * 48
                serializedGeometrySize += Me.FaceIndiciesCount * CByte(_indexFormat)
                geometryChunk = New ContiguousMemoryStream(serializedGeometrySize)
                ' The bound is inputVertexCount - 1, not VertexCount - 1, so a triangle that
                ' touches an additional vertex is dropped.
                maxVertexIndex = inputVertexCount - 1
                validTriangleCount = Me.TriangleCount

                For counter = 0 To Me.TriangleCount * 3 - 1 Step 3
                    If triangleIndicies(counter) > maxVertexIndex OrElse triangleIndicies(counter + 1) > maxVertexIndex OrElse triangleIndicies(counter + 2) > maxVertexIndex Then
                        validTriangleCount -= 1
                    Else
                        Me.PushCooidneates(geometryChunk, _indexFormat, triangleIndicies(counter))
                        Me.PushCooidneates(geometryChunk, _indexFormat, triangleIndicies(counter + 1))
                        Me.PushCooidneates(geometryChunk, _indexFormat, triangleIndicies(counter + 2))
                    End If
                Next

                Me.SetTriangleCount(validTriangleCount)

                ' Primary records come first, then additional records from index inputVertexCount
                ' onward; both are 48 bytes with normal substitution.
                For counter = 0 To inputVertexCount * 6 - 1 Step 6
                    geometryChunk.WriteDouble(coordinates(counter))
                    geometryChunk.WriteDouble(coordinates(counter + 1))
                    geometryChunk.WriteDouble(coordinates(counter + 2))
                    If Me.IsValidNormal(coordinates(counter + 3), coordinates(counter + 4), coordinates(counter + 5)) Then
                        geometryChunk.WriteDouble(coordinates(counter + 3))
                        geometryChunk.WriteDouble(coordinates(counter + 4))
                        geometryChunk.WriteDouble(coordinates(counter + 5))
                    Else
                        geometryChunk.WriteDouble(1.0)
                        geometryChunk.WriteDouble(0.0)
                        geometryChunk.WriteDouble(0.0)
                    End If
                Next

                ' Reads additionalCoordinates in the same six-double layout as coordinates.
                For counter = 0 To additionalVertexCount * 6 - 1 Step 6
                    geometryChunk.WriteDouble(additionalCoordinates(counter))
                    geometryChunk.WriteDouble(additionalCoordinates(counter + 1))
                    geometryChunk.WriteDouble(additionalCoordinates(counter + 2))
                    If Me.IsValidNormal(additionalCoordinates(counter + 3), additionalCoordinates(counter + 4), additionalCoordinates(counter + 5)) Then
                        geometryChunk.WriteDouble(additionalCoordinates(counter + 3))
                        geometryChunk.WriteDouble(additionalCoordinates(counter + 4))
                        geometryChunk.WriteDouble(additionalCoordinates(counter + 5))
                    Else
                        geometryChunk.WriteDouble(1.0)
                        geometryChunk.WriteDouble(0.0)
                        geometryChunk.WriteDouble(0.0)
                    End If
                Next

                For counter = 0 To Me.FaceIndiciesCount - 1
                    faceIndex = faceIndicies(counter)
                    ' Non-negative values are positions within the additional set and become
                    ' absolute record indices; negative values are written unchanged. Example:
                    ' with inputVertexCount 10, face index 3 becomes 13 and -1 stays -1.
                    If faceIndex >= 0 Then
                        faceIndex += inputVertexCount
                    End If
                    Me.PushCooidneates(geometryChunk, _faceIndexFormat, faceIndex)
                Next
            Else
                'Replacement class for Dictionary (reference, index)
                IndexDictionary = New Dictionary(Of Vertex3DWithNormal, Integer)
                VertexList = New List(Of Vertex3DWithNormal)
                mappingDictionary = New Dictionary(Of Integer, Integer)(inputVertexCount)
                originIndex = 0
                vertexMapingCounter = 0

                ' The primary vertices are merged on all six values before the additional ones.
                For counter = 0 To (inputVertexCount - 1) * 6 Step 6
                    NewVertex = New Vertex3DWithNormal(coordinates(counter), coordinates(counter + 1), coordinates(counter + 2), coordinates(counter + 3), coordinates(counter + 4), coordinates(counter + 5))
                    If Not IndexDictionary.TryGetValue(NewVertex, referenceIndex) Then
                        referenceIndex = vertexMapingCounter
                        IndexDictionary.Add(NewVertex, referenceIndex)
                        VertexList.Add(NewVertex)
                        vertexMapingCounter += 1
                    End If
                    mappingDictionary.Add(originIndex, referenceIndex)
                    originIndex += 1
                Next

                ' The additional vertices go into the same dictionary, and their input positions
                ' continue after the primary ones.
                For counter = 0 To (Me.FaceVertexCount - 1) * 6 Step 6
                    NewVertex = New Vertex3DWithNormal(additionalCoordinates(counter), additionalCoordinates(counter + 1), additionalCoordinates(counter + 2), additionalCoordinates(counter + 3), additionalCoordinates(counter + 4), additionalCoordinates(counter + 5))
                    If Not IndexDictionary.TryGetValue(NewVertex, referenceIndex) Then
                        referenceIndex = vertexMapingCounter
                        IndexDictionary.Add(NewVertex, referenceIndex)
                        VertexList.Add(NewVertex)
                        vertexMapingCounter += 1
                    End If
                    mappingDictionary.Add(originIndex, referenceIndex)
                    originIndex += 1
                Next

                Me.SetVertexCount(VertexList.Count)
                Me.SetNormalCount(VertexList.Count)
                _indexFormat = Me.Checksum(Me.VertexCount)
                _faceIndexFormat = Me.GetFaceIndexFormat(Me.FaceIndiciesCount)
                serializedGeometrySize = Me.TriangleCount * 3 * CByte(_indexFormat)
                serializedGeometrySize += Me.VertexCount * 48
                serializedGeometrySize += Me.FaceIndiciesCount * CByte(_indexFormat)
                geometryChunk = New ContiguousMemoryStream(serializedGeometrySize)

                ' Merged indices, three per triangle, with no filtering in this branch.
                For counter = 0 To (Me.TriangleCount - 1) * 3 Step 3
                    Me.PushCooidneates(geometryChunk, _indexFormat, mappingDictionary(triangleIndicies(counter)))
                    Me.PushCooidneates(geometryChunk, _indexFormat, mappingDictionary(triangleIndicies(counter + 1)))
                    Me.PushCooidneates(geometryChunk, _indexFormat, mappingDictionary(triangleIndicies(counter + 2)))
                Next

                For Each NewVertex In VertexList
                    geometryChunk.WriteDouble(NewVertex.X)
                    geometryChunk.WriteDouble(NewVertex.Y)
                    geometryChunk.WriteDouble(NewVertex.Z)
                    If Me.IsValidNormal(NewVertex.Xn, NewVertex.Yn, NewVertex.Zn) Then
                        geometryChunk.WriteDouble(NewVertex.Xn)
                        geometryChunk.WriteDouble(NewVertex.Yn)
                        geometryChunk.WriteDouble(NewVertex.Zn)
                    Else
                        geometryChunk.WriteDouble(1.0)
                        geometryChunk.WriteDouble(0.0)
                        geometryChunk.WriteDouble(0.0)
                    End If
                Next

                ' In this branch, face indices are neither shifted nor remapped.
                For counter = 0 To Me.FaceIndiciesCount - 1
                    Me.PushCooidneates(geometryChunk, _faceIndexFormat, faceIndicies(counter))
                Next
            End If

            Me.SaveStorageCapacity(geometryChunk)

            geometryChunk = Nothing
            IndexDictionary = Nothing
            mappingDictionary = Nothing
            VertexList = Nothing
        End Sub

#End Region

#Region "Decompilation/Extraction"

        ''' <summary>
        ''' Rebuilds position-only triangles by random access. For each corner it reads an index
        ''' from the triangle block, remembers the stream position, seeks to indexListSize + index *
        ''' stride, reads X, Y and Z, then seeks back for the next index. With normals stored the
        ''' stride is 48, so the normal doubles are stepped over without being read.
        ''' </summary>
        Friend Overrides Function GetTriangles() As Triangle3DCollection
            Dim triangleCounter As Integer
            Dim triangles As Triangle3DCollection
            Dim stream As ContiguousMemoryStream
            Dim triangle As Triangle3D
            Dim indexListSize As Integer
            Dim position As Long
            Dim vertex1 As Vertex3D
            Dim vertex2 As Vertex3D
            Dim vertex3 As Vertex3D
            Dim vertexSizeInBytes As Integer
            Dim vertexOffset As Integer
            Dim lastTriangle As Integer

            ' The collection is sized up front from TriangleCount; with zero triangles the loop
            ' does not run and an empty collection is returned.
            triangles = New Triangle3DCollection(Me.TriangleCount)
            stream = Me.CreateReadStream()
            stream.Seek(0L, SeekOrigin.Begin)
            ' The vertex block starts right after TriangleCount * 3 indices. Example: 10 triangles
            ' with 2-byte indices put the vertex block at byte 60, and vertex 5 with 48-byte
            ' records at 60 + 240 = 300.
            indexListSize = Me.TriangleCount * 3 * CByte(_indexFormat)

            ' The stride must match the record size the last push wrote, or every seek lands
            ' inside the wrong record.
            If Me.VerticiesHaveNormals Then
                vertexSizeInBytes = 48
            Else
                vertexSizeInBytes = VertexSize
            End If

            lastTriangle = Me.TriangleCount
            For triangleCounter = 1 To lastTriangle
                vertexOffset = Me.ReadIndex(stream, _indexFormat) * vertexSizeInBytes
                ' Saving and restoring the position lets one stream alternate between the index
                ' block and the vertex block.
                position = stream.Position
                stream.Seek(indexListSize + vertexOffset, SeekOrigin.Begin)
                vertex1 = New Vertex3D(stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble())
                stream.Seek(position, SeekOrigin.Begin)

                vertexOffset = Me.ReadIndex(stream, _indexFormat) * vertexSizeInBytes
                position = stream.Position
                stream.Seek(indexListSize + vertexOffset, SeekOrigin.Begin)
                vertex2 = New Vertex3D(stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble())
                stream.Seek(position, SeekOrigin.Begin)

                vertexOffset = Me.ReadIndex(stream, _indexFormat) * vertexSizeInBytes
                position = stream.Position
                stream.Seek(indexListSize + vertexOffset, SeekOrigin.Begin)
                vertex3 = New Vertex3D(stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble())
                stream.Seek(position, SeekOrigin.Begin)

                triangle = New Triangle3D(vertex1, vertex2, vertex3)
                triangles.Add(triangle)
            Next

            Return triangles
        End Function

        ''' <summary>
        ''' Uses the same random-access walk as GetTriangles, but with a fixed 48-byte stride and
        ''' six doubles per corner. It matches only the layout written by the with-normals pushes.
        ''' </summary>
        Friend Overrides Function GetTrianglesWithNormals() As Triangle3DWithNormalsCollection
            Dim triangleCounter As Integer
            Dim triangles As Triangle3DWithNormalsCollection
            Dim stream As ContiguousMemoryStream
            Dim triangle As Triangle3DWithNormals
            Dim indexListSize As Integer
            Dim position As Long
            Dim vertex1 As Vertex3DWithNormal
            Dim vertex2 As Vertex3DWithNormal
            Dim vertex3 As Vertex3DWithNormal
            Dim vertexSizeInBytes As Integer
            Dim vertexOffset As Integer
            Dim lastTriangle As Integer

            triangles = New Triangle3DWithNormalsCollection(Me.TriangleCount)
            stream = Me.CreateReadStream()
            stream.Seek(0L, SeekOrigin.Begin)
            indexListSize = Me.TriangleCount * 3 * CByte(_indexFormat)
            vertexSizeInBytes = 48

            lastTriangle = Me.TriangleCount
            For triangleCounter = 1 To lastTriangle
                vertexOffset = Me.ReadIndex(stream, _indexFormat) * vertexSizeInBytes
                position = stream.Position
                stream.Seek(indexListSize + vertexOffset, SeekOrigin.Begin)
                vertex1 = New Vertex3DWithNormal(stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble())
                stream.Seek(position, SeekOrigin.Begin)

                vertexOffset = Me.ReadIndex(stream, _indexFormat) * vertexSizeInBytes
                position = stream.Position
                stream.Seek(indexListSize + vertexOffset, SeekOrigin.Begin)
                vertex2 = New Vertex3DWithNormal(stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble())
                stream.Seek(position, SeekOrigin.Begin)

                vertexOffset = Me.ReadIndex(stream, _indexFormat) * vertexSizeInBytes
                position = stream.Position
                stream.Seek(indexListSize + vertexOffset, SeekOrigin.Begin)
                vertex3 = New Vertex3DWithNormal(stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble())
                stream.Seek(position, SeekOrigin.Begin)

                triangle = New Triangle3DWithNormals(vertex1, vertex2, vertex3)
                triangles.Add(triangle)
            Next

            Return triangles
        End Function

        ''' <summary>
        ''' Copies the stored mesh into caller-supplied arrays. triangleIndicies needs TriangleCount
        ''' * 3 slots and coordinates needs VertexCount * 3; outVertexCount tells the caller how
        ''' many vertices were filled. When normals are stored, they are read and discarded so the
        ''' output is always three doubles per vertex.
        ''' </summary>
        Friend Sub ExtractGeometry(ByRef outVertexCount As Integer, ByVal coordinates() As Double, ByVal triangleIndicies() As Integer)
            Dim counter As Integer
            Dim stream As ContiguousMemoryStream
            Dim coordinateIndex As Integer
            Dim lastVertex As Integer

            outVertexCount = Me.VertexCount
            stream = Me.CreateReadStream()
            stream.Seek(0L, SeekOrigin.Begin)

            ' Indices are read one after another, which leaves the stream at the start of the
            ' vertex block.
            For counter = 0 To Me.TriangleCount * 3 - 1
                triangleIndicies(counter) = Me.ReadIndex(stream, _indexFormat)
            Next

            ' The branch follows the stored record size, so the same method serves both layouts.
            If Me.VerticiesHaveNormals Then
                coordinateIndex = 0
                lastVertex = Me.VertexCount
                For counter = 1 To lastVertex
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex += 1
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex += 1
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex += 1
                    'Normale überspringen
                    stream.ReadDouble()
                    stream.ReadDouble()
                    stream.ReadDouble()
                Next
            Else
                ' Without normals the records are contiguous triples and can be copied in one run.
                For counter = 0 To Me.VertexCount * 3 - 1
                    coordinates(counter) = stream.ReadDouble()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Splits the stored records into separate coordinate and normal arrays, each VertexCount *
        ''' 3 long. It always reads six doubles per vertex, so it fits only geometry written by a
        ''' with-normals push.
        ''' </summary>
        Friend Sub ExtractGeometryWithNormals(ByRef outVertexCount As Integer, ByVal coordinates() As Double, ByVal normals() As Double, ByVal triangleIndicies() As Integer)
            Dim counter As Integer
            Dim stream As ContiguousMemoryStream

            outVertexCount = Me.VertexCount
            stream = Me.CreateReadStream()
            stream.Seek(0L, SeekOrigin.Begin)

            For counter = 0 To Me.TriangleCount * 3 - 1
                triangleIndicies(counter) = Me.ReadIndex(stream, _indexFormat)
            Next

            ' counter indexes both output arrays alike, so the normal of vertex k sits at the same
            ' offset as its position.
            For counter = 0 To Me.VertexCount * 3 - 1 Step 3
                coordinates(counter) = stream.ReadDouble()
                coordinates(counter + 1) = stream.ReadDouble()
                coordinates(counter + 2) = stream.ReadDouble()
                normals(counter) = stream.ReadDouble()
                normals(counter + 1) = stream.ReadDouble()
                normals(counter + 2) = stream.ReadDouble()
            Next
        End Sub

        ''' <summary>
        ''' Returns the records exactly as stored, six doubles per vertex, into vertices, which
        ''' needs VertexCount * 6 slots. Like ExtractGeometryWithNormals, it expects normal-bearing
        ''' records.
        ''' </summary>
        Friend Sub ExtractInterleavedGeometry(ByRef outVertexCount As Integer, ByVal vertices() As Double, ByVal triangleIndicies() As Integer)
            Dim counter As Integer
            Dim stream As ContiguousMemoryStream

            outVertexCount = Me.VertexCount
            stream = Me.CreateReadStream()
            stream.Seek(0L, SeekOrigin.Begin)

            For counter = 0 To Me.TriangleCount * 3 - 1
                triangleIndicies(counter) = Me.ReadIndex(stream, _indexFormat)
            Next

            For counter = 0 To Me.VertexCount * 6 - 1 Step 6
                vertices(counter) = stream.ReadDouble()
                vertices(counter + 1) = stream.ReadDouble()
                vertices(counter + 2) = stream.ReadDouble()
                vertices(counter + 3) = stream.ReadDouble()
                vertices(counter + 4) = stream.ReadDouble()
                vertices(counter + 5) = stream.ReadDouble()
            Next
        End Sub

        ''' <summary>
        ''' Works like ExtractGeometry, then reads the trailing face index block with
        ''' _faceIndexFormat. The vertex pass must consume the exact record size, which is why
        ''' normals are read and skipped rather than left unread in front of the face block.
        ''' </summary>
        Friend Sub ExtractIndexedGeometry(ByRef outVertexCount As Integer, ByRef outFaceIndexCount As Integer, ByVal coordinates() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer)
            Dim counter As Integer
            Dim stream As ContiguousMemoryStream
            Dim coordinateIndex As Integer
            Dim lastVertex As Integer

            outVertexCount = Me.VertexCount
            outFaceIndexCount = Me.FaceIndiciesCount
            stream = Me.CreateReadStream()
            stream.Seek(0L, SeekOrigin.Begin)

            For counter = 0 To Me.TriangleCount * 3 - 1
                triangleIndicies(counter) = Me.ReadIndex(stream, _indexFormat)
            Next

            If Me.VerticiesHaveNormals Then
                coordinateIndex = 0
                lastVertex = Me.VertexCount
                For counter = 1 To lastVertex
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex += 1
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex += 1
                    coordinates(coordinateIndex) = stream.ReadDouble()
                    coordinateIndex += 1
                    'Normale überspringen
                    stream.ReadDouble()
                    stream.ReadDouble()
                    stream.ReadDouble()
                Next
            Else
                For counter = 0 To Me.VertexCount * 3 - 1
                    coordinates(counter) = stream.ReadDouble()
                Next
            End If

            ' The stream now sits right after the vertex block, where the push wrote the face
            ' indices.
            For counter = 0 To Me.FaceIndiciesCount - 1
                faceIndicies(counter) = Me.ReadIndex(stream, _faceIndexFormat)
            Next
        End Sub

        ''' <summary>
        ''' Reads interleaved six-double records followed by face indices; the face block is reached
        ''' at the right offset only when records are 48 bytes.
        ''' </summary>
        Friend Sub ExtractIndexedInterleavedGeometry(ByRef outVertexCount As Integer, ByRef outFaceIndexCount As Integer, ByVal vertices() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer)
            Dim counter As Integer
            Dim stream As ContiguousMemoryStream

            outVertexCount = Me.VertexCount
            outFaceIndexCount = Me.FaceIndiciesCount
            stream = Me.CreateReadStream()
            stream.Seek(0L, SeekOrigin.Begin)

            For counter = 0 To Me.TriangleCount * 3 - 1
                triangleIndicies(counter) = Me.ReadIndex(stream, _indexFormat)
            Next

            For counter = 0 To Me.VertexCount * 6 - 1 Step 6
                vertices(counter) = stream.ReadDouble()
                vertices(counter + 1) = stream.ReadDouble()
                vertices(counter + 2) = stream.ReadDouble()
                vertices(counter + 3) = stream.ReadDouble()
                vertices(counter + 4) = stream.ReadDouble()
                vertices(counter + 5) = stream.ReadDouble()
            Next

            ' Face indices are read with their own width, which can differ from the triangle index
            ' width.
            For counter = 0 To Me.FaceIndiciesCount - 1
                faceIndicies(counter) = Me.ReadIndex(stream, _faceIndexFormat)
            Next
        End Sub

        ''' <summary>
        ''' Reads split coordinates and normals followed by face indices, assuming 48-byte records.
        ''' </summary>
        Friend Sub ExtractIndexedGeometryWithNormals(ByRef outVertexCount As Integer, ByRef outFaceIndexCount As Integer, ByVal coordinates() As Double, ByVal normals() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer)
            Dim counter As Integer
            Dim stream As ContiguousMemoryStream

            outVertexCount = Me.VertexCount
            outFaceIndexCount = Me.FaceIndiciesCount
            stream = Me.CreateReadStream()
            stream.Seek(0L, SeekOrigin.Begin)

            For counter = 0 To Me.TriangleCount * 3 - 1
                triangleIndicies(counter) = Me.ReadIndex(stream, _indexFormat)
            Next

            For counter = 0 To Me.VertexCount * 3 - 1 Step 3
                coordinates(counter) = stream.ReadDouble()
                coordinates(counter + 1) = stream.ReadDouble()
                coordinates(counter + 2) = stream.ReadDouble()
                normals(counter) = stream.ReadDouble()
                normals(counter + 1) = stream.ReadDouble()
                normals(counter + 2) = stream.ReadDouble()
            Next

            For counter = 0 To Me.FaceIndiciesCount - 1
                faceIndicies(counter) = Me.ReadIndex(stream, _faceIndexFormat)
            Next
        End Sub

        ''' <summary>
        ''' Reads only the face index block by walking past the triangle indices and the vertex
        ''' records. When there are no face indices, it returns without opening a stream and leaves
        ''' faceIndicies untouched.
        ''' </summary>
        Friend Sub ExtractFaceIndices(ByRef outFaceIndexCount As Integer, ByVal faceIndicies() As Integer)
            Dim counter As Integer
            Dim stream As ContiguousMemoryStream

            outFaceIndexCount = Me.FaceIndiciesCount
            If outFaceIndexCount <> 0 Then
                stream = Me.CreateReadStream()
                stream.Seek(0L, SeekOrigin.Begin)

                'Indexliste überspringen
                For counter = 0 To Me.TriangleCount * 3 - 1
                    ' Indices are read and discarded one at a time, because their byte width comes
                    ' from _indexFormat.
                    Me.ReadIndex(stream, _indexFormat)
                Next

                'Vertexe überspringen
                For counter = 0 To Me.VertexCount * 6 - 1 Step 6
                    ' The skip reads three doubles per vertex, plus three more when records carry normals.
                    stream.ReadDouble()
                    stream.ReadDouble()
                    stream.ReadDouble()
                    If Me.VerticiesHaveNormals Then
                        stream.ReadDouble()
                        stream.ReadDouble()
                        stream.ReadDouble()
                    End If
                Next

                ' The stream is now at the start of the face block.
                For counter = 0 To Me.FaceIndiciesCount - 1
                    faceIndicies(counter) = Me.ReadIndex(stream, _faceIndexFormat)
                Next
            End If
        End Sub

#End Region

#Region "Storage"

        ''' <summary>
        ''' Stores the written bytes in _geometryData. When capacity and length differ, ToArray
        ''' yields an array holding just the written bytes; when they are equal, the buffer from
        ''' GetBuffer is kept without copying. CreateReadStream treats the whole stored array as
        ''' geometry, so its length has to match what was written.
        ''' </summary>
        Private Sub SaveStorageCapacity(ByVal stream As ContiguousMemoryStream)
            If stream.Capacity <> stream.Length Then
                _geometryData = stream.ToArray()
            Else
                _geometryData = stream.GetBuffer()
            End If
        End Sub

        Private Function CreateReadStream() As ContiguousMemoryStream
            ' Each reader gets its own stream over the whole array, so separate reads do not share
            ' a position.
            Dim stream As New ContiguousMemoryStream(DirectCast(_geometryData, Byte()), 0, DirectCast(_geometryData, Array).Length)
            stream.Position = 0L
            Return stream
        End Function

        ''' <summary>
        ''' Repeated calls do nothing because of _isClosed. After Close, _geometryData is Nothing,
        ''' so any Get or Extract call that reaches CreateReadStream fails with a
        ''' NullReferenceException.
        ''' </summary>
        Friend Overrides Sub Close()
            If Not _isClosed Then
                _geometryBuffer = Nothing
                _geometryData = Nothing
                _isClosed = True
            End If
        End Sub

#End Region

    End Class
End Namespace
