' Holds one node of a query tree that joins child row queries with AND or OR logic, where children
' are either further branches or ModelRowQuery leaves. Callers grow the tree through the Add
' methods, and each new child takes this branch's TargetModel. Normalizing, optimizing, cloning,
' collecting tables and query items, and serializing all recurse through mItems in insertion
' order. Optimizing first optimizes nested branches and then, for AND only, may merge the leaf
' queries into a single ModelRowQuery.
Namespace Query

	Partial Public Class ModelRowQueryBranch
		Inherits ModelRowQueryBase

#Region "fields & construction"

		''' <summary>
		''' Set once in the constructor; every rebuilt copy passes it on unchanged.
		''' </summary>
		Private ReadOnly mLogic As DataCube.Query.QueryBranchLogic
		''' <summary>
		''' Child order is kept and matters, since serialization writes the children in this order.
		''' </summary>
		Private ReadOnly mItems As List(Of DataCube.Query.ModelRowQueryBase)

		Public Sub New(logic As DataCube.Query.QueryBranchLogic, targetModel As DataCube.DataModel.Model)
			MyBase.New(targetModel)
			mLogic = logic
			mItems = New List(Of DataCube.Query.ModelRowQueryBase)
		End Sub

#End Region

#Region "Public functions & properties"

#Region "Public query functions"


		''' <summary>
		''' Builds a new branch with the same logic bound to the given model, filling it with each
		''' child's own normalized form.
		''' </summary>
		Public Overrides Function GetNormalizedQuery(model As DataCube.DataModel.Model) As DataCube.Query.ModelRowQueryBase

			Dim branch As New DataCube.Query.ModelRowQueryBranch(mLogic, model)

			For Each item In mItems
				Dim qitem = item.GetNormalizedQuery(model)
				branch.mItems.Add(qitem)
			Next
			Return branch
		End Function

		Public Overrides Function GetOptimizedQuery(model As DataModel.Model) As DataCube.Query.ModelRowQueryBase

			Dim branch As DataCube.Query.ModelRowQueryBase = Nothing
			Dim nqueries As List(Of ModelRowQueryBase)
			Dim nquery As ModelRowQueryBase = Nothing
			Dim canCombine As Boolean

			nqueries = New List(Of ModelRowQueryBase)

			' 1 - optimize child branches, keep other items as they are
			For Each item In mItems
				' Only nested branches are re-optimized; leaf queries go into the result as the
				' same objects, so the optimized tree shares them with this one.
				If Not TypeOf item Is ModelRowQueryBranch Then
					nqueries.Add(item)
				Else
					nquery = item.GetOptimizedQuery(model)
					nqueries.Add(nquery)
				End If
			Next

			' Any other logic value leaves branch as Nothing, which is then returned.
			Select Case mLogic
				Case QueryBranchLogic.AND

					' 2 - if all items are ModelRowQuery class,
					'     combine their query items into single query
					canCombine = True
					For Each q In nqueries
						' A single child that is not a plain ModelRowQuery, such as a branch that
						' stayed a branch, stops the merge.
						If Not TypeOf q Is ModelRowQuery Then
							canCombine = False
							Exit For
						End If
					Next

					' With no children, canCombine stays True and the result is an empty
					' ModelRowQuery. Example: leaves holding {a,b} and {b,c} merge into one leaf
					' holding {a,b,c}, because Contains skips the second b.
					If canCombine Then

						' normalize to single ModelRowQuery
						branch = New DataCube.Query.ModelRowQuery(model)

						For Each item In nqueries
							For Each li In (CType(item, ModelRowQuery).QueryItems)
								If Not CType(branch, ModelRowQuery).Contains(li) Then
									CType(branch, ModelRowQuery).AddQueryItem(li)
								End If
							Next
						Next

					Else
						branch = New DataCube.Query.ModelRowQueryBranch(QueryBranchLogic.AND, model)

						For Each query As ModelRowQueryBase In nqueries
							CType(branch, ModelRowQueryBranch).mItems.Add(query)
						Next
					End If

				' OR children are never merged, even when all are leaves.
				Case QueryBranchLogic.OR

					branch = New DataCube.Query.ModelRowQueryBranch(QueryBranchLogic.OR, model)

					For Each query As ModelRowQueryBase In nqueries
						CType(branch, ModelRowQueryBranch).mItems.Add(query)
					Next
			End Select

			Return branch

		End Function

#End Region

#Region "Public properties"
		Public Function AddAndBranch() As DataCube.Query.ModelRowQueryBranch
			Return AddBranch(DataCube.Query.QueryBranchLogic.AND)
		End Function

		Public Function AddOrBranch() As DataCube.Query.ModelRowQueryBranch
			Return AddBranch(DataCube.Query.QueryBranchLogic.OR)
		End Function

		Public Function AddBranch(logic As DataCube.Query.QueryBranchLogic) As DataCube.Query.ModelRowQueryBranch
			Dim branch As New DataCube.Query.ModelRowQueryBranch(logic, Me.TargetModel)
			mItems.Add(branch)
			Return branch
		End Function

		Public Function AddQueryItem() As DataCube.Query.ModelRowQuery

			Dim item As New DataCube.Query.ModelRowQuery(Me.TargetModel)

			mItems.Add(item)

			Return item
		End Function

		''' <summary>
		''' Returns False and adds nothing when item is Nothing.
		''' </summary>
		Public Function AddQueryItem(item As DataCube.Query.ModelRowQuery) As Boolean

			If item IsNot Nothing Then
				mItems.Add(item)
				Return True
			Else
				Return False
			End If

		End Function


		''' <summary>
		''' Lets each child add its tables, depth first, to the shared collection.
		''' </summary>
		Protected Friend Overrides Sub AddAllowedTables(ByRef tables As TableCollection)
			For Each item In mItems
				item.AddAllowedTables(tables)
			Next
		End Sub

		Protected Friend Overrides Sub AppendQueryItems(ByRef items As List(Of DataCube.Query.QueryItemBase))
			For Each item In mItems
				item.AppendQueryItems(items)
			Next
		End Sub

		''' <summary>
		''' Deep copy: each child is cloned recursively, so changes to the copy do not reach this
		''' tree.
		''' </summary>
		Public Overrides Function Clone() As DataCube.Query.ModelRowQueryBase
			Dim branch As New DataCube.Query.ModelRowQueryBranch(mLogic, Me.TargetModel)

			For Each item In mItems
				branch.mItems.Add(item.Clone)
			Next

			Return branch
		End Function
		Public ReadOnly Property Logic As DataCube.Query.QueryBranchLogic
			Get
				Return mLogic
			End Get
		End Property

		''' <summary>
		''' Read-only view; children can be added only through the Add methods.
		''' </summary>
		Public ReadOnly Property Items As ObjectModel.ReadOnlyCollection(Of DataCube.Query.ModelRowQueryBase)
			Get
				Return mItems.AsReadOnly
			End Get
		End Property

		Friend Overrides Sub AppendToStreamAsSubSection(ByVal section As Serialization.StreamSectionWriter)

			Dim subsection As Serialization.StreamSectionWriter

			' Readers depend on this layout: the logic, then the child count, then one nested
			' subsection per child.
			subsection = New Serialization.StreamSectionWriter(59, section)

			subsection.Write(mLogic)

			subsection.Write(mItems.Count)


			For Each item In mItems
				item.AppendToStreamAsSubSection(subsection)
			Next

			subsection.Close()

		End Sub

#End Region

#End Region

#Region "Friend functions & properties & sub"


#End Region

#Region "TestAccessors"


#End Region

	End Class
End Namespace
