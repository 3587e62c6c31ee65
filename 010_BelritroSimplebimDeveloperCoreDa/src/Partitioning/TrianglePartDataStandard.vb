' Holds one chunk part's triangles in one of two collections, one with per-vertex normals and one
' without. Only one collection is in use at a time. Each Add or AddWithNormals call discards the
' other collection and fills its own, either from ready-made triangles or by expanding a flat
' vertex array through an index array. It then calls TrimExcess and reports the triangle, vertex
' and normal counts through the base class setters. GetCollection converts the data on demand when
' only triangles with normals are held, and Close drops both collections.
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Partitioning
    Partial Class Chunk

        Private NotInheritable Class TrianglePartDataStandard
            Inherits TrianglePartData

            Private _triangles As Triangle3DCollection
            Private _trianglesWithNormals As Triangle3DWithNormalsCollection
            Private _indexes As List(Of Integer)

            ''' <summary>
            ''' True only when the last fill came from an AddWithNormals overload. After Add or
            ''' Close it is False.
            ''' </summary>
            Friend Overrides ReadOnly Property VerticiesHaveNormals() As Boolean
                Get
                    Return _trianglesWithNormals IsNot Nothing
                End Get
            End Property

            Friend Sub New()
            End Sub

            ''' <summary>
            ''' The verticiesCount argument is not read. The vertex count is always three per
            ''' triangle because each triangle keeps its own corners, so 4 triangles give 12.
            ''' </summary>
            Friend Overrides Sub Add(triangles As IEnumerable(Of Triangle3D), verticiesCount As Integer)
                _trianglesWithNormals = Nothing
                _triangles = New Triangle3DCollection

                For Each triangle As Triangle3D In triangles
                    _triangles.Add(triangle)
                Next

                _triangles.TrimExcess()
                SetTriangleCount(_triangles.Count)
                SetTriangleVerticiesCount(TriangleCount * 3)
            End Sub

            ''' <summary>
            ''' Sets the normal count equal to the vertex count, one normal per triangle corner, so
            ''' 4 triangles give 12 normals.
            ''' </summary>
            Friend Overrides Sub AddWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), verticiesCount As Integer)
                _triangles = Nothing
                _trianglesWithNormals = New Triangle3DWithNormalsCollection

                For Each triangle As Triangle3DWithNormals In triangles
                    _trianglesWithNormals.Add(triangle)
                Next

                _trianglesWithNormals.TrimExcess()
                SetTriangleCount(_trianglesWithNormals.Count)
                SetTriangleVerticiesCount(TriangleCount * 3)
                SetNormalCount(TriangleCount * 3)
            End Sub

            ''' <summary>
            ''' Each index picks a vertex whose x, y and z are three consecutive doubles starting at
            ''' index*3. For example, index 2 reads verticies(6), verticies(7) and verticies(8). A
            ''' vertex shared by several indices is built again for each triangle that uses it. The
            ''' collection is presized to triangleCount.
            ''' </summary>
            Friend Overrides Sub Add(verticies As Double(), indicies As Integer(), indexStart As Integer, triangleCount As Integer)
                _trianglesWithNormals = Nothing
                _triangles = New Triangle3DCollection(triangleCount)

                Dim v1, v2, v3 As Vertex3D

                Dim i As Integer = indexStart
                ' e is the last index read. For example, indexStart 0 and triangleCount 2 give
                ' e = 5, and i takes 0 and 3. When triangleCount is 0 the loop is skipped and the
                ' collection stays empty.
                Dim e As Integer = indexStart + triangleCount * 3 - 1

                Do While i <= e
                    v1 = New Vertex3D(verticies(indicies(i) * 3), verticies(indicies(i) * 3 + 1), verticies(indicies(i) * 3 + 2))
                    v2 = New Vertex3D(verticies(indicies(i + 1) * 3), verticies(indicies(i + 1) * 3 + 1), verticies(indicies(i + 1) * 3 + 2))
                    v3 = New Vertex3D(verticies(indicies(i + 2) * 3), verticies(indicies(i + 2) * 3 + 1), verticies(indicies(i + 2) * 3 + 2))

                    Dim t = New Triangle3D(v1, v2, v3)

                    _triangles.Add(t)

                    i += 3
                Loop

                _triangles.TrimExcess()
                SetTriangleCount(_triangles.Count)
                SetTriangleVerticiesCount(TriangleCount * 3)
            End Sub

            ''' <summary>
            ''' Walks the index range the same way as the plain overload, but each vertex takes six
            ''' consecutive doubles starting at index*6. They are passed in order to the
            ''' Vertex3DWithNormal constructor, so index 2 reads verticies(12) through
            ''' verticies(17).
            ''' </summary>
            Friend Overrides Sub AddWithNormals(verticies As Double(), indicies As Integer(), indexStart As Integer, triangleCount As Integer)
                _triangles = Nothing
                _trianglesWithNormals = New Triangle3DWithNormalsCollection(triangleCount)

                Dim v1, v2, v3 As Vertex3DWithNormal

                Dim i As Integer = indexStart
                Dim e As Integer = indexStart + triangleCount * 3 - 1

                Do While i <= e
                    v1 = New Vertex3DWithNormal(verticies(indicies(i) * 6), verticies(indicies(i) * 6 + 1), verticies(indicies(i) * 6 + 2), verticies(indicies(i) * 6 + 3), verticies(indicies(i) * 6 + 4), verticies(indicies(i) * 6 + 5))
                    v2 = New Vertex3DWithNormal(verticies(indicies(i + 1) * 6), verticies(indicies(i + 1) * 6 + 1), verticies(indicies(i + 1) * 6 + 2), verticies(indicies(i + 1) * 6 + 3), verticies(indicies(i + 1) * 6 + 4), verticies(indicies(i + 1) * 6 + 5))
                    v3 = New Vertex3DWithNormal(verticies(indicies(i + 2) * 6), verticies(indicies(i + 2) * 6 + 1), verticies(indicies(i + 2) * 6 + 2), verticies(indicies(i + 2) * 6 + 3), verticies(indicies(i + 2) * 6 + 4), verticies(indicies(i + 2) * 6 + 5))

                    Dim t = New Triangle3DWithNormals(v1, v2, v3)

                    _trianglesWithNormals.Add(t)

                    i += 3
                Loop

                _trianglesWithNormals.TrimExcess()
                SetTriangleCount(_trianglesWithNormals.Count)
                SetTriangleVerticiesCount(TriangleCount * 3)
                SetNormalCount(TriangleCount * 3)
            End Sub

            ''' <summary>
            ''' This overload and the three below it take overlap arrays. This storage does not
            ''' support them, and they throw InvalidOperationException at once.
            ''' </summary>
            Friend Overrides Sub Add(verticies As Double(), indicies As Integer(), indexOverlap As Integer(), indexStart As Integer, indexCount As Integer, triangleCount As Integer)
                Throw New InvalidOperationException("")
            End Sub

            Friend Overrides Sub AddWithNormals(verticies As Double(), indicies As Integer(), indexOverlap As Integer(), indexStart As Integer, indexCount As Integer, triangleCount As Integer)
                Throw New InvalidOperationException("")
            End Sub

            Friend Overrides Sub Add(verticies As Double(), indicies As Integer(), triangleOverlap As Integer(), normals As Double(), indexStart As Integer, indexCount As Integer, pseudoIndexStart As Integer, triangleCount As Integer)
                Throw New InvalidOperationException("")
            End Sub

            Friend Overrides Sub AddWithNormals(verticies As Double(), indicies As Integer(), triangleOverlap As Integer(), normals As Double(), indexStart As Integer, indexCount As Integer, pseudoIndexStart As Integer, triangleCount As Integer)
                Throw New InvalidOperationException("")
            End Sub

            ''' <summary>
            ''' Returns the stored plain collection when it exists. Otherwise it builds a new
            ''' collection on every call by converting each triangle with ToTriangle3D, so the
            ''' result needs data loaded by one of the fill methods.
            ''' </summary>
            Friend Overrides Function GetCollection() As Triangle3DCollection
                If _triangles IsNot Nothing Then Return _triangles

                Dim tt = New Triangle3DCollection(_trianglesWithNormals.Count)

                For Each t In _trianglesWithNormals
                    tt.Add(t.ToTriangle3D())
                Next

                Return tt
            End Function

            ''' <summary>
            ''' Returns Nothing unless the data was loaded with normals, because plain triangles are
            ''' never converted into this form.
            ''' </summary>
            Friend Overrides Function GetCollectionWithNormals() As Triangle3DWithNormalsCollection
                Return _trianglesWithNormals
            End Function

            ''' <summary>
            ''' Releases both collections. The counts already set on the base class are left
            ''' unchanged here.
            ''' </summary>
            Friend Overrides Sub Close()
                _triangles = Nothing
                _trianglesWithNormals = Nothing
            End Sub

        End Class

    End Class

End Namespace
