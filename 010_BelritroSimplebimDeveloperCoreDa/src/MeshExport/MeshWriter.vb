' Writes triangle meshes into binary streams as a table of unique vertex positions plus one index
' triple per triangle, and on the normals path also a table of unique normals with one normal
' index per triangle corner. Each Write method first deduplicates its input in a pass that assigns
' indices in order of first appearance. It then sizes the streams through CreateIndexStreams and
' InitializeStreams, and only after that writes the indices and then the coordinates. The stream
' fields are shared with the base class; Close disposes whichever of them are set, and HasNormals
' reports whether the normal table stream exists.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Global.MeshExport
Partial Friend NotInheritable Class MeshWriter
    Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

    Friend Sub New()
    End Sub

#Region "Close"

    ''' <summary>
    ''' Each disposed stream is set to Nothing, so a repeated call skips it. While isOpen is True
    ''' the method returns before touching any stream.
    ''' </summary>
    Friend Overrides Sub Close()

        If isOpen Then Return

        If vertexStream IsNot Nothing Then
            vertexStream.Dispose()
            vertexStream = Nothing
        End If

        If indexStream IsNot Nothing Then
            indexStream.Dispose()
            indexStream = Nothing
        End If

        If normalStream IsNot Nothing Then
            normalStream.Dispose()
            normalStream = Nothing

            ' normalIndexStream is disposed under the normalStream check, so the two are expected
            ' to exist together; a set normalStream with a Nothing normalIndexStream would raise
            ' NullReferenceException here.
            normalIndexStream.Dispose()
            normalIndexStream = Nothing
        End If

        If faceIndexStream IsNot Nothing Then
            faceIndexStream.Dispose()
            faceIndexStream = Nothing
        End If

        If headerStream IsNot Nothing Then
            headerStream.Dispose()
            headerStream = Nothing
        End If

    End Sub

#End Region

#Region "Indexing"

    ''' <summary>
    ''' Reports whether the normal coordinate stream is set; after Close it is Nothing, so this
    ''' returns False.
    ''' </summary>
    Friend Overrides Function HasNormals() As Boolean
        Return normalStream IsNot Nothing
    End Function

    Friend ReadOnly Property VertexCount As Integer
        Get
            Return m_VertexCount
        End Get

    End Property

    Friend ReadOnly Property NormalCount As Integer
        Get
            Return m_NormalCount
        End Get
    End Property

#End Region

