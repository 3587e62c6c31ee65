' Converts interleaved vertex data into deduplicated, indexed mesh streams. WriteMeshData first
' folds the source records and any triangulated records into shared pools of unique positions and
' unique normals. For each input record it remembers which pool slot the record landed in. It then
' writes triangle corner indices, the pooled coordinates and normals, and two further index lists,
' all translated through those maps. The stream-setup calls must run after both pooling passes,
' because they receive the pooled counts, and before any writing. IsValidNormal screens each
' pooled normal so that a bad one is replaced rather than written.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
    Partial Friend NotInheritable Class StreamMeshWriter
        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

        ''' <summary>
        ''' Input arrays are interleaved records of six doubles, position first and then normal. So
        ''' vertexData needs vertexDataCount*6 entries and triangulatedData needs
        ''' triangulatedDataCount*6. triangleIndices holds triangleCount*3 record ordinals into
        ''' vertexData. Non-negative entries of firstIndices and secondIndices are record ordinals
        ''' into triangulatedData when triangulatedDataCount is non-zero, and into vertexData
        ''' otherwise. An ordinal outside that range makes the dictionary lookup throw
        ''' KeyNotFoundException.
        ''' </summary>
        Friend Overrides Sub WriteMeshData(ByVal vertexData() As Double, ByVal triangleIndices() As Integer, ByVal firstIndices() As Integer, ByVal secondIndices() As Integer, ByVal triangulatedData() As Double, ByVal vertexDataCount As Integer, ByVal triangleCount As Integer, ByVal firstSetting As Integer, ByVal secondSetting As Integer, ByVal triangulatedDataCount As Integer)

            ' Vrcholové indexy vrcholů. Klíč = vrchol, hodnota = index vrcholu
            Dim vertexIndices As Dictionary(Of Vertex3D, Integer)

            'Indexy vrcholových indexů vstupního trojúhelníkového povrchu. Klíč = povrchový index vrcholu, hodnota = vrcholový index
            Dim sourceVertexIndices As Dictionary(Of Integer, Integer)

            'Indexy vrcholových indexů triangulovaného povrchu. Klíč = povrchový index vrcholu, hodnota = vrcholový index
            Dim triangulatedVertexIndices As Dictionary(Of Integer, Integer)

            ' Normálové vrcholové indexy normál. Klíč = vrchol, hodnota = index vrcholu
            Dim normalIndices As Dictionary(Of VertexNormal3D, Integer)

            ' Indexy normálových indexů vstupního trojúhelníkového povrchu. Klíč = povrchový index normálového vrcholu, hodnota = normálový vrcholový index
            Dim sourceNormalIndices As Dictionary(Of Integer, Integer)

            ' Indexy normálových indexů triangulovaného povrchu. Klíč = povrchový index normálového vrcholu, hodnota = normálový vrcholový index
            Dim triangulatedNormalIndices As Dictionary(Of Integer, Integer)

            ' Vrcholy
            Dim vertices As List(Of Vertex3D)

            ' Normálové vrcholy
            Dim normals As List(Of VertexNormal3D)

            Dim vertex As Vertex3D
            Dim normal As VertexNormal3D

            'Souřadnice vrcholu
            Dim X, Y, Z As Double

            'Souřadnice normálového vrcholu
            Dim xx, yy, zz As Double

            ' Počet vrcholů
            Dim vertexCount As Integer

            ' Počet normálových vrcholů
            Dim normalCount As Integer

            Dim index As Integer
            Dim i As Integer

            ' The raw counts are recorded before any pooling. firstSetting goes to
            ' SetSkippedCount, and the firstIndices loop further down is bounded by
            ' GetSkippedCount().
            SetTriangleCount(triangleCount)
            SetSkippedCount(firstSetting)
            m_VertexCount = vertexDataCount
            m_NormalCount = secondSetting

            vertexIndices = New Dictionary(Of Vertex3D, Integer)
            sourceVertexIndices = New Dictionary(Of Integer, Integer)
            triangulatedVertexIndices = New Dictionary(Of Integer, Integer)
            vertices = New List(Of Vertex3D)
            normalIndices = New Dictionary(Of VertexNormal3D, Integer)
            sourceNormalIndices = New Dictionary(Of Integer, Integer)
            triangulatedNormalIndices = New Dictionary(Of Integer, Integer)
            normals = New List(Of VertexNormal3D)

            ' i advances by a whole record, so i \ 6 is the record ordinal used as the key in the
            ' source maps. Positions and normals are pooled independently. For example, if records
            ' 0 and 2 share a position but not a normal, positions map 0→0, 1→1 and 2→0, while the
            ' normals take three slots.
            For i = 0 To vertexDataCount * 6 - 1 Step 6

                X = vertexData(i) : Y = vertexData(i + 1) : Z = vertexData(i + 2)

                vertex = New Vertex3D(X, Y, Z)

                ' Equality here is whatever Vertex3D defines for dictionary keys. A repeat reuses
                ' the slot of its first occurrence. A new position takes the next slot, which is
                ' also its index in vertices.
                If vertexIndices.ContainsKey(vertex) Then
                    sourceVertexIndices.Add(i \ 6, vertexIndices(vertex))
                Else
                    vertexIndices.Add(vertex, vertexCount)
                    sourceVertexIndices.Add(i \ 6, vertexCount)
                    vertices.Add(vertex)
                    vertexCount += 1
                End If

                xx = vertexData(i + 3) : yy = vertexData(i + 4) : zz = vertexData(i + 5)

                normal = New VertexNormal3D(xx, yy, zz)

                ' Normals are matched by VertexNormal3D equality alone, so two records with the
                ' same normal share a normal slot even if their positions differ.
                If normalIndices.ContainsKey(normal) Then
                    sourceNormalIndices.Add(i \ 6, normalIndices(normal))
                Else
                    normalIndices.Add(normal, normalCount)
                    sourceNormalIndices.Add(i \ 6, normalCount)
                    normals.Add(normal)
                    normalCount += 1
                End If

            Next

            ' Triangulated records are pooled into the same dictionaries, so a point already
            ' present in the source reuses its slot. For example, with 5 unique source positions,
            ' the first new triangulated point becomes slot 5. Its ordinals go into separate maps
            ' because they restart at 0.
            If triangulatedDataCount > 0 Then

                For i = 0 To triangulatedDataCount * 6 - 1 Step 6

                    'Souřadnice bodu triangulovaného povrchu
                    X = triangulatedData(i) : Y = triangulatedData(i + 1) : Z = triangulatedData(i + 2)

                    vertex = New Vertex3D(X, Y, Z)

                    'Kontrola, zdali triangulovaný bod již existuje ve zdrojovém povrchu
                    If vertexIndices.ContainsKey(vertex) Then
                        triangulatedVertexIndices.Add(i \ 6, vertexIndices(vertex))
                    Else
                        vertexIndices.Add(vertex, vertexCount)
                        triangulatedVertexIndices.Add(i \ 6, vertexCount)
                        vertices.Add(vertex)
                        vertexCount += 1
                    End If

                    ''''' Normály '''''
                    xx = triangulatedData(i + 3) : yy = triangulatedData(i + 4) : zz = triangulatedData(i + 5)

                    normal = New VertexNormal3D(xx, yy, zz)

                    If normalIndices.ContainsKey(normal) Then
                        triangulatedNormalIndices.Add(i \ 6, normalIndices(normal))
                    Else
                        normalIndices.Add(normal, normalCount)
                        triangulatedNormalIndices.Add(i \ 6, normalCount)
                        normals.Add(normal)
                        normalCount += 1
                    End If

                Next

            End If

            ' These calls receive the pooled counts, which are final only after both loops above,
            ' and they come before every write below.
            CreateFaceIndexStreams(triangleCount, CountVertices(vertices), CountNormals(normals))
            SetVertexCount(CountVertices(vertices))
            SetUniqueVertexCount(CountNormals(normals))
            CreateCornerIndexStreams(GetSkippedCount(), CountVertices(vertices), CountNormals(normals))
            CreateCoordinateStreams(GetVertexCount(), GetUniqueVertexCount())

            'i cyklus prochází bodovou trojici reprezentující trojúhelník
            For i = 0 To triangleCount * 3 - 1 Step 3
                ' Each corner ordinal is translated to its pooled position slot and, separately,
                ' to its pooled normal slot. A triangle therefore yields three entries in each
                ' index stream. Corners always resolve through the source maps, never through the
                ' triangulated ones.
                WriteValue(CType(indexStream, ContiguousMemoryStream), indexEncoding, sourceVertexIndices(triangleIndices(i)))
                WriteValue(CType(indexStream, ContiguousMemoryStream), indexEncoding, sourceVertexIndices(triangleIndices(i + 1)))
                WriteValue(CType(indexStream, ContiguousMemoryStream), indexEncoding, sourceVertexIndices(triangleIndices(i + 2)))
                WriteValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding, sourceNormalIndices(triangleIndices(i)))
                WriteValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding, sourceNormalIndices(triangleIndices(i + 1)))
                WriteValue(CType(normalIndexStream, ContiguousMemoryStream), normalEncoding, sourceNormalIndices(triangleIndices(i + 2)))
            Next

            ' Coordinates are written in list order, which matches the slot numbers handed out
            ' above, so slot k is the k-th coordinate triple.
            For Each vertex In vertices
                WriteDouble2(vertexStream, vertex.X)
                WriteDouble2(vertexStream, vertex.Y)
                WriteDouble2(vertexStream, vertex.Z)
            Next

            For Each normal In normals
                ' A rejected normal is still written, as (1, 0, 0). This keeps one triple per
                ' pooled slot in the normal stream, so the normal indices already written stay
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

            For i = 0 To GetSkippedCount() - 1
                index = firstIndices(i)
                ' Negative entries are written unchanged to both streams. Non-negative ones become
                ' a pooled position slot in faceIndexStream and a pooled normal slot in
                ' headerStream.
                If index >= 0 Then
                    ' When triangulated data is present, the ordinal is looked up only in the
                    ' triangulated maps, so it must refer to a triangulatedData record.
                    If triangulatedDataCount <> 0 Then
                        WriteValue(CType(faceIndexStream, ContiguousMemoryStream), faceEncoding, triangulatedVertexIndices(firstIndices(i)))
                        WriteValue(CType(headerStream, ContiguousMemoryStream), faceEncoding, triangulatedNormalIndices(firstIndices(i)))
                    Else
                        WriteValue(CType(faceIndexStream, ContiguousMemoryStream), faceEncoding, sourceVertexIndices(firstIndices(i)))
                        WriteValue(CType(headerStream, ContiguousMemoryStream), faceEncoding, sourceNormalIndices(firstIndices(i)))
                    End If
                Else
                    WriteValue(CType(faceIndexStream, ContiguousMemoryStream), faceEncoding, index)
                    WriteValue(CType(headerStream, ContiguousMemoryStream), faceEncoding, index)
                End If
            Next

            ' secondIndices follow the same translation and are appended to the same two streams
            ' after the firstIndices entries. No separator is written between the two lists.
            For i = 0 To NormalCount() - 1
                index = secondIndices(i)
                If index >= 0 Then
                    If triangulatedDataCount <> 0 Then
                        WriteValue(CType(faceIndexStream, ContiguousMemoryStream), faceEncoding, triangulatedVertexIndices(secondIndices(i)))
                        WriteValue(CType(headerStream, ContiguousMemoryStream), faceEncoding, triangulatedNormalIndices(secondIndices(i)))
                    Else
                        WriteValue(CType(faceIndexStream, ContiguousMemoryStream), faceEncoding, sourceVertexIndices(secondIndices(i)))
                        WriteValue(CType(headerStream, ContiguousMemoryStream), faceEncoding, sourceNormalIndices(secondIndices(i)))
                    End If
                Else
                    WriteValue(CType(faceIndexStream, ContiguousMemoryStream), faceEncoding, index)
                    WriteValue(CType(headerStream, ContiguousMemoryStream), faceEncoding, index)
                End If
            Next

            vertexIndices = Nothing
            sourceVertexIndices = Nothing
            vertices = Nothing
            normalIndices = Nothing
            sourceNormalIndices = Nothing
            normals = Nothing

        End Sub

        ''' <summary>
        ''' Each component must lie in [-1, 1], the vector must not be all zeros, and each component
        ''' must pass the IsNotANumber check. Unit length is not checked, so (0.5, 0, 0)
        ''' passes.
        ''' </summary>
        Private Function IsValidNormal(ByVal xn As Double, ByVal yn As Double, ByVal zn As Double) As Boolean

            ' The result starts as valid. Each check that fails sets it to False and leaves at
            ' once.
            IsValidNormal = True

            ' Kontrola hondnot souřadnic
            If xn > 1.0 Then
                IsValidNormal = False : Exit Function
            End If

            If xn < -1.0 Then
                IsValidNormal = False : Exit Function
            End If

            If yn > 1.0 Then
                IsValidNormal = False : Exit Function
            End If

            If yn < -1.0 Then
                IsValidNormal = False : Exit Function
            End If

            If zn > 1.0 Then
                IsValidNormal = False : Exit Function
            End If

            If zn < -1.0 Then
                IsValidNormal = False : Exit Function
            End If

            ' Normálový vektor nemůže být obsahovat hodnoty 0.0. Kdyby ano, tak problém v místě generování normál.
            If xn = 0.0 And yn = 0.0 And zn = 0.0 Then
                IsValidNormal = False : Exit Function
            End If

            ' NaN compares false with every bound and with zero. It therefore slips past all the
            ' earlier checks and is caught only here.
            If IsNotANumber(xn) OrElse IsNotANumber(yn) OrElse IsNotANumber(zn) Then
                IsValidNormal = False
            End If

        End Function

    End Class

End Namespace
