' Builds a spatial index over the reference-geometry actors of a model view, so rows can be found
' by bounding-box overlap. Each constructor resolves two row classifications and computes the root
' box from the actors chosen by scope, table selection and selected rows. It then creates the root
' OctreeNode and walks the same choice of rows, inserting one entry per actor and optionally
' growing each box by an offset. The Included scope picks rows through GetInScopeTableRows, which
' reads the classifications, so SetClassifications must run before FindBounds and Create. Queries,
' removal and clearing all delegate to the root node.
#Region "Imports"

Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core

#End Region 'Imports

Namespace simplebim.Developer.Core.Modules.IFC4Layers.OctreeSearch
#Region "Octree class"

    ''' <summary>
    ''' An Octree is a class describing a collection of OctreeNodes
    ''' </summary>
	<Serializable()>
    Public Class Octree
        ''' <summary>
        ''' Root of the tree. Every constructor creates it once the bounds are known and before any
        ''' row is added, and every public query starts from it.
        ''' </summary>
        Protected Friend top As OctreeNode
		''' <summary>
		''' Classification tried first when picking Included rows; set by SetClassifications.
		''' </summary>
		Private _classIfc As DataCube.Identification.SemanticClassification
		''' <summary>
		''' Fallback classification, used only for a table that has no in-scope rows under
		''' _classIfc.
		''' </summary>
		Private _classRef As DataCube.Identification.SemanticClassification

		''' <summary>
		''' Indexes the whole scope with no table filter, and is the only constructor that passes a
		''' caller-chosen minimum node size; the others pass -1. With the Selected scope no rows are
		''' supplied, so the tree stays empty and the root box is the default box around the origin.
		''' </summary>
		Public Sub New(ByVal maxItems As Integer, ByVal minSize As Single, ByVal scope As ScopeEnum, ByVal modelview As Belritro.simplebim.Developer.Core.DataCube.DataModelView.ModelView)
			Me.SetClassifications(modelview)
			Dim bounds As AxisAlignedBoundingBox = FindBounds(modelview, scope, Nothing, Nothing)
			'boundaries slightly bigger than actual bounds to avoid rounding errors
			top = New OctreeNode(bounds, maxItems, minSize)
			Me.Create(modelview, scope, Nothing)
		End Sub

		''' <summary>
		''' Limits both the bounds and the inserted rows to the tables in selectionList; a null or
		''' empty list means no table filter. No offset is applied.
		''' </summary>
		Public Sub New(ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As Belritro.simplebim.Developer.Core.DataCube.DataModelView.ModelView, ByVal selectionList As List(Of Belritro.simplebim.Developer.Core.DataCube.DataModelView.TableView))
			'create new empty octree node
			Me.SetClassifications(modelview)
			Dim bounds As AxisAlignedBoundingBox = FindBounds(modelview, scope, selectionList, Nothing)
			'boundaries slightly bigger than actual bounds to avoid rounding errors

			top = New OctreeNode(bounds, maxItems, -1.0F)
			Me.Create(modelview, scope, selectionList)

		End Sub

		''' <summary>
		''' Same as the table-filtered constructor, but each actor box is grown by offset on every
		''' side when it is inserted. The root bounds are still computed from the boxes without the
		''' offset.
		''' </summary>
		Public Sub New(ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As Belritro.simplebim.Developer.Core.DataCube.DataModelView.ModelView, ByVal selectionList As List(Of Belritro.simplebim.Developer.Core.DataCube.DataModelView.TableView), ByVal offset As Double)
			'create new empty octree node
			Me.SetClassifications(modelview)
			Dim bounds As AxisAlignedBoundingBox = FindBounds(modelview, scope, selectionList, Nothing)
			'boundaries slightly bigger than actual bounds to avoid rounding errors

			top = New OctreeNode(bounds, maxItems, -1.0F)
			Me.Create(modelview, scope, selectionList, offset)

		End Sub

		'new constructor that adds rows in a particular order
		Public Sub New(ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As Belritro.simplebim.Developer.Core.DataCube.DataModelView.ModelView, ByVal selectionList As List(Of Belritro.simplebim.Developer.Core.DataCube.DataModelView.TableView), ByVal offset As Double, ByVal selectedObjects As DataModelView.RowViewCollection)
			'create new empty octree node
			Me.SetClassifications(modelview)
			' selectedObjects is read only when scope is Selected; its rows are then measured and
			' inserted in the order the collection yields them.
			Dim bounds As AxisAlignedBoundingBox = FindBounds(modelview, scope, selectionList, selectedObjects)
			'boundaries slightly bigger than actual bounds to avoid rounding errors

			top = New OctreeNode(bounds, maxItems, -1.0F)
			Me.Create(modelview, scope, selectionList, offset, selectedObjects)

		End Sub

		''' <summary>
		''' Resolves both classification identities against the view's model; GetInScopeTableRows
		''' depends on them, so every constructor calls this first.
		''' </summary>
		Private Sub SetClassifications(ByVal o As ModelView)
			Me._classIfc = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity(SimpleBIM.Domain.Classification.Callout(54420), o.Model)
			Me._classRef = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity(SimpleBIM.Domain.Classification.Callout(54444), o.Model)
		End Sub

		''' <summary>
		''' The overloads default the offset to 0 and the selected rows to Nothing, so all
		''' construction ends in the five-argument Create.
		''' </summary>
		Private Sub Create(ByVal modelview As Belritro.simplebim.Developer.Core.DataCube.DataModelView.ModelView, ByVal scope As ScopeEnum, ByVal selectionList As List(Of Belritro.simplebim.Developer.Core.DataCube.DataModelView.TableView))
			Me.Create(o:=modelview, x:=scope, selectionList:=selectionList, y:=0)
		End Sub

		Private Sub Create(ByVal o As ModelView, ByVal x As ScopeEnum, ByVal selectionList As List(Of TableView), ByVal y As Double)
			Me.Create(o, x, selectionList, y, Nothing)
		End Sub

		''' <summary>
		''' Inserts every actor of every chosen row into the tree. x is the scope, selectionList an
		''' optional table filter, y the amount added to each side of each actor box, and z the rows
		''' for the Selected scope. A row with several actors gets one entry per actor, each with
		''' its own box. The result of AddNode is not used.
		''' </summary>
		Private Sub Create(ByVal o As ModelView, ByVal x As ScopeEnum, ByVal selectionList As List(Of TableView), ByVal y As Double, ByVal z As RowViewCollection)
			Dim actList As List(Of Actor3D) = Nothing
			Dim useSelection As Boolean = False
			If selectionList IsNot Nothing AndAlso selectionList.Count > 0 Then
				useSelection = True
			End If
			' With the Selected scope, rows come only from z, filtered by table when a selection
			' list is given; a null z yields no rows.
			If x = ScopeEnum.Selected Then
				' Selected scope without selected objects adds nothing.
				For Each r As DataModelView.RowView In If(z, New RowViewCollection())
					Dim table As DataModelView.TableView = r.Table
					If useSelection AndAlso Not (selectionList.Contains(table)) Then Continue For
					If r.HasReferenceGeometry Then
						' actList is reused across rows. GetActors overwrites it only when it
						' returns True, so a stale list from an earlier row is never iterated.
						If GetActors(r.ModelRow, o.Model, actList) Then
							For Each actor As Actor3D In actList
								Dim boundingbox As AxisAlignedBoundingBox = actor.AABBTransformed
								' modification for high performance to increase bounds with offset
								boundingbox = New AxisAlignedBoundingBox(boundingbox.XMin - y, boundingbox.YMin - y, boundingbox.ZMin - y, boundingbox.XMax + y, boundingbox.YMax + y, boundingbox.ZMax + y)
								' Offset example: with y = 0.5, a box spanning X 2 to 4 is
								' inserted as X 1.5 to 4.5, and Y and Z grow the same way.
								If Me.AddNode(boundingbox, r) Then
								End If
							Next
						End If
					End If
				Next
			Else
				' The other scopes walk the view's in-scope tables and skip any table without
				' reference geometry before looking at its rows.
				For Each t As DataModelView.TableView In o.InScopeTables
					If useSelection AndAlso Not (selectionList.Contains(t)) Then Continue For
					If t.ModelTable.HasReferenceGeometry Then
						Dim list2 As RowViewCollection = Nothing
						'check the collection being used
						Select Case x
							Case ScopeEnum.Included
								' Included takes only rows carrying one of the two
								' classifications, minus source rows.
								list2 = Me.GetInScopeTableRows(t)

							Case ScopeEnum.Selected
								'only use the selected region here
								If z Is Nothing Then Exit Sub
								list2 = z

							Case Else
								' All takes every in-scope row of the table, with no
								' classification filter.
								list2 = New DataModelView.RowViewCollection(t.InScopeRows)
						End Select

						'change the variable used so that selected objects can be added in a particular order
						For Each r As DataModelView.RowView In list2
							If GetActors(r.ModelRow, o.Model, actList) Then
								For Each actor As Actor3D In actList
									Dim boundingbox As AxisAlignedBoundingBox = actor.AABBTransformed
									' modification for high performance to increase bounds with offset
									boundingbox = New AxisAlignedBoundingBox(boundingbox.XMin - y, boundingbox.YMin - y, boundingbox.ZMin - y, boundingbox.XMax + y, boundingbox.YMax + y, boundingbox.ZMax + y)
									If Me.AddNode(boundingbox, r) Then
									End If
								Next
							End If
						Next
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Computes the root box as the union of the transformed boxes of the chosen actors,
		''' widened by 1 unit on each side. Actor choice mirrors Create: Included uses
		''' GetInScopeTableRows, Selected uses the row collection y, and All uses every in-scope row
		''' or actor. Actor keys are de-duplicated before measuring, and Create's offset is not
		''' applied here.
		''' </summary>
		Private Function FindBounds(ByVal o As ModelView, ByVal x As ScopeEnum, ByVal selectionList As List(Of TableView), ByVal y As RowViewCollection) As AxisAlignedBoundingBox
			'adaptation to add selected objects first.
			Dim minX As Double
			Dim minY As Double
			Dim minZ As Double
			Dim maxX As Double
			Dim maxY As Double
			Dim maxZ As Double

			'adaptation to get actors. Not very efficient
			Dim actors As New ActorKeyCollection
			'check for a selectionlist first and use these objects before anything else
			If selectionList IsNot Nothing AndAlso selectionList.Count > 0 Then

				Select Case x
					Case ScopeEnum.Included
						'only make the collection in the selection list.
						For Each table As TableView In selectionList
							If table.ModelTable.HasReferenceGeometry Then
								Dim rowviews As RowViewCollection = Me.GetInScopeTableRows(table)
								For Each r As DataModelView.RowView In rowviews
									Dim actList As List(Of Actor3D) = Nothing
									If GetActors(r.ModelRow, o.Model, actList) Then
										For Each actor As Actor3D In actList
											If Not (actors.Contains(actor.Key)) Then
												actors.Add(actor.Key)
											End If
										Next
									End If
								Next
							End If
						Next

					Case ScopeEnum.Selected
						For Each r As DataModelView.RowView In If(y, New RowViewCollection())
							Dim table As DataModelView.TableView = r.Table
							' With a table list, a selected row counts only when its table is in
							' that list.
							If selectionList.Contains(table) AndAlso r.HasReferenceGeometry Then
								Dim actList As List(Of Actor3D) = Nothing
								If GetActors(r.ModelRow, o.Model, actList) Then
									For Each actor As Actor3D In actList
										If Not (actors.Contains(actor.Key)) Then
											actors.Add(actor.Key)
										End If
									Next
								End If
							End If
						Next

					Case Else
						For Each table As DataModelView.TableView In selectionList
							If table.ModelTable.HasReferenceGeometry Then
								Dim rowviews As New DataModelView.RowViewCollection(table.InScopeRows)
								For Each r As DataModelView.RowView In rowviews
									Dim actList As List(Of Actor3D) = Nothing
									If GetActors(r.ModelRow, o.Model, actList) Then
										For Each actor As Actor3D In actList
											If Not (actors.Contains(actor.Key)) Then
												actors.Add(actor.Key)
											End If
										Next
									End If
								Next
							End If
						Next
				End Select
			Else
				'note that this collects ALL the actors according to scope for the model
				Select Case x
					Case ScopeEnum.Included
						actors = New Query.ActorKeyCollection
						For Each tv As DataModelView.TableView In o.InScopeTables
							If tv.ModelTable.HasReferenceGeometry Then
								Dim rowviews As RowViewCollection = Me.GetInScopeTableRows(tv)
								For Each rowView As RowView In rowviews
									Dim actList As List(Of Actor3D) = Nothing
									If GetActors(rowView.ModelRow, o.Model, actList) Then
										For Each actor As Actor3D In actList
											If Not (actors.Contains(actor.Key)) Then
												actors.Add(actor.Key)
											End If
										Next
									End If
								Next
							End If
						Next

					Case ScopeEnum.Selected
						'only use the selection
						For Each r As DataModelView.RowView In If(y, New RowViewCollection())
							Dim table As DataModelView.TableView = r.Table
							If r.HasReferenceGeometry Then
								Dim actList As List(Of Actor3D) = Nothing
								If GetActors(r.ModelRow, o.Model, actList) Then
									For Each actor As Actor3D In actList
										If Not (actors.Contains(actor.Key)) Then
											actors.Add(actor.Key)
										End If
									Next
								End If
							End If
						Next

					Case Else
						' All scope without a table list takes the view's in-scope actor keys
						' directly instead of walking rows.
						actors = o.InScopeActors
				End Select
			End If
			' The names are swapped in the loop below: minX, minY and minZ end up holding the
			' largest XMax, YMax and ZMax, while maxX, maxY and maxZ hold the smallest XMin, YMin
			' and ZMin. start seeds them from the first resolved actor, so no sentinel values are
			' needed.
			Dim start As Boolean = True
			For Each akey As Identification.ActorKey In actors
				Dim actor As Actor3D = Nothing
				actor = o.Model.ReferenceGeometry.Actors.Item(akey)
				' Keys that do not resolve to an actor are left out of the bounds.
				If Not (actor Is Nothing) Then
					Dim box As New AxisAlignedBoundingBox
					box = actor.AABBTransformed
					If start Then
						start = False
						minX = box.XMax
						minY = box.YMax
						minZ = box.ZMax
						maxX = box.XMin
						maxY = box.YMin
						maxZ = box.ZMin
					Else
						' Example for X: boxes spanning 2 to 5 and -1 to 3 give minX 5 and maxX
						' -1, so the result spans X -2 to 6. If no actor is found, all six values
						' stay 0 and the result is the box from -1 to 1 on each axis.
						If minX < box.XMax Then minX = box.XMax
						If minY < box.YMax Then minY = box.YMax
						If minZ < box.ZMax Then minZ = box.ZMax
						If maxX > box.XMin Then maxX = box.XMin
						If maxY > box.YMin Then maxY = box.YMin
						If maxZ > box.ZMin Then maxZ = box.ZMin
					End If
				End If
			Next
			'boundaries slightly bigger than actual bounds to avoid rounding errors
			Dim result As New AxisAlignedBoundingBox(maxX - 1, maxY - 1, maxZ - 1, minX + 1, minY + 1, minZ + 1)
			Return result
		End Function

		''' <summary>
		''' Picks a table's rows for the Included scope. If any rows are classified with _classIfc,
		''' only those are used, minus source rows, even if that leaves none. Only a table with no
		''' _classIfc rows falls back to rows classified with _classRef, again minus source rows.
		''' </summary>
		Private Function GetInScopeTableRows(ByVal tv As DataModelView.TableView) As DataModelView.RowViewCollection
			Dim result As DataModelView.RowViewCollection
			Dim collection As RowViewCollection
			collection = New RowViewCollection
			result = tv.RowClassifications.ClassifiedInScopeRows(Me._classIfc)
			If result.Count > 0 Then
				For Each rv As DataModelView.RowView In result
					If Not Me.IsSourceRow(rv.ModelRow) Then
						collection.Add(rv)
					End If
				Next
				Return collection
			Else
				result = tv.RowClassifications.ClassifiedInScopeRows(Me._classRef)
			End If
			For Each rv As DataModelView.RowView In result
				If Not Me.IsSourceRow(rv.ModelRow) Then
					collection.Add(rv)
				End If
			Next
			Return collection
		End Function

		''' <summary>
		''' Returns True only when the row's reference list under the given attribute can be read
		''' and is non-empty, and the row itself has no reference geometry. If the list cannot be
		''' read, the row is not treated as a source row.
		''' </summary>
		Private Function IsSourceRow(ByVal o As DataCube.DataModel.Row) As Boolean
			Dim classif As DataCube.DataModel.CellValues.ReferenceValueList = Nothing
			If Not o.Helper.TryGetReferenceValueList(SimpleBIM.Domain.Classification.Callout(54470), classif) Then Return False
			If classif.Count > 0 Then
				If Me.HasReferenceGeometry(o) Then
					Return False
				Else
					Return True
				End If
			End If
			Return False
		End Function

		Private Function HasReferenceGeometry(ByVal o As DataCube.DataModel.Row) As Boolean
			Return o.HasReferenceGeometry
		End Function

		''' <summary>
		''' Resolves the row's actor keys against the model's actor table, skipping keys that do not
		''' resolve. It sets y and returns True only when at least one actor was found; on False, y
		''' keeps whatever it held before.
		''' </summary>
		Private Function GetActors(ByVal o As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row, ByVal x As Belritro.simplebim.Developer.Core.DataCube.DataModel.Model, ByRef y As List(Of Actor3D)) As Boolean
			Dim actors As List(Of Actor3D) = Nothing
			Dim actor As Actor3D
			Dim rActors As IEnumerable(Of ActorKey) = Nothing

			actors = New List(Of Actor3D)
			Dim i As Integer = 0
			If o.HasReferenceGeometry Then
				Dim key As ActorKey
				rActors = o.ReferenceGeometry.ActorKeys
				For Each key In rActors
					actor = Nothing
					If Not (x.ReferenceGeometry.Actors.TryGetActor(key, actor)) Then Continue For
					actors.Add(actor)
				Next
			End If

			If actors.Count > 0 Then
				y = actors
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Inserts one box-and-row entry into the root node and passes back the node's Boolean.
		''' </summary>
		Public Function AddNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As DataModelView.RowView) As Boolean
			Return Me.top.AddNode(AABB, obj)
		End Function
		''' <summary>
		''' Removal needs the same box and row that were used when adding; the returned object comes
		''' straight from the root node.
		''' </summary>
		Public Function RemoveNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As DataModelView.RowView) As Object
			Return Me.top.RemoveNode(AABB, obj)
		End Function

		''' <summary>
		''' Returns only the leaf nodes, gathered depth first; an undivided tree yields a list
		''' holding just the root.
		''' </summary>
		Public Function GetChildren() As List(Of OctreeNode)
			Dim result As New List(Of OctreeNode)
			GetAllChildren(Me.top, result)
			Return result
		End Function

		''' <summary>
		''' A node with no branch array is a leaf; otherwise each branch entry is visited in index
		''' order, and list is filled in place.
		''' </summary>
		Private Sub GetAllChildren(ByVal Octant As OctreeNode, ByRef list As List(Of OctreeNode))
			If Octant.branch Is Nothing Then
				list.Add(Octant)
				Return
			End If
			For i As Integer = 0 To Octant.branch.Length - 1
				GetAllChildren(Octant.branch(i), list)
			Next
		End Sub

		''' <summary>
		''' Returns the rows the root node matches against AABB.
		''' </summary>
		Public Function GetRows(ByVal AABB As AxisAlignedBoundingBox) As DataModelView.RowViewCollection
			'Return collection of all DataModelView.RowViews
			Return Me.top.GetRows(AABB)
		End Function

		Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox) As ArrayList
			Return Me.top.GetNode(AABB)
		End Function

		''' <summary>
		''' Collects the overlapping nodes into nodes, creating a synchronized list with capacity 10
		''' when none is given.
		''' </summary>
		Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox, ByVal nodes As ArrayList) As ArrayList
			'Return ArrayList of all overlapping OctreeNodes
			If nodes Is Nothing Then nodes = ArrayList.Synchronized(New ArrayList(10))
			' A box whose XMin exceeds XMax, or lies within 1e-6 of it, is treated as wrapping.
			' The part from X 0 to XMax is queried first, then the original box, both into the
			' same list. Example: XMin 5 and XMax 2 first query X 0 to 2.
			If AABB.XMin > AABB.XMax OrElse System.Math.Abs(AABB.XMin - AABB.XMax) < 0.000001 Then
				'bb has crossed the PI barrier
				Dim AABB_prime As New AxisAlignedBoundingBox(0.0, AABB.YMin, AABB.ZMin, AABB.XMax, AABB.YMax, AABB.ZMax)
				Return Me.top.GetNode(AABB, Me.top.GetNode(AABB_prime, nodes))
			Else
                Return DirectCast(Me.top.GetNode(AABB, nodes), ArrayList)
			End If
		End Function

		''' <summary>
		''' Delegates to the root node; top itself is kept, so no new bounds are computed.
		''' </summary>
		Public Sub Clear()
			Me.top.Clear()
		End Sub

#Region "Scope"

		''' <summary>
		''' Chooses which rows get indexed: Included uses classified rows from GetInScopeTableRows,
		''' Selected uses the rows passed in, and All uses every in-scope row or actor.
		''' </summary>
		Public Enum ScopeEnum As Integer
			Included
			Selected
			All
		End Enum

#End Region 'Scope
	End Class

#End Region 'Octree class
End Namespace
