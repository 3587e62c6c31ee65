' Holds one triangle mesh in memory, either as plain triangles or as triangles with per-vertex
' normals, never both at once. Every write method clears the other store before filling its own,
' so the last fill decides which form is held and what HasNormals reports. Flat fills copy an
' enumerable, while indexed fills rebuild each vertex from a shared coordinate array through an
' index array. After each fill the triangle and vertex counts are pushed to the base builder. Read
' methods hand back the stored collection, converting to plain triangles on request.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Namespace Global.TriangleSources
Friend NotInheritable Class TriangleListMeshStore
	Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

	Friend Sub New()
	End Sub

#Region "Public Methods"

	''' <summary>
	''' True only when the most recent fill was WriteTrianglesWithNormals or
	''' WriteIndexedTrianglesWithNormals, because every plain fill and Close set this field to
	''' Nothing.
	''' </summary>
	Friend Overrides Function HasNormals() As Boolean
		Return (Me.storedNormalTriangles IsNot Nothing)
	End Function

#End Region ' Public Methods

#Region "Internal Methods"

	''' <summary>
	''' Builds a new collection on every call, so nothing from an earlier fill survives. An empty
	''' enumerable leaves an empty collection and counts of zero.
	''' </summary>
	Friend Overrides Sub WriteTriangles(ByVal triangles As IEnumerable(Of Triangle3D), ByVal reserved As Integer)
		'delete with list
		Me.storedNormalTriangles = Nothing
		'New Triangle3DCollection
		Me.storedTriangles = New Triangle3DCollection

		Dim l_triangle As Triangle3D
		For Each l_triangle In triangles
			CType(Me.storedTriangles, Triangle3DCollection).Add(l_triangle)
		Next

		CType(Me.storedTriangles, Triangle3DCollection).TrimExcess()
		' The count is read back from the collection after all adds, so it matches exactly what
		' was stored.
		Me.SetTriangleCount(CType(Me.storedTriangles, Triangle3DCollection).Count)
		' Three vertices per triangle, so an GetTriangleCount of 10 passes 30.
		Me.SetVertexCount(Me.GetTriangleCount * 3)
	End Sub

	''' <summary>
	''' Mirrors WriteTriangles but fills the normal-carrying store and clears the plain one.
	''' </summary>
	Friend Overrides Sub WriteTrianglesWithNormals(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal reserved As Integer)
		'delete with list
		Me.storedTriangles = Nothing
		'new Triangle3DWithNormalsCollection
		Me.storedNormalTriangles = New Triangle3DWithNormalsCollection

		Dim l_triangle As Triangle3DWithNormals
		For Each l_triangle In triangles
			CType(Me.storedNormalTriangles, Triangle3DWithNormalsCollection).Add(l_triangle)
		Next

		CType(Me.storedNormalTriangles, Triangle3DWithNormalsCollection).TrimExcess()
		Me.SetTriangleCount(CType(Me.storedNormalTriangles, Triangle3DWithNormalsCollection).Count)
		Me.SetVertexCount(Me.GetTriangleCount * 3)
		' Only the normal-carrying fills also pass this value to SetUniqueVertexCount.
		Me.SetUniqueVertexCount(Me.GetTriangleCount * 3)
	End Sub

	Friend Overrides Sub WriteIndexedTriangles(ByVal coordinates As Double(), ByVal indices As Integer(), ByVal reserved As Integer, ByVal triangleCount As Integer)
		'delete with collection
		Me.storedNormalTriangles = Nothing
		' The capacity is preset to triangleCount, since exactly that many triangles are added
		' below.
		Me.storedTriangles = New Triangle3DCollection(triangleCount)
		Dim myVertex1, myVertex2, myVertex3 As Vertex3D
		Dim myTriangle As Triangle3D

		' Each triangle uses three consecutive indices, so the loop visits 0, 3, 6 and so on. With
		' triangleCount 2 the end is 5 and myIndex takes 0 and 3. With triangleCount 0 the end is
		' -1 and nothing is added. Indices beyond triangleCount * 3 are not read.
		Dim myIndexEnd As Integer = (triangleCount * 3) - 1
		Dim myIndex As Integer
		For myIndex = 0 To myIndexEnd Step 3
			' Each index selects three consecutive values starting at index * 3. An index of 2
			' reads coordinates 6, 7 and 8.
			myVertex1 = New Vertex3D(coordinates(indices(myIndex) * 3), coordinates(indices(myIndex) * 3 + 1), coordinates(indices(myIndex) * 3 + 2))
			myVertex2 = New Vertex3D(coordinates(indices(myIndex + 1) * 3), coordinates(indices(myIndex + 1) * 3 + 1), coordinates(indices(myIndex + 1) * 3 + 2))
			myVertex3 = New Vertex3D(coordinates(indices(myIndex + 2) * 3), coordinates(indices(myIndex + 2) * 3 + 1), coordinates(indices(myIndex + 2) * 3 + 2))
			myTriangle = New Triangle3D(myVertex1, myVertex2, myVertex3)
			CType(Me.storedTriangles, Triangle3DCollection).Add(myTriangle)
		Next

		CType(Me.storedTriangles, Triangle3DCollection).TrimExcess()
		Me.SetTriangleCount(CType(Me.storedTriangles, Triangle3DCollection).Count)
		Me.SetVertexCount(Me.GetTriangleCount * 3)
	End Sub

	Friend Overrides Sub WriteIndexedTrianglesWithNormals(ByVal coordinates As Double(), ByVal indices As Integer(), ByVal reserved As Integer, ByVal triangleCount As Integer)
		'delete with collection
		Me.storedTriangles = Nothing
		' Same walk as WriteIndexedTriangles, but each vertex spans six values instead of three.
		Me.storedNormalTriangles = New Triangle3DWithNormalsCollection(triangleCount)
		Dim myVertex1, myVertex2, myVertex3 As Vertex3DWithNormal
		Dim myTriangle As Triangle3DWithNormals

		Dim myIndexEnd As Integer = (triangleCount * 3) - 1
		Dim myIndex As Integer
		For myIndex = 0 To myIndexEnd Step 3
			' An index of 2 reads coordinates 12 through 17, passed to the constructor in that
			' order.
			myVertex1 = New Vertex3DWithNormal(coordinates(indices(myIndex) * 6), coordinates(indices(myIndex) * 6 + 1), coordinates(indices(myIndex) * 6 + 2), coordinates(indices(myIndex) * 6 + 3), coordinates(indices(myIndex) * 6 + 4), coordinates(indices(myIndex) * 6 + 5))
			myVertex2 = New Vertex3DWithNormal(coordinates(indices(myIndex + 1) * 6), coordinates(indices(myIndex + 1) * 6 + 1), coordinates(indices(myIndex + 1) * 6 + 2), coordinates(indices(myIndex + 1) * 6 + 3), coordinates(indices(myIndex + 1) * 6 + 4), coordinates(indices(myIndex + 1) * 6 + 5))
			myVertex3 = New Vertex3DWithNormal(coordinates(indices(myIndex + 2) * 6), coordinates(indices(myIndex + 2) * 6 + 1), coordinates(indices(myIndex + 2) * 6 + 2), coordinates(indices(myIndex + 2) * 6 + 3), coordinates(indices(myIndex + 2) * 6 + 4), coordinates(indices(myIndex + 2) * 6 + 5))
			myTriangle = New Triangle3DWithNormals(myVertex1, myVertex2, myVertex3)
			CType(Me.storedNormalTriangles, Triangle3DWithNormalsCollection).Add(myTriangle)
		Next

		CType(Me.storedNormalTriangles, Triangle3DWithNormalsCollection).TrimExcess()
		Me.SetTriangleCount(CType(Me.storedNormalTriangles, Triangle3DWithNormalsCollection).Count)
		Me.SetVertexCount(Me.GetTriangleCount * 3)
		Me.SetUniqueVertexCount(Me.GetTriangleCount * 3)
	End Sub

	''' <summary>
	''' This store accepts only whole triangle lists. Every submesh and mixed write throws
	''' InvalidOperationException with the message text from the String98 resource.
	''' </summary>
	Friend Overrides Sub WriteIndexedSubmesh(ByVal coordinates As Double(), ByVal indices As Integer(), ByVal mapping As Integer(), ByVal offset As Integer, ByVal length As Integer, ByVal polygonCount As Integer)
		Throw New InvalidOperationException(My.Resources.ResourceManager.GetString("String98"))
	End Sub

	Friend Overrides Sub WriteIndexedSubmeshWithNormals(ByVal coordinates As Double(), ByVal indices As Integer(), ByVal mapping As Integer(), ByVal offset As Integer, ByVal length As Integer, ByVal polygonCount As Integer)
		Throw New InvalidOperationException(My.Resources.ResourceManager.GetString("String98"))
	End Sub

	Friend Overrides Sub WriteIndexedMixed(ByVal coordinates As Double(), ByVal indices As Integer(), ByVal mapping As Integer(), ByVal normals As Double(), ByVal offset As Integer, ByVal length As Integer, ByVal normalOffset As Integer, ByVal normalLength As Integer)
		Throw New InvalidOperationException(My.Resources.ResourceManager.GetString("String98"))
	End Sub

	Friend Overrides Sub WriteIndexedMixedWithNormals(ByVal coordinates As Double(), ByVal indices As Integer(), ByVal mapping As Integer(), ByVal normals As Double(), ByVal offset As Integer, ByVal length As Integer, ByVal normalOffset As Integer, ByVal normalLength As Integer)
		Throw New InvalidOperationException(My.Resources.ResourceManager.GetString("String98"))
	End Sub

	''' <summary>
	''' When normals are stored, a fresh collection is built on every call. Changes to that result
	''' do not reach the stored mesh. Otherwise the stored plain collection itself is returned.
	''' </summary>
	Friend Overrides Function ReadTriangles() As Triangle3DCollection
		If Me.storedTriangles Is Nothing Then
			'converting new Triangle3DWithNormals to Triangle3D
			'by clearing all normal data
			Dim myTriangleList As New Triangle3DCollection(CType(Me.storedNormalTriangles, Triangle3DWithNormalsCollection).Count)
			Dim l_triangle As Triangle3DWithNormals
			' One converted triangle is added per stored triangle, so the result's count equals
			' the stored count.
			For Each l_triangle In CType(Me.storedNormalTriangles, Triangle3DWithNormalsCollection)
				myTriangleList.Add(l_triangle.AJDOUVaY9v())
			Next
			Return myTriangleList
		Else
			Return CType(Me.storedTriangles, Triangle3DCollection)
		End If
	End Function

	''' <summary>
	''' Returns Nothing after a plain fill, because plain fills set the normal store to Nothing.
	''' </summary>
	Friend Overrides Function ReadTrianglesWithNormals() As Triangle3DWithNormalsCollection
		Return CType(Me.storedNormalTriangles, Triangle3DWithNormalsCollection)
	End Function

	Friend Overrides Sub Close()
		' Afterwards HasNormals returns False and ReadTriangles throws until the mesh is filled
		' again.
		Me.storedTriangles = Nothing
		' Both stores are cleared, but the counts last passed to the base builder are left as they
		' were.
		Me.storedNormalTriangles = Nothing
	End Sub

#End Region ' Internal Methods

End Class
End Namespace
