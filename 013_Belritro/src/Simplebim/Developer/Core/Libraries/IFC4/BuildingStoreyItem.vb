' Holds one building storey's vertical band and decides, row by row, whether a product belongs to
' that storey. The constructor records the storey row, its display name and a readable type name
' built from the table name. It also walks references upward to find the storey's building row. A
' caller must set LowestPoint, HighestPoint and the FirstItem, LastItem and OnlyOne flags before
' calling either add method, because both compare heights against those fields. Accepted rows are
' kept by reference in IncludedProducts, and TryAddProduct also writes the storey name and type
' name into matching columns of the row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Simplebim.Developer.Core.Libraries.IFC4

	Public Class BuildingStoreyItem
		Private _buildingStorey As Row
		Private _buildingRow As Row
		Private _name As String
		Private _typeName As String
		Private _lowestPoint As Double
		Private _highestPoint As Double
		''' <summary>
		''' Position flags change the height rules: the first storey has no lower bound, the last
		''' storey has no upper bound, and OnlyOne accepts every row it is given.
		''' </summary>
		Private _firstItem As Boolean = False
		Private _lastItem As Boolean = False
		Private _onlyOne As Boolean = False
		''' <summary>
		''' Stores references rather than rows, so the duplicate check in both add methods compares
		''' references; IncludedProductRows turns them back into rows when read.
		''' </summary>
		Private _includedProducts As New ReferenceValueList
		Private _actors As New Actor3DKeyCollection

		Friend Sub New(buildingStorey As Row, name As String)
			_buildingStorey = buildingStorey
			_name = name
			_typeName = Identities.GetNaturalLanguageName(buildingStorey.Table.Name, True)
			' The Boolean result is ignored, so _buildingRow stays Nothing when no building is
			' reachable from the storey.
			GetPartOfBuilding(buildingStorey, _buildingRow)
		End Sub

		Public ReadOnly Property BuildingStorey As Row
			Get
				Return _buildingStorey
			End Get
		End Property

		Public Property FirstItem As Boolean
			Get
				Return _firstItem
			End Get
			Set(value As Boolean)
				_firstItem = value
			End Set
		End Property

		Public Property LastItem As Boolean
			Get
				Return _lastItem
			End Get
			Set(value As Boolean)
				_lastItem = value
			End Set
		End Property

		''' <summary>
		''' LowestPoint and HighestPoint bound the storey band in the same vertical units as the
		''' boxes and centers passed to the add methods; both are 0 until set.
		''' </summary>
		Public Property LowestPoint As Double
			Get
				Return _lowestPoint
			End Get
			Set(value As Double)
				_lowestPoint = value
			End Set
		End Property

		Public Property HighestPoint As Double
			Get
				Return _highestPoint
			End Get
			Set(value As Double)
				_highestPoint = value
			End Set
		End Property

		Public Property OnlyOne As Boolean
			Get
				Return _onlyOne
			End Get
			Set(value As Boolean)
				_onlyOne = value
			End Set
		End Property

		Public ReadOnly Property Name As String
			Get
				Return _name
			End Get
		End Property

		Public ReadOnly Property IncludedProducts As ReferenceValueList
			Get
				Return _includedProducts
			End Get
		End Property

		Public ReadOnly Property IncludedProductRows As RowCollection
			Get
				' Builds a new collection on every read and skips references whose lookup returns
				' Nothing, so its count can be lower than IncludedProducts.
				Dim rowCollection As New RowCollection()
				Dim model As Model = _buildingStorey.Model

				For Each reference As ReferenceValue In _includedProducts
					Dim row As Row = Nothing

					row = model.Helper.GetTableRow(reference)

					If row IsNot Nothing Then
						rowCollection.Add(row)
					End If
				Next

				Return rowCollection
			End Get
		End Property

		Public ReadOnly Property Actors As Actor3DKeyCollection
			Get
				Return _actors
			End Get
		End Property

		''' <summary>
		''' Depth-first search over rows referenced under a fixed key: it returns the first row
		''' whose table carries the fixed identity, otherwise it recurses into that row's own
		''' references. It returns False and leaves building unchanged when no branch reaches such a
		''' row.
		''' </summary>
		Private Function GetPartOfBuilding(storey As Row, ByRef building As Row) As Boolean
			Dim rowCollection As RowCollection = Nothing

			If storey.Helper.TryGetReferencedRows(462546, rowCollection) Then
				For Each row As Row In rowCollection
					If row.Table.Identities.Contains(462578) Then
						building = row
						Return True
					Else
						If GetPartOfBuilding(row, building) Then
							Return True
						End If
					End If
				Next
			End If

			Return False
		End Function

		''' <summary>
		''' Passes useHighestPointForSlabObjects True, tolerance 0, checkBuilding False and isSlab
		''' False, so only the straddle tests and the center tests decide the result.
		''' </summary>
		Public Function TryAddProduct(row As Row, center As Double, AABB As AxisAlignedBoundingBox, useLowestPointForMultiStoreyObjects As Boolean, useLowestPointForColumnObjects As Boolean, isColumn As Boolean, containsIdentity As SemanticIdentity, containedByIdentity As SemanticIdentity, buildingStoreyNameIdentity As SemanticIdentity, containedByNameIdentity As SemanticIdentity, containedByTypeIdentity As SemanticIdentity) As Boolean
			Return TryAddProduct(row, center, AABB, useLowestPointForMultiStoreyObjects, useLowestPointForColumnObjects, True, 0, False, isColumn, False, containsIdentity, containedByIdentity, buildingStoreyNameIdentity, containedByNameIdentity, containedByTypeIdentity)
		End Function

		Public Function TryAddProduct(row As Row, center As Double, AABB As AxisAlignedBoundingBox, useLowestPointForMultiStoreyObjects As Boolean, useLowestPointForColumnObjects As Boolean, useHighestPointForSlabObjects As Boolean, toleranceForSlabs As Double, checkBuilding As Boolean, isColumn As Boolean, isSlab As Boolean, containsIdentity As SemanticIdentity, containedByIdentity As SemanticIdentity, buildingStoreyNameIdentity As SemanticIdentity, containedByNameIdentity As SemanticIdentity, containedByTypeIdentity As SemanticIdentity) As Boolean
			' A row that is already included returns False, so repeated calls never duplicate the
			' reference or rewrite its cells.
			If Not IncludedProducts.Contains(row.Reference) Then
				Dim columnItemBuildingStorey As ColumnBase = Nothing
				Dim columnItemContainedByName As ColumnBase = Nothing
				Dim columnItemContainedByType As ColumnBase = Nothing
				Dim isAddable As Boolean = False

				' Straddle test: a box that crosses this storey's highest point is accepted here,
				' which places it on the storey where it starts. Example: band 0..3 and box 2..5
				' give 2 < 3 and 5 > 3, so the row is addable. The multi-storey rule skips the
				' last storey, and the column rule applies only when isColumn is set and the
				' multi-storey flag is off.
				If useLowestPointForMultiStoreyObjects Then
					If Not _lastItem And (AABB.ZMin < _highestPoint AndAlso AABB.ZMax > _highestPoint) Then
						isAddable = True
					End If
				ElseIf useLowestPointForColumnObjects Then
					If isColumn And (AABB.ZMin < _highestPoint AndAlso AABB.ZMax > _highestPoint) Then
						isAddable = True
					End If
				End If

				' The slab rule can return False outright, overriding a straddle result. On the
				' first storey a slab top must be below highest plus tolerance; on middle storeys
				' it must lie in [lowest - tolerance, highest). Example: band 3..6, tolerance 0.1
				' and top 2.95 fall in [2.9, 6), so the slab is kept. The last storey accepts
				' every slab.
				If isSlab Then
					If useHighestPointForSlabObjects Then
						If Not _lastItem Then
							If _firstItem Then
								If AABB.ZMax < _highestPoint + toleranceForSlabs Then
									isAddable = True
								Else
									Return False
								End If
							Else
								If AABB.ZMax >= _lowestPoint - toleranceForSlabs AndAlso AABB.ZMax < _highestPoint Then
									isAddable = True
								Else
									Return False
								End If
							End If
						Else
							isAddable = True
						End If
					End If

				End If

				' Rejects a row whose building is a different object (IsNot) from this storey's
				' building; a row with no reachable building passes.
				If checkBuilding Then
					Dim partOfBuilding As Row = Nothing

					If GetPartOfBuilding(row, partOfBuilding) Then
						If partOfBuilding IsNot _buildingRow Then
							Return False
						End If
					End If
				End If

				' Every acceptance path writes the same three cells: the storey name into both
				' name columns and the type name into the type column, skipping any column the
				' row's table lacks.
				If isAddable Then
					IncludedProducts.Add(row.Reference)
					columnItemBuildingStorey = row.Table.Columns(buildingStoreyNameIdentity.Key)
					columnItemContainedByName = row.Table.Columns(containedByNameIdentity.Key)
					columnItemContainedByType = row.Table.Columns(containedByTypeIdentity.Key)

					If columnItemBuildingStorey IsNot Nothing Then
						row.Cells.Add(columnItemBuildingStorey.Key, _name)
					End If

					If columnItemContainedByName IsNot Nothing Then
						row.Cells.Add(columnItemContainedByName.Key, _name)
					End If

					If columnItemContainedByType IsNot Nothing Then
						row.Cells.Add(columnItemContainedByType.Key, _typeName)
					End If

					Return True
				Else
					' Fallback on the object's center height. OnlyOne takes everything; the first
					' storey takes centers below highest; the last storey takes centers at or
					' above lowest; other storeys use the half-open band [lowest, highest).
					' Example: with band 3..6, center 6 is not accepted here and is left for the
					' storey above.
					If _onlyOne Then
						IncludedProducts.Add(row.Reference)
						columnItemBuildingStorey = row.Table.Columns(buildingStoreyNameIdentity.Key)
						columnItemContainedByName = row.Table.Columns(containedByNameIdentity.Key)
						columnItemContainedByType = row.Table.Columns(containedByTypeIdentity.Key)

						If columnItemBuildingStorey IsNot Nothing Then
							row.Cells.Add(columnItemBuildingStorey.Key, _name)
						End If

						If columnItemContainedByName IsNot Nothing Then
							row.Cells.Add(columnItemContainedByName.Key, _name)
						End If

						If columnItemContainedByType IsNot Nothing Then
							row.Cells.Add(columnItemContainedByType.Key, _typeName)
						End If

						Return True
					Else
						If _firstItem Then
							If center < _highestPoint Then
								IncludedProducts.Add(row.Reference)
								columnItemBuildingStorey = row.Table.Columns(buildingStoreyNameIdentity.Key)
								columnItemContainedByName = row.Table.Columns(containedByNameIdentity.Key)
								columnItemContainedByType = row.Table.Columns(containedByTypeIdentity.Key)

								If columnItemBuildingStorey IsNot Nothing Then
									row.Cells.Add(columnItemBuildingStorey.Key, _name)
								End If

								If columnItemContainedByName IsNot Nothing Then
									row.Cells.Add(columnItemContainedByName.Key, _name)
								End If

								If columnItemContainedByType IsNot Nothing Then
									row.Cells.Add(columnItemContainedByType.Key, _typeName)
								End If

								Return True
							End If
						ElseIf _lastItem Then
							If center >= _lowestPoint Then
								IncludedProducts.Add(row.Reference)
								columnItemBuildingStorey = row.Table.Columns(buildingStoreyNameIdentity.Key)
								columnItemContainedByName = row.Table.Columns(containedByNameIdentity.Key)
								columnItemContainedByType = row.Table.Columns(containedByTypeIdentity.Key)

								If columnItemBuildingStorey IsNot Nothing Then
									row.Cells.Add(columnItemBuildingStorey.Key, _name)
								End If

								If columnItemContainedByName IsNot Nothing Then
									row.Cells.Add(columnItemContainedByName.Key, _name)
								End If

								If columnItemContainedByType IsNot Nothing Then
									row.Cells.Add(columnItemContainedByType.Key, _typeName)
								End If

								Return True
							End If
						Else
							If center >= _lowestPoint AndAlso center < _highestPoint Then
								IncludedProducts.Add(row.Reference)
								columnItemBuildingStorey = row.Table.Columns(buildingStoreyNameIdentity.Key)
								columnItemContainedByName = row.Table.Columns(containedByNameIdentity.Key)
								columnItemContainedByType = row.Table.Columns(containedByTypeIdentity.Key)

								If columnItemBuildingStorey IsNot Nothing Then
									row.Cells.Add(columnItemBuildingStorey.Key, _name)
								End If

								If columnItemContainedByName IsNot Nothing Then
									row.Cells.Add(columnItemContainedByName.Key, _name)
								End If

								If columnItemContainedByType IsNot Nothing Then
									row.Cells.Add(columnItemContainedByType.Key, _typeName)
								End If

								Return True
							End If
						End If

					End If

				End If

			End If

			' Reached when the row was already included or no rule accepted it.
			Return False
		End Function

		''' <summary>
		''' Accepts any box that touches the band, so one row can join several storeys; unlike
		''' TryAddProduct, it writes no cells.
		''' </summary>
		Public Function TryAddProductNonExclusive(row As Row, AABB As AxisAlignedBoundingBox, checkBuilding As Boolean) As Boolean
			If Not IncludedProducts.Contains(row.Reference) Then
				If checkBuilding Then
					Dim partOfBuilding As Row = Nothing

					If GetPartOfBuilding(row, partOfBuilding) Then
						If partOfBuilding IsNot _buildingRow Then
							Return False
						End If
					End If
				End If

				If _onlyOne Then
					IncludedProducts.Add(row.Reference)
					Return True
				Else
					If _firstItem Then
						' First storey: accepted when either end of the box is at or below the
						' highest point.
						If AABB.ZMin <= _highestPoint OrElse AABB.ZMax <= _highestPoint Then
							IncludedProducts.Add(row.Reference)
							Return True
						End If
					ElseIf _lastItem Then
						If AABB.ZMin >= _lowestPoint OrElse AABB.ZMax >= _lowestPoint Then
							IncludedProducts.Add(row.Reference)
							Return True
						End If
					Else
						' Middle storeys use three inclusive tests: the box spans the whole band,
						' its bottom lies inside the band, or its top lies inside the band.
						' Example: band 3..6 and box 6..9 pass the second test because ZMin = 6 ≤
						' 6.
						If AABB.ZMin <= _lowestPoint AndAlso AABB.ZMax >= _highestPoint Then
							IncludedProducts.Add(row.Reference)
							Return True
						ElseIf AABB.ZMin >= _lowestPoint AndAlso AABB.ZMin <= _highestPoint Then
							IncludedProducts.Add(row.Reference)
							Return True
						ElseIf AABB.ZMax >= _lowestPoint AndAlso AABB.ZMax <= _highestPoint Then
							IncludedProducts.Add(row.Reference)
							Return True
						End If
					End If
				End If
			End If

			Return False
		End Function

	End Class
End Namespace
