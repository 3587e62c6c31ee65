' Holds one triangle mesh in memory, either with or without per-vertex normals, and hands it back
' on request. Each Write method first clears the field for the other form and then fills its own,
' so the last write decides which form is stored. After filling, the Write methods trim the
' collection and set the triangle and vertex counts from what was actually stored. ReadTriangles
' converts normal-bearing triangles on demand, while ReadTrianglesWithNormals returns only what
' was stored. The submesh and mixed index layouts are refused with an InvalidOperationException.
Option Strict On
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Namespace Global.TriangleSources
Friend NotInheritable Class MeshTriangleSource
    Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

    ' The loaded mesh: exactly one of the two is set after a load, none after Close.
    Private storedTriangles As Object
    Private storedNormalTriangles As Object

    ''' <summary>
    ''' Runs the shared InitializeRuntime step before the instance is used.
    ''' </summary>
    Friend Sub New()
        InitializeRuntime()
    End Sub

    ''' <summary>
    ''' Tells callers whether ReadTrianglesWithNormals will return a collection; it is False before
    ''' any load, after Close, and after a plain-triangle write.
    ''' </summary>
    Friend Overrides Function HasNormals() As Boolean
        Return storedNormalTriangles IsNot Nothing
    End Function
    ''' <summary>
    ''' Copies the triangles one by one from the enumerable, so an empty source leaves an empty
    ''' collection and a triangle count of zero.
    ''' </summary>
    Friend Overrides Sub WriteTriangles(ByVal source As System.Collections.Generic.IEnumerable(Of Triangle3D), ByVal capacity As Integer)
        storedNormalTriangles = Nothing
        storedTriangles = New Triangle3DCollection()
        Dim triangle As Triangle3D
        For Each triangle In source
            CType(storedTriangles, Triangle3DCollection).Add(triangle)
        Next
        CType(storedTriangles, Triangle3DCollection).TrimExcess()
        SetTriangleCount(CType(storedTriangles, Triangle3DCollection).Count)
        ' Each stored triangle keeps its own three vertices, so four triangles give a vertex count
        ' of 12; this reads GetTriangleCount, so the triangle count must be set first.
        SetVertexCount(GetTriangleCount() * 3)
    End Sub
    ''' <summary>
    ''' Same flow as WriteTriangles, except that here the unique vertex count is also set to three
    ''' per triangle.
    ''' </summary>
    Friend Overrides Sub WriteTrianglesWithNormals(ByVal source As System.Collections.Generic.IEnumerable(Of Triangle3DWithNormals), ByVal capacity As Integer)
        storedTriangles = Nothing
        storedNormalTriangles = New Triangle3DWithNormalsCollection()
        Dim triangle As Triangle3DWithNormals
        For Each triangle In source
            CType(storedNormalTriangles, Triangle3DWithNormalsCollection).Add(triangle)
        Next
        CType(storedNormalTriangles, Triangle3DWithNormalsCollection).TrimExcess()
        SetTriangleCount(CType(storedNormalTriangles, Triangle3DWithNormalsCollection).Count)
        SetVertexCount(GetTriangleCount() * 3)
        SetUniqueVertexCount(GetTriangleCount() * 3)
    End Sub
    ''' <summary>
    ''' The coordinates array holds three doubles per vertex, and each group of three indices names
    ''' one triangle's vertices.
    ''' </summary>
    Friend Overrides Sub WriteIndexedTriangles(ByVal coordinates() As Double, ByVal indices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer)
        Dim index As Integer
        Dim triangle As Triangle3D
        Dim vertex1, vertex2, vertex3 As Vertex3D
        Dim lastIndex As Integer
        storedNormalTriangles = Nothing
        storedTriangles = New Triangle3DCollection(triangleCount)
        ' A triangleCount of 0 gives -1 here, so the loop body never runs.
        lastIndex = triangleCount * 3 - 1
        For index = 0 To lastIndex Step 3
            ' The vertex index is scaled by 3 to reach its coordinates; for example, index value 2
            ' reads coordinates(6), (7) and (8).
            vertex1 = New Vertex3D(coordinates(indices(index) * 3), coordinates(indices(index) * 3 + 1), coordinates(indices(index) * 3 + 2))
            vertex2 = New Vertex3D(coordinates(indices(index + 1) * 3), coordinates(indices(index + 1) * 3 + 1), coordinates(indices(index + 1) * 3 + 2))
            vertex3 = New Vertex3D(coordinates(indices(index + 2) * 3), coordinates(indices(index + 2) * 3 + 1), coordinates(indices(index + 2) * 3 + 2))
            triangle = New Triangle3D(vertex1, vertex2, vertex3)
            CType(storedTriangles, Triangle3DCollection).Add(triangle)
        Next
        CType(storedTriangles, Triangle3DCollection).TrimExcess()
        SetTriangleCount(CType(storedTriangles, Triangle3DCollection).Count)
        SetVertexCount(GetTriangleCount() * 3)
    End Sub
    ''' <summary>
    ''' Same walk as WriteIndexedTriangles, but each vertex takes six consecutive doubles.
    ''' </summary>
    Friend Overrides Sub WriteIndexedTrianglesWithNormals(ByVal coordinates() As Double, ByVal indices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer)
        Dim index As Integer
        Dim triangle As Triangle3DWithNormals
        Dim vertex1, vertex2, vertex3 As Vertex3DWithNormal
        Dim lastIndex As Integer
        storedTriangles = Nothing
        storedNormalTriangles = New Triangle3DWithNormalsCollection(triangleCount)
        lastIndex = triangleCount * 3 - 1
        For index = 0 To lastIndex Step 3
            ' The stride is 6, so index value 2 reads coordinates(12) through coordinates(17),
            ' passed in that order to the constructor.
            vertex1 = New Vertex3DWithNormal(coordinates(indices(index) * 6), coordinates(indices(index) * 6 + 1), coordinates(indices(index) * 6 + 2), coordinates(indices(index) * 6 + 3), coordinates(indices(index) * 6 + 4), coordinates(indices(index) * 6 + 5))
            vertex2 = New Vertex3DWithNormal(coordinates(indices(index + 1) * 6), coordinates(indices(index + 1) * 6 + 1), coordinates(indices(index + 1) * 6 + 2), coordinates(indices(index + 1) * 6 + 3), coordinates(indices(index + 1) * 6 + 4), coordinates(indices(index + 1) * 6 + 5))
            vertex3 = New Vertex3DWithNormal(coordinates(indices(index + 2) * 6), coordinates(indices(index + 2) * 6 + 1), coordinates(indices(index + 2) * 6 + 2), coordinates(indices(index + 2) * 6 + 3), coordinates(indices(index + 2) * 6 + 4), coordinates(indices(index + 2) * 6 + 5))
            triangle = New Triangle3DWithNormals(vertex1, vertex2, vertex3)
            CType(storedNormalTriangles, Triangle3DWithNormalsCollection).Add(triangle)
        Next
        CType(storedNormalTriangles, Triangle3DWithNormalsCollection).TrimExcess()
        SetTriangleCount(CType(storedNormalTriangles, Triangle3DWithNormalsCollection).Count)
        SetVertexCount(GetTriangleCount() * 3)
        SetUniqueVertexCount(GetTriangleCount() * 3)
    End Sub

    ''' <summary>
    ''' This submesh layout and the two mixed layouts below always throw, using the text returned by
    ''' GetMessage(33370).
    ''' </summary>
    Friend Overrides Sub WriteIndexedSubmesh(ByVal coordinates() As Double, ByVal vertexIndices() As Integer, ByVal normalIndices() As Integer, ByVal vertexCount As Integer, ByVal indexCount As Integer, ByVal triangleCount As Integer)
        Throw New InvalidOperationException(CStr(GetMessage(33370)))
    End Sub
    Friend Overrides Sub WriteIndexedSubmeshWithNormals(ByVal coordinates() As Double, ByVal vertexIndices() As Integer, ByVal normalIndices() As Integer, ByVal vertexCount As Integer, ByVal indexCount As Integer, ByVal triangleCount As Integer)
        Throw New InvalidOperationException(CStr(GetMessage(33370)))
    End Sub
    Friend Overrides Sub WriteIndexedMixed(ByVal coordinates() As Double, ByVal vertexIndices() As Integer, ByVal normalIndices() As Integer, ByVal normals() As Double, ByVal vertexCount As Integer, ByVal normalCount As Integer, ByVal indexCount As Integer, ByVal triangleCount As Integer)
        Throw New InvalidOperationException(CStr(GetMessage(33370)))
    End Sub
    Friend Overrides Sub WriteIndexedMixedWithNormals(ByVal coordinates() As Double, ByVal vertexIndices() As Integer, ByVal normalIndices() As Integer, ByVal normals() As Double, ByVal vertexCount As Integer, ByVal normalCount As Integer, ByVal indexCount As Integer, ByVal triangleCount As Integer)
        Throw New InvalidOperationException(CStr(GetMessage(33370)))
    End Sub

    ''' <summary>
    ''' Always yields triangles without normals, whichever form was loaded.
    ''' </summary>
    Friend Overrides Function ReadTriangles() As Triangle3DCollection
        Dim result, converted As Triangle3DCollection
        Dim triangle As Triangle3DWithNormals
        Dim enumerator As System.Collections.Generic.IEnumerator(Of Triangle3DWithNormals) = Nothing
        ' At least one field must be set; if neither is, the Count read on the next line
        ' dereferences Nothing.
        If storedTriangles Is Nothing Then
            converted = New Triangle3DCollection(CType(storedNormalTriangles, Triangle3DWithNormalsCollection).Count)
            ' Walks the enumerator by hand, and the Finally block disposes it even if ToTriangle3D
            ' throws partway.
            Try
                enumerator = CType(storedNormalTriangles, Triangle3DWithNormalsCollection).GetEnumerator()
                While enumerator.MoveNext()
                    triangle = enumerator.Current
                    converted.Add(triangle.ToTriangle3D())
                End While
            Finally
                If enumerator IsNot Nothing Then
                    enumerator.Dispose()
                End If
            End Try
            result = converted
        Else
            result = CType(storedTriangles, Triangle3DCollection)
        End If
        Return result
    End Function
    ''' <summary>
    ''' No conversion happens in this direction, so after a plain-triangle write this returns
    ''' Nothing; check HasNormals first.
    ''' </summary>
    Friend Overrides Function ReadTrianglesWithNormals() As Triangle3DWithNormalsCollection
        Return CType(storedNormalTriangles, Triangle3DWithNormalsCollection)
    End Function
    ''' <summary>
    ''' Drops both mesh references; afterwards HasNormals is False and reads have no mesh until the
    ''' next Write call.
    ''' </summary>
    Friend Overrides Sub Close()
        storedTriangles = Nothing
        storedNormalTriangles = Nothing
    End Sub

    ''' <summary>
    ''' Shared, so the constructor can call it before the instance holds any state.
    ''' </summary>
    Friend Shared Sub InitializeRuntime()
        ExecutionHost.Bootstrapper.gTjYAaFzQhZVn()
    End Sub

    ''' <summary>
    ''' Returns the looked-up text as Object, and callers convert it with CStr.
    ''' </summary>
    Friend Shared Function GetMessage(ByVal id As Integer) As Object
        Return KeyFactory.GetString(id)
    End Function
End Class
End Namespace
