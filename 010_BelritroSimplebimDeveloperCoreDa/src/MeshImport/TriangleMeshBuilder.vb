' Collects imported mesh geometry as a flat list of standalone triangles, either plain or with
' per-vertex normals, and returns it through the getters. Each supported setter rebuilds one
' collection and clears the other, so at most one of the two is non-null at any time. Indexed
' input is expanded into separate triangles by looking each index up in a flat vertex array. Input
' with an index map is refused with an exception, and Close drops both collections.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshImport
    Friend NotInheritable Class TriangleMeshBuilder
        Inherits MeshBuilderBase

        ''' <summary>
        ''' After any setter only one of these two collections is populated, and
        ''' VerticiesHaveNormals and GetTriangles decide how to answer by checking which one is
        ''' non-null.
        ''' </summary>
        Private _triangles As Triangle3DCollection
        Private _trianglesWithNormals As Triangle3DWithNormalsCollection
        Private _indexList As Belritro.simplebim.Developer.Core.DataCube.Collections.ChainedList(Of Integer)

        Friend Overrides ReadOnly Property VerticiesHaveNormals As Boolean
            Get
                ' True only when the most recent setter stored normals, and false before any
                ' setter has run or after Close.
                Return Not _trianglesWithNormals Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Copies the enumerated triangles one at a time into a new collection, so later additions
        ''' to the source sequence do not reach the builder; an empty sequence leaves an empty
        ''' collection.
        ''' </summary>
        Friend Overrides Sub SetTriangles(ByVal triangles As IEnumerable(Of Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D), ByVal count As Integer)
            '' Release normals list
            _trianglesWithNormals = Nothing
            '' Create new triangle list
            _triangles = New Triangle3DCollection
            '' Add trianlges to triangle list
            For Each triangle In triangles
                _triangles.Add(triangle)
            Next
            '' Trim triangle collection to conserve memory
            _triangles.TrimExcess()
            SetVertexCount(_triangles.Count)
            ' The index count is three times the inherited TriangleCount, which is read after
            ' SetVertexCount has run.
            SetIndexCount(TriangleCount * 3)
        End Sub

        Friend Overrides Sub SetTrianglesWithNormals(ByVal triangles As IEnumerable(Of Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals), ByVal count As Integer)
            '' Release triangle list
            _triangles = Nothing
            '' Create new triangle list
            _trianglesWithNormals = New Triangle3DWithNormalsCollection
            '' Add trianlges to triangle list
            For Each triangle In triangles
                _trianglesWithNormals.Add(triangle)
            Next
            '' Trim triangle collection to conserve memory
            _trianglesWithNormals.TrimExcess()
            SetVertexCount(_trianglesWithNormals.Count)
            SetIndexCount(TriangleCount * 3)
            ' Each triangle corner gets its own normal index, so the normal index count is the
            ' same as the index count.
            SetNormalIndexCount(TriangleCount * 3)
        End Sub

        ''' <summary>
        ''' Expects vertices as a flat array of x, y, z triples and indices as one triple per
        ''' triangle; an index is multiplied by 3 to find its first coordinate. For example,
        ''' triangleCount 2 runs i = 0 and i = 3, and an index of 4 reads vertices(12), (13) and
        ''' (14). indices must hold at least triangleCount * 3 entries and each index must fall
        ''' inside vertices, or an IndexOutOfRangeException is raised.
        ''' </summary>
        Friend Overrides Sub SetIndexedGeometry(ByVal vertices As Single(), ByVal indices As Integer(), ByVal vertexCount As Integer, ByVal triangleCount As Integer)
            '' Release normals list
            _trianglesWithNormals = Nothing
            '' Create new triangle list
            _triangles = New Triangle3DCollection(triangleCount)
            '' Read trianlges from array
            For i = 0 To triangleCount * 3 - 1 Step 3
                '' Get triangle as triplet of indexed points
                Dim p1 As New Vertex3D(vertices(indices(i) * 3), vertices(indices(i) * 3 + 1), vertices(indices(i) * 3 + 2))
                ' Every corner is built as a new Vertex3D from the array, so the vertex sharing
                ' expressed by the input indices is not kept.
                Dim p2 As New Vertex3D(vertices(indices(i + 1) * 3), vertices(indices(i + 1) * 3 + 1), vertices(indices(i + 1) * 3 + 2))
                Dim p3 As New Vertex3D(vertices(indices(i + 2) * 3), vertices(indices(i + 2) * 3 + 1), vertices(indices(i + 2) * 3 + 2))
                '' Add triangle to triangle list
                Dim triangle As New Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D(p1, p2, p3)
                _triangles.Add(triangle)
            Next
            '' Trim triangle collection to conserve memory
            _triangles.TrimExcess()
            SetVertexCount(_triangles.Count)
            SetIndexCount(TriangleCount * 3)
        End Sub

        ''' <summary>
        ''' Works like SetIndexedGeometry but with six floats per vertex: index n passes
        ''' vertices(n*6) through vertices(n*6 + 5), in order, to Vertex3DWithNormal, so an index of
        ''' 2 reads elements 12 to 17.
        ''' </summary>
        Friend Overrides Sub SetIndexedGeometryWithNormals(ByVal vertices As Single(), ByVal indices As Integer(), ByVal vertexCount As Integer, ByVal triangleCount As Integer)
            '' Release triangle list
            _triangles = Nothing
            '' Create new triangle list
            _trianglesWithNormals = New Triangle3DWithNormalsCollection(triangleCount)
            '' Read trianlges from array
            For i = 0 To triangleCount * 3 - 1 Step 3
                '' Get triangle as triplet of indexed points
                Dim p1 As New Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Vertex3DWithNormal(vertices(indices(i) * 6), vertices(indices(i) * 6 + 1), vertices(indices(i) * 6 + 2), vertices(indices(i) * 6 + 3), vertices(indices(i) * 6 + 4), vertices(indices(i) * 6 + 5))
                Dim p2 As New Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Vertex3DWithNormal(vertices(indices(i + 1) * 6), vertices(indices(i + 1) * 6 + 1), vertices(indices(i + 1) * 6 + 2), vertices(indices(i + 1) * 6 + 3), vertices(indices(i + 1) * 6 + 4), vertices(indices(i + 1) * 6 + 5))
                Dim p3 As New Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Vertex3DWithNormal(vertices(indices(i + 2) * 6), vertices(indices(i + 2) * 6 + 1), vertices(indices(i + 2) * 6 + 2), vertices(indices(i + 2) * 6 + 3), vertices(indices(i + 2) * 6 + 4), vertices(indices(i + 2) * 6 + 5))
                '' Add triangle to triangle list
                Dim triangle As New Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals(p1, p2, p3)
                _trianglesWithNormals.Add(triangle)
            Next
            '' Trim triangle collection to conserve memory
            _trianglesWithNormals.TrimExcess()
            SetVertexCount(_trianglesWithNormals.Count)
            SetIndexCount(TriangleCount * 3)
            SetNormalIndexCount(TriangleCount * 3)
        End Sub

        ''' <summary>
        ''' Both index-map setters throw an InvalidOperationException whose text comes from the
        ''' message catalog, and they do so before touching the stored triangles.
        ''' </summary>
        Friend Overrides Sub SetIndexedGeometryWithIndexMap(ByVal vertices As Single(), ByVal indices As Integer(), ByVal indexMap As Integer(), ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal indexMapCount As Integer)
            Throw New InvalidOperationException(MessageCatalog.GetString(44518))
        End Sub

        Friend Overrides Sub SetIndexedGeometryWithNormalsAndIndexMap(ByVal vertices As Single(), ByVal indices As Integer(), ByVal indexMap As Integer(), ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal indexMapCount As Integer)
            Throw New InvalidOperationException(MessageCatalog.GetString(44622))
        End Sub

        ''' <summary>
        ''' When plain triangles are stored, the collection itself is returned rather than a copy,
        ''' so the caller shares it with the builder. When normals are stored, each call builds a
        ''' new collection by converting every triangle with ToTriangle3D. A setter must have run
        ''' since the last Close, because otherwise _trianglesWithNormals is Nothing when its Count
        ''' is read.
        ''' </summary>
        Friend Overrides Function GetTriangles() As Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DCollection
            '' If source list is available, return it.
            If Not _triangles Is Nothing Then
                Return _triangles
            End If
            '' Otherwise, create new list and return it.
            Dim T As New Triangle3DCollection(_trianglesWithNormals.Count)
            For Each triangle In _trianglesWithNormals
                T.Add(triangle.ToTriangle3D())
            Next
            Return T
        End Function

        Friend Overrides Function GetTrianglesWithNormals() As Triangle3DWithNormalsCollection
            ' Returns Nothing when plain triangles were stored last, before any setter has run, or
            ' after Close.
            Return _trianglesWithNormals
        End Function

        ''' <summary>
        ''' Releases both collections so they can be garbage collected; after this, a setter must
        ''' run again before GetTriangles can be used.
        ''' </summary>
        Friend Overrides Sub Close()
            _triangles = Nothing
            _trianglesWithNormals = Nothing
        End Sub

    End Class
End Namespace
