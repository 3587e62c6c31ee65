' Turns interleaved vertex arrays into deduplicated, indexed mesh output on the writer's streams.
' Each write method first maps every input vertex slot to the position of the first equal vertex
' in a pool of unique vertices. It then sets counts on the base builder, creates and initializes
' the streams from those counts, and writes the remapped triangle indices followed by the unique
' coordinates. The normals variant runs the same deduplication separately for normals. The mixed
' variant adds extra vertices to the same pool and also writes face index records, and the submesh
' entry points forward to the mixed methods with no extra vertices.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshExport
	Partial Friend NotInheritable Class MeshWriter
		Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

		''' <summary>
		''' Reads six doubles per input slot, position then normal, into two independent pools, so a
		''' slot can share its position with one slot and its normal with another.
		''' </summary>
		<MethodImpl(MethodImplOptions.NoInlining)> Friend Overrides Sub WriteIndexedTrianglesWithNormals(vertexData() As Double, indices() As Integer, vertexTotal As Integer, triangleTotal As Integer)
			Dim vertexIndex, normalIndex As Integer
			Dim vertex As Vertex3D
			Dim normal As VertexNormal3D
			Dim vertexMap As Dictionary(Of Vertex3D, Integer)
			Dim vertexIndexMap As Dictionary(Of Integer, Integer)
			Dim uniqueVertices As List(Of Vertex3D)
			Dim normalMap As Dictionary(Of VertexNormal3D, Integer)
			Dim normalIndexMap As Dictionary(Of Integer, Integer)
			Dim uniqueNormals As List(Of VertexNormal3D)
			Dim i As Integer
			Dim px, py, pz, nx, ny, nz As Double

			SetTriangleCount(triangleTotal)
			vertexMap = New Dictionary(Of Vertex3D, Integer)
			vertexIndexMap = New Dictionary(Of Integer, Integer)
			uniqueVertices = New List(Of Vertex3D)
			normalMap = New Dictionary(Of VertexNormal3D, Integer)
			normalIndexMap = New Dictionary(Of Integer, Integer)
			uniqueNormals = New List(Of VertexNormal3D)

			' For example, if slots 0 and 1 have equal positions and slot 2 differs,
			' vertexIndexMap becomes 0→0, 1→0, 2→1 and uniqueVertices holds two entries in
			' first-seen order; equality is whatever Vertex3D keys define.
			For i = 0 To (vertexTotal * 6) - 1 Step 6
				px = vertexData(i)
				py = vertexData(i + 1)
				pz = vertexData(i + 2)
				vertex = New Vertex3D(px, py, pz)
				If vertexMap.ContainsKey(vertex) Then
					vertexIndexMap.Add(i \ 6, vertexMap(vertex))
				Else
					vertexMap.Add(vertex, vertexIndex)
					vertexIndexMap.Add(i \ 6, vertexIndex)
					uniqueVertices.Add(vertex)
					vertexIndex += 1
				End If

				nx = vertexData(i + 3)
				ny = vertexData(i + 4)
				nz = vertexData(i + 5)
				normal = New VertexNormal3D(nx, ny, nz)
				If normalMap.ContainsKey(normal) Then
					normalIndexMap.Add(i \ 6, normalMap(normal))
				Else
					normalMap.Add(normal, normalIndex)
					normalIndexMap.Add(i \ 6, normalIndex)
					uniqueNormals.Add(normal)
					normalIndex += 1
				End If
			Next

			' Stream sizes come from the deduplicated pools. The counts are set before
			' InitializeStreams, which reads them back through GetVertexCount and
			' GetUniqueVertexCount.
			CreateIndexStreams(triangleTotal, CountVertexIndexMap(vertexMap), CountNormalVertexMap(normalMap))
			SetVertexCount(CountVertices(uniqueVertices))
			SetUniqueVertexCount(CountNormals(uniqueNormals))
			InitializeStreams(GetVertexCount(), GetUniqueVertexCount())

			' Each entry of indices is an input slot number translated through both maps, so each
			' stream gets three values per triangle in the same order; a slot missing from a map
			' makes the dictionary lookup throw KeyNotFoundException.
			For i = 0 To (triangleTotal * 3) - 1 Step 3
				WriteValue(indexStream, indexEncoding, vertexIndexMap(indices(i)))
				WriteValue(indexStream, indexEncoding, vertexIndexMap(indices(i + 1)))
				WriteValue(indexStream, indexEncoding, vertexIndexMap(indices(i + 2)))
				WriteValue(normalIndexStream, normalEncoding, normalIndexMap(indices(i)))
				WriteValue(normalIndexStream, normalEncoding, normalIndexMap(indices(i + 1)))
				WriteValue(normalIndexStream, normalEncoding, normalIndexMap(indices(i + 2)))
			Next

			' Coordinates are written in the order their indices were assigned, so index n in the
			' index stream refers to the nth triple here.
			For Each vertex In uniqueVertices
				WriteDouble2(vertexStream, vertex.X)
				WriteDouble2(vertexStream, vertex.Y)
				WriteDouble2(vertexStream, vertex.Z)
			Next

			For Each normal In uniqueNormals
				' A normal that fails IsValidNormal is written as (1, 0, 0), which keeps three
				' values per unique normal and leaves the normal indices aligned.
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

			vertexMap = Nothing
			vertexIndexMap = Nothing
			uniqueVertices = Nothing
			normalMap = Nothing
			normalIndexMap = Nothing
			uniqueNormals = Nothing
		End Sub

		''' <summary>
		''' Forwards with Nothing as extra vertex data and a zero extra count, so face records
		''' resolve through the main vertex map.
		''' </summary>
		<MethodImpl(MethodImplOptions.NoInlining)> Friend Overrides Sub WriteIndexedSubmesh(vertexData() As Double, indices() As Integer, faceIndices() As Integer, vertexTotal As Integer, triangleTotal As Integer, skippedTotal As Integer)
			WriteIndexedMixed(vertexData, indices, faceIndices, Nothing, vertexTotal, triangleTotal, skippedTotal, 0)
		End Sub

		''' <summary>
		''' Forwards to the normals-carrying variant the same way, with no extra vertex data and
		''' zero extra vertices.
		''' </summary>
		<MethodImpl(MethodImplOptions.NoInlining)> Friend Overrides Sub WriteIndexedSubmeshWithNormals(vertexData() As Double, indices() As Integer, faceIndices() As Integer, vertexTotal As Integer, triangleTotal As Integer, skippedTotal As Integer)
			WriteIndexedMixedWithNormals(vertexData, indices, faceIndices, Nothing, vertexTotal, triangleTotal, skippedTotal, 0)
		End Sub

		''' <summary>
		''' Positions here are three doubles per slot with no normals, which is why the
		''' normal-related counts passed below are zero.
		''' </summary>
		<MethodImpl(MethodImplOptions.NoInlining)> Friend Overrides Sub WriteIndexedMixed(vertexData() As Double, indices() As Integer, faceIndices() As Integer, extraVertexData() As Double, vertexTotal As Integer, triangleTotal As Integer, skippedTotal As Integer, extraVertexTotal As Integer)
			Dim vertexIndex As Integer
			Dim vertex As Vertex3D
			Dim vertexMap As Dictionary(Of Vertex3D, Integer)
			Dim vertexIndexMap, extraIndexMap As Dictionary(Of Integer, Integer)
			Dim uniqueVertices As List(Of Vertex3D)
			Dim i As Integer
			Dim px, py, pz As Double
			Dim faceIndex As Integer

			SetTriangleCount(triangleTotal)
			SetSkippedCount(skippedTotal)
			vertexMap = New Dictionary(Of Vertex3D, Integer)
			vertexIndexMap = New Dictionary(Of Integer, Integer)
			extraIndexMap = New Dictionary(Of Integer, Integer)
			uniqueVertices = New List(Of Vertex3D)

			For i = 0 To (vertexTotal * 3) - 1 Step 3
				px = vertexData(i)
				py = vertexData(i + 1)
				pz = vertexData(i + 2)
				vertex = New Vertex3D(px, py, pz)
				If vertexMap.ContainsKey(vertex) Then
					vertexIndexMap.Add(i \ 3, vertexMap(vertex))
				Else
					vertexMap.Add(vertex, vertexIndex)
					vertexIndexMap.Add(i \ 3, vertexIndex)
					uniqueVertices.Add(vertex)
					vertexIndex += 1
				End If
			Next

			' Extra vertices join the same pool and continue the running vertexIndex, so a point
			' already present reuses its index; their own slot numbers, starting again at zero, go
			' into extraIndexMap.
			If extraVertexTotal > 0 Then
				For i = 0 To (extraVertexTotal * 3) - 1 Step 3
					px = extraVertexData(i)
					py = extraVertexData(i + 1)
					pz = extraVertexData(i + 2)
					vertex = New Vertex3D(px, py, pz)
					If vertexMap.ContainsKey(vertex) Then
						extraIndexMap.Add(i \ 3, vertexMap(vertex))
					Else
						vertexMap.Add(vertex, vertexIndex)
						extraIndexMap.Add(i \ 3, vertexIndex)
						uniqueVertices.Add(vertex)
						vertexIndex += 1
					End If
				Next
			End If

			CreateIndexStreams(triangleTotal, CountVertices(uniqueVertices), 0)
			SetVertexCount(CountVertices(uniqueVertices))
			SetUniqueVertexCount(0)
			' The face stream is sized from the skipped count, which was set from skippedTotal at
			' the start.
			CreateFaceStreams(GetSkippedCount(), CountVertices(uniqueVertices), 0)
			InitializeStreams(GetVertexCount(), GetUniqueVertexCount())

			For i = 0 To (triangleTotal * 3) - 1 Step 3
				WriteValue(indexStream, indexEncoding, vertexIndexMap(indices(i)))
				WriteValue(indexStream, indexEncoding, vertexIndexMap(indices(i + 1)))
				WriteValue(indexStream, indexEncoding, vertexIndexMap(indices(i + 2)))
			Next

			For Each vertex In uniqueVertices
				WriteDouble2(vertexStream, vertex.X)
				WriteDouble2(vertexStream, vertex.Y)
				WriteDouble2(vertexStream, vertex.Z)
			Next

			' A non-negative face entry is a slot number, remapped through extraIndexMap when
			' extra vertices were given and through vertexIndexMap otherwise; a negative entry is
			' written unchanged. For example, with no extras, faceIndices of -1 and 2 write -1 and
			' then vertexIndexMap(2).
			For i = 0 To GetSkippedCount() - 1
				faceIndex = faceIndices(i)
				If faceIndex >= 0 Then
					If extraVertexTotal <> 0 Then
						WriteValue(faceIndexStream, faceEncoding, extraIndexMap(faceIndices(i)))
					Else
						WriteValue(faceIndexStream, faceEncoding, vertexIndexMap(faceIndices(i)))
					End If
				Else
					WriteValue(faceIndexStream, faceEncoding, faceIndex)
				End If
			Next

			vertexMap = Nothing
			vertexIndexMap = Nothing
			uniqueVertices = Nothing
		End Sub
	End Class
End Namespace
