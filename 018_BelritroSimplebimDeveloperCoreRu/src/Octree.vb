' Builds a spatial index of model rows. Each constructor creates a root OctreeNode, either over a
' given box or over the padded bounds of the model's geometry rows, and then inserts one box per
' 3D or 2D actor of each row. Inserts, removals, queries and clearing all go through that root
' node. An optional table selection limits both the computed bounds and the rows inserted, and an
' optional offset grows every inserted box.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

<Serializable>
Public Class Octree
	Protected Friend top As OctreeNode

	Public Sub New(AABB As AxisAlignedBoundingBox, maxItems As Integer, model As Model)
		top = New OctreeNode(AABB, maxItems, -1)
		AddModel(model, Nothing)
	End Sub


	Public Sub New(AABB As AxisAlignedBoundingBox, maxItems As Integer, minSize As Single, model As Model)
		top = New OctreeNode(AABB, maxItems, minSize)
		AddModel(model, Nothing)
	End Sub

	Public Sub New(maxItems As Integer, model As Model)
		' The bounds must be computed before the root node is built, because the root is created
		' with that box.
		Dim modelAABB = GetModelAABB(model, Nothing)
		top = New OctreeNode(modelAABB, maxItems, -1)
		AddModel(model, Nothing)
	End Sub

	Public Sub New(maxItems As Integer, minSize As Single, model As Model)
		Dim modelAABB = GetModelAABB(model, Nothing)
		top = New OctreeNode(modelAABB, maxItems, minSize)
		AddModel(model, Nothing)
	End Sub

	Enum ScopeEnum
		Included
		Selected
		All
	End Enum

	Public Sub New(maxItems As Integer, model As Model, selectionList As List(Of Table))
		Dim modelAABB = GetModelAABB(model, selectionList)
		top = New OctreeNode(modelAABB, maxItems, -1)
		AddModel(model, selectionList)
	End Sub

	''' <summary>
	''' The offset widens only the inserted actor boxes; the root box still gets GetModelAABB's
	''' fixed padding of one unit.
	''' </summary>
	Public Sub New(maxItems As Integer, model As Model, selectionList As List(Of Table), offset As Double)
		Dim modelAABB = GetModelAABB(model, selectionList)
		top = New OctreeNode(modelAABB, maxItems, -1)
		AddModel(model, selectionList, offset)
	End Sub

	Private Sub AddModel(model As Model, selectionList As List(Of Table))
		AddModel(model, selectionList, 0)
	End Sub

	Private Sub AddModel(model As Model, selectionList As List(Of Table), offset As Double)
		' A Nothing or empty selection list means every table of the model is indexed.
		Dim selectionMode = False
		If selectionList IsNot Nothing AndAlso selectionList.Count > 0 Then
			selectionMode = True
		End If

		For Each t In model.Tables
			If (Not selectionMode OrElse selectionList.Contains(t)) Then
				If t.HasReferenceGeometry Then
					For Each r In t.Rows
						' The 3D check comes first, so a row that has both kinds of geometry
						' contributes only its 3D actors.
						If r.HasReferenceGeometry3D Then
							Dim actors As List(Of Actor3D) = Nothing
							If ActorHelper.TryGetActors(r, model, actors) Then
								For Each a In actors
									Dim aabb = a.AABBTransformed
									' Each side moves outward by the offset; for example, with
									' offset 0.5 an X range of 2 to 4 becomes 1.5 to 4.5, and
									' likewise for Y and Z.
									aabb = New AxisAlignedBoundingBox(aabb.XMin - offset, aabb.YMin - offset, aabb.ZMin - offset, aabb.XMax + offset, aabb.YMax + offset, aabb.ZMax + offset)
									' A row with several actors is added once per actor box, and
									' the Boolean result of AddNode is not checked.
									AddNode(aabb, r)
								Next
							End If
						ElseIf r.HasReferenceGeometry2D Then
							Dim actors As List(Of Actor2D) = Nothing
							If ActorHelper.TryGetActors(r, model, actors) Then
								For Each a In actors
									Dim aabb = a.AABBTransformed
									aabb = New AxisAlignedBoundingBox(aabb.XMin - offset, aabb.YMin - offset, aabb.ZMin - offset, aabb.XMax + offset, aabb.YMax + offset, aabb.ZMax + offset)
									AddNode(aabb, r)
								Next
							End If
						End If
					Next
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Collects the rows that have reference geometry, from the selected tables or else from all
	''' model tables, lets ActorHelper compute their combined box, and then pads each side by one
	''' unit; for example, an X range of 0 to 10 becomes -1 to 11.
	''' </summary>
	Private Function GetModelAABB(model As Model, selectionList As List(Of Table)) As AxisAlignedBoundingBox
		Dim rowC = New RowCollection
		If selectionList IsNot Nothing AndAlso selectionList.Count > 0 Then
			For Each t In selectionList
				If t.HasReferenceGeometry Then
					For Each r In t.Rows
						If r.HasReferenceGeometry AndAlso r.HasReferenceGeometry Then
							rowC.Add(r)
						End If
					Next
				End If
			Next
		Else
			For Each t In model.Tables
				If t.HasReferenceGeometry Then
					For Each r In t.Rows
						If r.HasReferenceGeometry AndAlso r.HasReferenceGeometry Then
							rowC.Add(r)
						End If
					Next
				End If
			Next
		End If

		Dim modelAABB = ActorHelper.GetModelAABB(rowC)

		Return New AxisAlignedBoundingBox(modelAABB.XMin - 1, modelAABB.YMin - 1, modelAABB.ZMin - 1, modelAABB.XMax + 1, modelAABB.YMax + 1, modelAABB.ZMax + 1)
	End Function


	Private Function HasReferenceGeometry(r As Row) As Boolean
		Dim parentList As ReferenceValueList = Nothing
		If r.Helper.TryGetReferenceValueList(ColumnNames.ParentRowIdList, parentList) AndAlso parentList.Count > 0 Then
			If Not HasPointGeometry(r) Then
				Return True
			Else
				Return False
			End If
		End If

		Return False

	End Function

	Private Function HasPointGeometry(r As Row) As Boolean

		Return r.HasReferenceGeometry

	End Function

	Public Function AddNode(AABB As AxisAlignedBoundingBox, obj As Row) As Boolean
		Return top.AddNode(AABB, obj)
	End Function

	Public Function RemoveNode(AABB As AxisAlignedBoundingBox, obj As Row) As Object
		Return top.RemoveNode(AABB, obj)
	End Function

	''' <summary>
	''' Returns only leaf nodes, meaning those without a branch array, in depth-first order of each
	''' branch array.
	''' </summary>
	Public Function GetChildren() As List(Of OctreeNode)
		Dim list As New List(Of OctreeNode)
		GetNodes(top, list)
		Return list
	End Function

	Private Sub GetNodes(node As OctreeNode, ByRef list As List(Of OctreeNode))
		If node.branch IsNot Nothing Then
			Dim length As Integer = node.branch.Length - 1
			For i = 0 To length
				GetNodes(node.branch(i), list)
			Next
		Else
			list.Add(node)
		End If
	End Sub

	Public Function GetRows(AABB As AxisAlignedBoundingBox) As RowCollection
		Return top.GetRows(AABB)
	End Function

	Public Function GetNode(AABB As AxisAlignedBoundingBox) As ArrayList
		Return top.GetNode(AABB)
	End Function

	''' <summary>
	''' The extra nodes argument lets results accumulate across calls; when it is Nothing, a
	''' synchronized ArrayList with initial capacity 10 is created.
	''' </summary>
	Public Function GetNode(AABB As AxisAlignedBoundingBox, nodes As ArrayList) As ArrayList
		If nodes Is Nothing Then
			nodes = ArrayList.Synchronized(New ArrayList(10))
		End If

		' When XMin exceeds XMax or is within 0.000001 of it, a first query runs with X from 0 to
		' XMax, and the original box is then queried into that result; for example, XMin 5 and
		' XMax 3 first queries X 0 to 3.
		If AABB.XMin > AABB.XMax OrElse System.Math.Abs(AABB.XMin - AABB.XMax) < 0.000001 Then
			Dim AABB2 As New AxisAlignedBoundingBox(0, AABB.YMin, AABB.ZMin, AABB.XMax, AABB.YMax, AABB.ZMax)
			Return top.GetNode(AABB, top.GetNode(AABB2, nodes))
		End If

		Return top.GetNode(AABB, nodes)
	End Function

	''' <summary>
	''' Clearing is delegated to the root node, which keeps its bounds.
	''' </summary>
	Public Sub Clear()
		top.Clear()
	End Sub
End Class