#Region "Build"

    ''' <summary>
    ''' Builds the vertex table in one pass over triangles and writes the index and coordinate
    ''' streams in a second pass.
    ''' </summary>
    Friend Overrides Sub WriteTriangles(triangles As IEnumerable(Of Triangle3D), triangleCount As Integer)

        Dim vertexIndex = 0
        Dim triangle As Triangle3D
        Dim vertex As Vertex3D

        ' vertcache1 maps each distinct vertex to its output index, and vertcache2 keeps the same
        ' vertices in index order for writing coordinates. Equality is whatever Vertex3D defines
        ' for dictionary keys.
        Dim vertcache1 As New Dictionary(Of Vertex3D, Integer)
        Dim vertcache2 As New List(Of Vertex3D)

        ' The triangle total is recounted from the enumeration, and that count, not the
        ' triangleCount argument, sizes the index stream below.
        SetTriangleCount(0)
        Using Reader = triangles.GetEnumerator

            Do While Reader.MoveNext
                triangle = Reader.Current
                IncrementTriangleCount()

                ' Indices follow first appearance: triangles (A,B,C) then (B,C,D) give A=0, B=1,
                ' C=2, D=3, so the index stream becomes 0,1,2,1,2,3 over four vertices.
                If vertcache1.ContainsKey(triangle.Vertex1) = False Then
                    vertcache1.Add(triangle.Vertex1, vertexIndex)
                    vertcache2.Add(triangle.Vertex1)
                    vertexIndex += 1
                End If

                If vertcache1.ContainsKey(triangle.Vertex2) = False Then
                    vertcache1.Add(triangle.Vertex2, vertexIndex)
                    vertcache2.Add(triangle.Vertex2)
                    vertexIndex += 1
                End If

                If vertcache1.ContainsKey(triangle.Vertex3) = False Then
                    vertcache1.Add(triangle.Vertex3, vertexIndex)
                    vertcache2.Add(triangle.Vertex3)
                    vertexIndex += 1
                End If

            Loop
        End Using

        CreateIndexStreams(GetTriangleCount(), vertcache1.Count, 0)
        InitializeStreams(vertcache1.Count, 0)

        ' triangles is enumerated a second time, so it must yield the same sequence again. Any
        ' vertex not seen in the first pass makes Item throw KeyNotFoundException.
        For Each triangle In triangles
            Me.WriteValue(indexStream, indexEncoding, vertcache1.Item(triangle.Vertex1))
            Me.WriteValue(indexStream, indexEncoding, vertcache1.Item(triangle.Vertex2))
            Me.WriteValue(indexStream, indexEncoding, vertcache1.Item(triangle.Vertex3))
        Next

        ' Each vertex is written as three doubles in index order, so vertex i starts at double 3*i
        ' of the stream.
        Using Reader1 = vertcache2.GetEnumerator()
            Do While Reader1.MoveNext
                vertex = Reader1.Current
                vertexStream.WriteDouble(vertex.X)
                vertexStream.WriteDouble(vertex.Y)
                vertexStream.WriteDouble(vertex.Z)
            Loop
        End Using

        vertcache1 = Nothing
        vertcache2 = Nothing

    End Sub

    Friend Overrides Sub WriteTrianglesWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), triangleCount As Integer)

        Dim vertexIndex As Integer
        Dim vertNormalIndex As Integer

        Dim triangle As Triangle3DWithNormals

        ' Vertices and normals are deduplicated separately. vertcache1 keys on the whole
        ' Vertex3DWithNormal, while vertNormalcache1 keys only on its Normal, so several vertex
        ' entries can share one normal entry.
        Dim vertcache1 As New Dictionary(Of Vertex3DWithNormal, Integer)
        Dim vertNormalcache1 As New Dictionary(Of VertexNormal3D, Integer)
        Dim vertcache2 As New List(Of Vertex3DWithNormal)

        Dim vertNormalcache3 As New List(Of VertexNormal3D)

        Dim rVertNormal1 As Vertex3DWithNormal
        Dim vertex As Vertex3DWithNormal

        SetTriangleCount(0)

        Using Reader = triangles.GetEnumerator()

            Do While Reader.MoveNext
                triangle = Reader.Current
                IncrementTriangleCount()

                If vertcache1.ContainsKey(triangle.Vertex1) = False Then
                    vertcache1.Add(triangle.Vertex1, vertexIndex)
                    vertcache2.Add(triangle.Vertex1)
                    vertexIndex += 1
                End If

                If vertcache1.ContainsKey(triangle.Vertex2) = False Then
                    vertcache1.Add(triangle.Vertex2, vertexIndex)
                    vertcache2.Add(triangle.Vertex2)
                    vertexIndex += 1
                End If

                If vertcache1.ContainsKey(triangle.Vertex3) = False Then
                    vertcache1.Add(triangle.Vertex3, vertexIndex)
                    vertcache2.Add(triangle.Vertex3)
                    vertexIndex += 1
                End If

                ' Normals get their own index sequence, which is independent of the vertex indices
                ' assigned above.
                rVertNormal1 = triangle.Vertex1
                If vertNormalcache1.ContainsKey(rVertNormal1.Normal) = False Then
                    vertNormalcache1.Add(rVertNormal1.Normal, vertNormalIndex)
                    vertNormalcache3.Add(rVertNormal1.Normal)
                    vertNormalIndex = vertNormalIndex + 1
                End If

                rVertNormal1 = triangle.Vertex2
                If vertNormalcache1.ContainsKey(rVertNormal1.Normal) = False Then
                    vertNormalcache1.Add(rVertNormal1.Normal, vertNormalIndex)
                    vertNormalcache3.Add(rVertNormal1.Normal)
                    vertNormalIndex = vertNormalIndex + 1
                End If

                rVertNormal1 = triangle.Vertex3
                If vertNormalcache1.ContainsKey(rVertNormal1.Normal) = False Then
                    vertNormalcache1.Add(rVertNormal1.Normal, vertNormalIndex)
                    vertNormalcache3.Add(rVertNormal1.Normal)
                    vertNormalIndex = vertNormalIndex + 1
                End If

            Loop
        End Using

        ' Here the index streams are sized from the caller's triangleCount rather than the
        ' recounted total, so that argument must equal the number of triangles enumerated.
        CreateIndexStreams(triangleCount, vertcache1.Count, vertNormalcache1.Count)
        SetVertexCount(vertcache2.Count)
        ' The normal count is passed through SetUniqueVertexCount and becomes the second size
        ' given to InitializeStreams.
        SetUniqueVertexCount(vertNormalcache3.Count)
        InitializeStreams(GetVertexCount(), GetUniqueVertexCount())

        For Each triangle In triangles
            Me.WriteValue(indexStream, indexEncoding, vertcache1.Item(triangle.Vertex1))
            Me.WriteValue(indexStream, indexEncoding, vertcache1.Item(triangle.Vertex2))
            Me.WriteValue(indexStream, indexEncoding, vertcache1.Item(triangle.Vertex3))
            ' Each corner's normal index is written in step with its vertex index, so both index
            ' streams hold three entries per triangle.
            Me.WriteValue(normalIndexStream, normalEncoding, vertNormalcache1.Item(triangle.Vertex1.Normal))
            Me.WriteValue(normalIndexStream, normalEncoding, vertNormalcache1.Item(triangle.Vertex2.Normal))
            Me.WriteValue(normalIndexStream, normalEncoding, vertNormalcache1.Item(triangle.Vertex3.Normal))

        Next

        For Each vertex In vertcache2
            vertexStream.WriteDouble(vertex.X)
            vertexStream.WriteDouble(vertex.Y)
            vertexStream.WriteDouble(vertex.Z)
        Next

        For Each vertexInfo In vertNormalcache3
            ' Deduplication runs before this check, so two different normals rejected by
            ' IsValidNormal keep separate slots, each filled with (1,0,0). Each slot still takes
            ' three doubles, so the normal indices written above stay aligned.
            If IsValidNormal(vertexInfo.Xn, vertexInfo.Yn, vertexInfo.Zn) Then
                normalStream.WriteDouble(vertexInfo.Xn)
                normalStream.WriteDouble(vertexInfo.Yn)
                normalStream.WriteDouble(vertexInfo.Zn)
            Else
                normalStream.WriteDouble(1)
                normalStream.WriteDouble(0)
                normalStream.WriteDouble(0)
            End If

        Next

        vertcache1 = Nothing
        vertcache2 = Nothing
        vertNormalcache1 = Nothing
        vertNormalcache3 = Nothing

    End Sub

    ''' <summary>
    ''' vertices is a flat X,Y,Z array holding vertexCount1 points, and indices holds three
    ''' positions per triangle. Both arrays must be at least 3*vertexCount1 and 3*triangleCount
    ''' long.
    ''' </summary>
    Friend Overrides Sub WriteIndexedTriangles(vertices() As Double, indices() As Integer, vertexCount1 As Integer, triangleCount As Integer)

        Dim vertex As Vertex3D = Nothing
        Dim vertexCache1 As Dictionary(Of Vertex3D, Integer) = Nothing
        Dim indexCache As Dictionary(Of Integer, Integer) = Nothing
        Dim vertexCache2 As List(Of Vertex3D) = Nothing
        Dim vertexIndex As Integer
        Dim X As Double
        Dim Y As Double
        Dim Z As Double

        SetTriangleCount(triangleCount)

        vertexCache1 = New Dictionary(Of Vertex3D, Integer)()
        indexCache = New Dictionary(Of Integer, Integer)()
        vertexCache2 = New List(Of Vertex3D)()

        ' Equal coordinates collapse to one index. For example, points 0:(0,0,0), 1:(1,0,0),
        ' 2:(0,0,0) give vertexCache1 two entries and indexCache {0→0, 1→1, 2→0}.
        For vertexReaderIndex = 0 To vertexCount1 * 3 - 1 Step 3

            X = vertices(vertexReaderIndex)

            Y = vertices(vertexReaderIndex + 1)

            Z = vertices(vertexReaderIndex + 2)

            vertex = New Vertex3D(X, Y, Z)

            If Not vertexCache1.ContainsKey(vertex) Then

                vertexCache1.Add(vertex, vertexIndex)
                ' indexCache translates each input position to its deduplicated index, which is
                ' how the caller's indices are remapped below.
                indexCache.Add(vertexReaderIndex \ 3, vertexIndex)
                vertexCache2.Add(vertex)
                vertexIndex += 1

            Else
                indexCache.Add(vertexReaderIndex \ 3, vertexCache1(vertex))
            End If

        Next

        CreateIndexStreams(triangleCount, vertexCache1.Count, 0)
        SetVertexCount(vertexCache2.Count)
        InitializeStreams(GetVertexCount(), 0)

        For indexReaderIndex = 0 To triangleCount * 3 - 1 Step 3

            ' Each entry of indices must lie between 0 and vertexCount1-1; any other value is
            ' missing from indexCache and throws KeyNotFoundException. With triangleCount 0 this
            ' loop writes nothing.
            Me.WriteValue(indexStream, indexEncoding, indexCache(indices(indexReaderIndex)))

            Me.WriteValue(indexStream, indexEncoding, indexCache(indices(indexReaderIndex + 1)))

            Me.WriteValue(indexStream, indexEncoding, indexCache(indices(indexReaderIndex + 2)))
        Next

        For Each vertex In vertexCache2

            vertexStream.WriteDouble(vertex.X)
            vertexStream.WriteDouble(vertex.Y)
            vertexStream.WriteDouble(vertex.Z)

        Next

        vertexCache1 = Nothing
        indexCache = Nothing
        vertexCache2 = Nothing
    End Sub

#End Region

End Class
End Namespace
