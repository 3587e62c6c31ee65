' Serializes triangle meshes into a set of in-memory streams, welding equal vertices (and, when
' normals are given, equal normals) so each triangle corner is stored as an index into a list of
' distinct values. All three append methods follow the same order: a first pass assigns indices in
' first-seen order, then the header and serialization information are written from the distinct
' counts, then the per-corner indices, then the distinct coordinate data. Vertex indices go to
' normalBuffer16zn and coordinates to geometryBuffer32. The normals path also writes normal
' indices to uvBuffer16xy and normal components to verticesWithNormals, and VerticiesHaveNormals
' reports whether that last stream exists. Close, unless includeUVs is set, closes whichever of
' these streams are present and clears their fields.
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Relativity
    Partial Friend NotInheritable Class MeshBuffers
        Inherits GeometryBuffers

        ''' <summary>
        ''' Receives the x, y and z of every distinct vertex as doubles, in index order, from all
        ''' three append methods; like the other buffers it is typed Object and cast to
        ''' ContiguousMemoryStream at each use.
        ''' </summary>
        Private geometryBuffer32 As Object
        Private normalBuffer32 As Object

        Private normalBuffer16xy As Object
        ''' <summary>
        ''' Receives one vertex index per triangle corner in every append path, three per triangle
        ''' in triangle order.
        ''' </summary>
        Private normalBuffer16zn As Object
        ''' <summary>
        ''' In the normals path, receives one normal index per triangle corner, written with
        ''' normalIndexSize.
        ''' </summary>
        Private uvBuffer16xy As Object

        ''' <summary>
        ''' Receives three doubles for each distinct normal; VerticiesHaveNormals is True exactly
        ''' when this field is non-null.
        ''' </summary>
        Private verticesWithNormals As Object

        Private vertexIndices As Object

        ''' <summary>
        ''' Byte width passed to BufferVertexIndex2 for vertex indices; normalIndexSize plays the
        ''' same role for normal indices.
        ''' </summary>
        Private vertexIndexSize As IndexEncoding.ByteSize
        Private normalIndexSize As IndexEncoding.ByteSize

        Const SizeUVMinMaxScale As Integer = 6 * 4
        Const SizeMinMaxScale As Integer = 6 * 4
        Const MaxExtent As Integer = 10000
        Const ElementCount16 As Integer = 12
        Const ElementCount8 As Integer = 6

        Private includeUVs As Boolean

        Friend Sub New()
            InitializeBuffers()
        End Sub

        ''' <summary>
        ''' geometryBuffer32 and normalBuffer16zn are closed without a null check, so calling Close
        ''' on Nothing would throw if either were missing; the remaining streams are closed only if
        ''' present. Setting the fields to Nothing makes VerticiesHaveNormals read False afterwards.
        ''' </summary>
        Friend Overrides Sub Close()
            If includeUVs Then Return

            CType(geometryBuffer32, ContiguousMemoryStream).Close()
            geometryBuffer32 = Nothing

            CType(normalBuffer16zn, ContiguousMemoryStream).Close()
            normalBuffer16zn = Nothing

            ' uvBuffer16xy is closed inside this block because the normals path fills it together
            ' with verticesWithNormals; it has no null check of its own.
            If verticesWithNormals IsNot Nothing Then
                CType(verticesWithNormals, ContiguousMemoryStream).Close()
                verticesWithNormals = Nothing

                CType(uvBuffer16xy, ContiguousMemoryStream).Close()
                uvBuffer16xy = Nothing
            End If

            If normalBuffer16xy IsNot Nothing Then
                CType(normalBuffer16xy, ContiguousMemoryStream).Close()
                normalBuffer16xy = Nothing
            End If

            If normalBuffer32 IsNot Nothing Then
                CType(normalBuffer32, ContiguousMemoryStream).Close()
                normalBuffer32 = Nothing
            End If

            If vertexIndices IsNot Nothing Then
                CType(vertexIndices, ContiguousMemoryStream).Close()
                vertexIndices = Nothing
            End If

        End Sub

        Friend Overrides ReadOnly Property VerticiesHaveNormals As Boolean
            Get
                Return verticesWithNormals IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Enumerates triangles twice, once to assign indices and once to write them, so the
        ''' sequence must yield the same triangles in the same order both times.
        ''' </summary>
        Friend Overrides Sub AppendTriangles(ByVal triangles As IEnumerable(Of simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D), _TriangleCount As Integer)

            Dim triangle As Triangle3D

            ' First we extract all verticies so we can weld them based on their indicies, rather 
            ' than their verticies

            Dim distinctIndividualVerticies As New Dictionary(Of Vertex3D, Integer)()
            Dim distinctVerticiesList As New List(Of Vertex3D)()

            Dim vertexCount As Integer = 0

            SetProgress(0)

            ' Example: triangles (A,B,C) and (B,C,D) give A=0, B=1, C=2, D=3, for four distinct
            ' vertices.
            For Each triangle In triangles

                StepProgress()

                ' Equal vertices, by Vertex3D equality and hashing, share the first index they
                ' were given, which welds them.
                If Not distinctIndividualVerticies.ContainsKey(triangle.Vertex1) Then
                    distinctIndividualVerticies.Add(triangle.Vertex1, vertexCount)
                    distinctVerticiesList.Add(triangle.Vertex1)
                    vertexCount += 1
                End If


                If Not distinctIndividualVerticies.ContainsKey(triangle.Vertex2) Then
                    distinctIndividualVerticies.Add(triangle.Vertex2, vertexCount)
                    distinctVerticiesList.Add(triangle.Vertex2)
                    vertexCount += 1
                End If

                If Not distinctIndividualVerticies.ContainsKey(triangle.Vertex3) Then
                    distinctIndividualVerticies.Add(triangle.Vertex3, vertexCount)
                    distinctVerticiesList.Add(triangle.Vertex3)
                    vertexCount += 1
                End If

            Next

            ' Write the Header including Vertex and Index Count (denoted by Vertex3)
            WriteHeader(_TriangleCount, distinctIndividualVerticies.Count, 0)


            ' Header and serialization information come after the first pass because they need the
            ' distinct vertex count; the normal count is 0 in this path.
            WriteSerializationInformation(distinctIndividualVerticies.Count, 0)

            Dim binaryWriter As New BinaryWriter(CType(normalBuffer16zn, Stream))

            ' Next write the Triangle references.

            For Each triangle In triangles

                ' Continuing the example, these calls buffer 0,1,2 and then 1,2,3. A vertex not
                ' seen in the first pass would throw KeyNotFoundException from the dictionary
                ' lookup.
                BufferVertexIndex2(CType(normalBuffer16zn, ContiguousMemoryStream), vertexIndexSize, distinctIndividualVerticies(triangle.Vertex1))

                BufferVertexIndex2(CType(normalBuffer16zn, ContiguousMemoryStream), vertexIndexSize, distinctIndividualVerticies(triangle.Vertex2))

                BufferVertexIndex2(CType(normalBuffer16zn, ContiguousMemoryStream), vertexIndexSize, distinctIndividualVerticies(triangle.Vertex3))

            Next

            ' Finally write the verticies

            For Each vertex As Vertex3D In distinctVerticiesList
                ' Coordinates are written in index order, so vertex i is the i-th triple of
                ' doubles in geometryBuffer32.
                CType(geometryBuffer32, ContiguousMemoryStream).WriteDouble(vertex.X)
                CType(geometryBuffer32, ContiguousMemoryStream).WriteDouble(vertex.Y)
                CType(geometryBuffer32, ContiguousMemoryStream).WriteDouble(vertex.Z)
            Next

            distinctIndividualVerticies = Nothing
            distinctVerticiesList = Nothing
            binaryWriter = Nothing

        End Sub

        ''' <summary>
        ''' Welds vertices and normals into two separate index spaces, then stores two indices per
        ''' corner. Like AppendTriangles, it enumerates triangles twice.
        ''' </summary>
        Friend Overrides Sub AppendTriangleBuffer(ByVal triangles As IEnumerable(Of simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals), _TriangleCount As Integer)

            ' First we extract all verticies so we can weld them based on their indicies, rather 
            ' than their verticies

            Dim normalCount As Integer = 0

            Dim distinctIndividualVerticesWithNormals As New Dictionary(Of Vertex3DWithNormal, Integer)()
            Dim distinctVerticesWithNormalsList As New List(Of Vertex3DWithNormal)()

            Dim distinctIndividalVertexNormals As New Dictionary(Of VertexNormal3D, Integer)()
            Dim distinctVertexNormalList As New List(Of VertexNormal3D)()

            Dim vertexWithNormalCount As Integer = 0

            SetProgress(0)

            For Each triangle As Triangle3DWithNormals In triangles

                StepProgress()

                ' Vertices are welded by Vertex3DWithNormal equality, independently of the normal
                ' list built below, so the two distinct counts can differ.
                If Not distinctIndividualVerticesWithNormals.ContainsKey(triangle.Vertex1) Then
                    distinctIndividualVerticesWithNormals.Add(triangle.Vertex1, vertexWithNormalCount)
                    distinctVerticesWithNormalsList.Add(triangle.Vertex1)
                    vertexWithNormalCount += 1
                End If


                If Not distinctIndividualVerticesWithNormals.ContainsKey(triangle.Vertex2) Then
                    distinctIndividualVerticesWithNormals.Add(triangle.Vertex2, vertexWithNormalCount)
                    distinctVerticesWithNormalsList.Add(triangle.Vertex2)
                    vertexWithNormalCount += 1
                End If

                If Not distinctIndividualVerticesWithNormals.ContainsKey(triangle.Vertex3) Then
                    distinctIndividualVerticesWithNormals.Add(triangle.Vertex3, vertexWithNormalCount)
                    distinctVerticesWithNormalsList.Add(triangle.Vertex3)
                    vertexWithNormalCount += 1
                End If

                ' Normals are deduplicated on their own, so many vertices can point to one stored
                ' normal.
                Dim vertex1Normal As VertexNormal3D = triangle.Vertex1.Normal

                ' Here we build up the distinct normals
                If Not distinctIndividalVertexNormals.ContainsKey(vertex1Normal) Then
                    distinctIndividalVertexNormals.Add(vertex1Normal, normalCount)
                    distinctVertexNormalList.Add(vertex1Normal)
                    normalCount += 1
                End If

                Dim vertex2Normal As VertexNormal3D = triangle.Vertex2.Normal

                ' Here we build up the distinct normals
                If Not distinctIndividalVertexNormals.ContainsKey(vertex2Normal) Then
                    distinctIndividalVertexNormals.Add(vertex2Normal, normalCount)
                    distinctVertexNormalList.Add(vertex2Normal)
                    normalCount += 1
                End If

                Dim vertex3Normal As VertexNormal3D = triangle.Vertex3.Normal

                ' Here we build up the distinct normals
                If Not distinctIndividalVertexNormals.ContainsKey(vertex3Normal) Then
                    distinctIndividalVertexNormals.Add(vertex3Normal, normalCount)
                    distinctVertexNormalList.Add(vertex3Normal)
                    normalCount += 1
                End If

            Next

            ' Write the Header including Vertex and Index Count (denoted by Vertex3)
            WriteHeader(_TriangleCount, distinctIndividualVerticesWithNormals.Count, distinctIndividalVertexNormals.Count)

            ' We just estimate that we'll need this amount, to speed up the Array building.
            SetVertexCapacity(distinctVerticesWithNormalsList.Count)
            ' Both capacities come from the distinct counts just computed, not from the triangle
            ' count.
            SetNormalCapacity(distinctVertexNormalList.Count)

            ' VB names are case-insensitive, so NormalCount here is the local normalCount, the
            ' distinct normal count. VertexCount has no local of that name and resolves to the
            ' inherited member.
            WriteSerializationInformation(VertexCount, NormalCount)

            ' Next write the Triangle References

            For Each triangle As Triangle3DWithNormals In triangles

                ' Each corner produces a vertex index in normalBuffer16zn and a normal index in
                ' uvBuffer16xy, so both streams hold three entries per triangle in the same order.
                BufferVertexIndex2(CType(normalBuffer16zn, ContiguousMemoryStream), vertexIndexSize, distinctIndividualVerticesWithNormals(triangle.Vertex1))
                BufferVertexIndex2(CType(normalBuffer16zn, ContiguousMemoryStream), vertexIndexSize, distinctIndividualVerticesWithNormals(triangle.Vertex2))
                BufferVertexIndex2(CType(normalBuffer16zn, ContiguousMemoryStream), vertexIndexSize, distinctIndividualVerticesWithNormals(triangle.Vertex3))

                Me.BufferVertexIndex2(CType(uvBuffer16xy, ContiguousMemoryStream), normalIndexSize, distinctIndividalVertexNormals(triangle.Vertex1.Normal))
                Me.BufferVertexIndex2(CType(uvBuffer16xy, ContiguousMemoryStream), normalIndexSize, distinctIndividalVertexNormals(triangle.Vertex2.Normal))
                Me.BufferVertexIndex2(CType(uvBuffer16xy, ContiguousMemoryStream), normalIndexSize, distinctIndividalVertexNormals(triangle.Vertex3.Normal))

            Next

            ' Next write the verticies

            For Each vertex As Vertex3DWithNormal In distinctVerticesWithNormalsList
                CType(geometryBuffer32, ContiguousMemoryStream).WriteDouble(vertex.X)
                CType(geometryBuffer32, ContiguousMemoryStream).WriteDouble(vertex.Y)
                CType(geometryBuffer32, ContiguousMemoryStream).WriteDouble(vertex.Z)
            Next

            ' Next write the normals

            For Each normal As VertexNormal3D In distinctVertexNormalList
                ' Every distinct normal still writes exactly three doubles, even with the
                ' fallback, so the stored normals stay aligned with the indices already buffered
                ' in uvBuffer16xy.
                If NormalCanBeEncoded(normal.Xn, normal.Yn, normal.Zn) Then
                    CType(verticesWithNormals, ContiguousMemoryStream).WriteDouble(normal.Xn)
                    CType(verticesWithNormals, ContiguousMemoryStream).WriteDouble(normal.Yn)
                    CType(verticesWithNormals, ContiguousMemoryStream).WriteDouble(normal.Zn)
                Else
                    'Assign a fixed value when the normal cannot be encoded.
                    CType(verticesWithNormals, ContiguousMemoryStream).WriteDouble(1.0)
                    CType(verticesWithNormals, ContiguousMemoryStream).WriteDouble(0.0)
                    CType(verticesWithNormals, ContiguousMemoryStream).WriteDouble(0.0)
                End If
            Next

            distinctIndividualVerticesWithNormals = Nothing
            distinctVerticesWithNormalsList = Nothing
            distinctIndividalVertexNormals = Nothing
            distinctVertexNormalList = Nothing

        End Sub

        ''' <summary>
        ''' vertexArray holds VertexCount x,y,z triples and triangleVertexIndexArray holds
        ''' TriangleCount triples of input vertex numbers. Neither array is read past those counts,
        ''' and shorter arrays throw IndexOutOfRangeException.
        ''' </summary>
        Friend Overrides Sub AppendTriangles(ByVal vertexArray() As Double, ByVal triangleVertexIndexArray() As Integer, ByVal VertexCount As Integer, ByVal TriangleCount As Integer)

            Dim triangleVertex As Vertex3D                                                   ' Our vertex that we will pack up
            Dim uniqueTriangleVerticies As Dictionary(Of Vertex3D, Integer)                  ' Our list of the unique verticies in our shape.
            Dim indexConversion As Dictionary(Of Integer, Integer)                           ' Conversion between Global vertex ID, ane the per shape vertex ID.
            Dim vertexList As List(Of Vertex3D)                                              ' A list of all unique verticies.
            Dim xVertex As Double, yVertex As Double, zVertex As Double                      ' Holders for retrieved vertex values.

            ReserveTriangles(TriangleCount)

            uniqueTriangleVerticies = New Dictionary(Of Vertex3D, Integer)
            indexConversion = New Dictionary(Of Integer, Integer)
            vertexList = New List(Of Vertex3D)
            Dim vertexIDCounter As Integer = 0

            ' Go through the vertex array.
            For vertexArrayIndex As Integer = 0 To (VertexCount * 3) - 1 Step 3

                ' Extract the x,y, and z values, form a vertex, and hash the vertex.

                xVertex = vertexArray(vertexArrayIndex)
                yVertex = vertexArray(vertexArrayIndex + 1)
                zVertex = vertexArray(vertexArrayIndex + 2)

                ' Example: if input vertex 3 repeats vertex 0, indexConversion ends as {0→0, 1→1,
                ' 2→2, 3→0} and only three vertices are kept.
                triangleVertex = New Vertex3D(xVertex, yVertex, zVertex)

                ' If it's in the dictionary, get it's ID, and put in the index conversion
                If uniqueTriangleVerticies.ContainsKey(triangleVertex) Then
                    ' Add ID to indexConversion
                    indexConversion.Add(vertexArrayIndex \ 3, uniqueTriangleVerticies.Item(triangleVertex))
                    ' Skipping the add keeps vertexIDCounter dense, so welded IDs run from 0 to
                    ' the distinct count minus one.
                    Continue For
                End If

                ' Add to the dictionary to prevent duplicate additions
                uniqueTriangleVerticies.Add(triangleVertex, vertexIDCounter)
                ' Add the ID to the index conversion
                indexConversion.Add(vertexArrayIndex \ 3, vertexIDCounter)
                ' Add to the unique vertex array.
                vertexList.Add(triangleVertex)
                ' Increment our index.
                vertexIDCounter += 1

            Next

            ' Write the Header including Vertex and Index Count (denoted by Vertex3)
            WriteHeader(TriangleCount, uniqueTriangleVerticies.Count, 0)

            ' Capacity comes from the welded count, not from the input VertexCount.
            SetVertexCapacity(vertexList.Count)

            ' Me. is needed because the VertexCount parameter hides the inherited member of the
            ' same name.
            WriteSerializationInformation(Me.VertexCount, 0)

            ' Add the indexes to the array.
            For triangleVertexArrayIndex As Integer = 0 To (TriangleCount * 3) - 1 Step 3

                ' Each input index is translated through indexConversion; with the example above,
                ' triangle (1,2,3) is buffered as 1,2,0. An index at or beyond VertexCount has no
                ' entry and throws KeyNotFoundException.
                BufferVertexIndex2(CType(normalBuffer16zn, ContiguousMemoryStream), vertexIndexSize, indexConversion(triangleVertexIndexArray(triangleVertexArrayIndex)))
                BufferVertexIndex2(CType(normalBuffer16zn, ContiguousMemoryStream), vertexIndexSize, indexConversion(triangleVertexIndexArray(triangleVertexArrayIndex + 1)))
                BufferVertexIndex2(CType(normalBuffer16zn, ContiguousMemoryStream), vertexIndexSize, indexConversion(triangleVertexIndexArray(triangleVertexArrayIndex + 2)))

            Next

            ' Add the verticies to the array
            For Each vertexEntry As Vertex3D In vertexList
                ' Only the welded vertices are written, in ID order, which matches the translated
                ' indices buffered above.
                CType(geometryBuffer32, ContiguousMemoryStream).WriteDouble(vertexEntry.X)
                CType(geometryBuffer32, ContiguousMemoryStream).WriteDouble(vertexEntry.Y)
                CType(geometryBuffer32, ContiguousMemoryStream).WriteDouble(vertexEntry.Z)
            Next

            ' Final cleanup
            uniqueTriangleVerticies = Nothing
            indexConversion = Nothing
            vertexList = Nothing

        End Sub

    End Class

End Namespace
