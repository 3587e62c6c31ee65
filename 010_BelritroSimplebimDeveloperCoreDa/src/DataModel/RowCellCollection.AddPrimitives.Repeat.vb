' Adds typed cells (Boolean, Double, Integer, and their value lists) to a row's cell collection.
' Each value kind comes in two forms. Add looks the column up by key, checks that its column type
' and aggregation type fit the value, builds a Cell bound to Parent and that column, optionally
' sets its TypeName, and registers it through UpdateReferences with True. AddUnsafe takes a
' ColumnBase directly, does no checks, and registers the cell with False. Overloads without a type
' name forward to the full form.
Namespace DataModel

	Partial Public MustInherit Class RowCellCollection
		Implements System.Collections.Generic.IEnumerable(Of Cell)

#Region "Boolean"
		''' <summary>
		''' Only a Boolean or Mixed column with Single aggregation accepts a plain Boolean. For
		''' example, a Boolean column with List aggregation fails the inner If and reaches the
		''' aggregation ArgumentException, while a Double column falls to Case Else. Both cases
		''' throw before any cell is built or registered, so a rejected value leaves the collection
		''' unchanged.
		''' </summary>
		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As Boolean, ByVal typeName As String) As Cell

			Dim ReturnCell As Cell
			Dim Column As ColumnBase = Nothing

			' The column comes from the key's Value, so the key only selects which column is
			' checked; the cell is bound to the returned ColumnBase.
			Column = GetColumn(key.Value)

			Select Case Column.ColumnType
				Case DataModel.Columns.ColumnType.Boolean, DataModel.Columns.ColumnType.Mixed
					If Column.AggregationType = AggregationType.Single Then
						ReturnCell = New Cell(New CellValues.BooleanValue(value), Parent, Column)
						' Exit Select jumps past the Throw that follows, which is how a matching
						' aggregation escapes the error path while staying inside the same Case
						' branch.
						Exit Select
					End If
					Throw New System.ArgumentException(String.Format("Boolean value can be added only in single aggregation type column (column aggregation type is {0}).", Column.AggregationType.ToString))
				Case Else
					Throw New System.ArgumentException(String.Format("Given value of type Boolean cannot be added to column of type {0}.", Column.ColumnType))
			End Select

			' Both Nothing and an empty string leave the cell's TypeName as the Cell constructor
			' set it; only a non-empty name overrides it.
			If Not String.IsNullOrEmpty(typeName) Then
				ReturnCell.TypeName = typeName
			End If

			' Registration happens last, after TypeName is set, so the cell is complete before
			' UpdateReferences sees it. The checked path passes True, the unchecked path False.
			UpdateReferences(ReturnCell, True)

			Return ReturnCell
		End Function
		''' <summary>
		''' This forwards to the three-argument form with Nothing, so no TypeName is applied.
		''' </summary>
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Boolean) As Cell

			Return AddUnsafe(column, value, Nothing)
		End Function
		''' <summary>
		''' No column type or aggregation check runs here. The caller must already know the column
		''' accepts a single Boolean, since any column passed in is bound to the new cell.
		''' </summary>
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Boolean, ByVal typeName As String) As Cell

			Dim Cell As Cell
			Cell = New Cell(New CellValues.BooleanValue(value), Parent, column)

			If Not String.IsNullOrEmpty(typeName) Then
				Cell.TypeName = typeName
			End If

			' False is the flag that separates this unchecked registration from the True used by
			' Add.
			UpdateReferences(Cell, False)

			Return Cell
		End Function

		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As CellValues.BooleanValueList) As Cell

			Return Add(key, value, Nothing)
		End Function
		''' <summary>
		''' The list form mirrors the single-value form but requires List aggregation. For example,
		''' a Mixed column with List aggregation accepts a BooleanValueList, while the same column
		''' with Single aggregation throws.
		''' </summary>
		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As CellValues.BooleanValueList, ByVal typeName As String) As Cell

			Dim ReturnCell As Cell
			Dim Column As ColumnBase = Nothing

			' The Nothing check comes before the column lookup, so a missing list is reported even
			' when the key is also invalid.
			If value Is Nothing Then
				Throw New System.ArgumentException("Value list cannot be Nothing.")
			End If

			Column = GetColumn(key.Value)

			Select Case Column.ColumnType
				Case DataModel.Columns.ColumnType.Boolean, DataModel.Columns.ColumnType.Mixed
					If Column.AggregationType = AggregationType.List Then
						' The caller's list instance is handed straight to the Cell constructor
						' instead of being wrapped in a new value object as single values are.
						ReturnCell = New Cell(value, Parent, Column)
						Exit Select
					End If
					Throw New System.ArgumentException(String.Format("Boolean value list can be added only in the list aggregation type column (column aggregation type is {0}).", Column.AggregationType.ToString))
				Case Else
					Throw New System.ArgumentException(String.Format("Given value of type Boolean cannot be added to column of type {0}.", Column.ColumnType))
			End Select

			If Not String.IsNullOrEmpty(typeName) Then
				ReturnCell.TypeName = typeName
			End If

			UpdateReferences(ReturnCell, True)

			Return ReturnCell
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As CellValues.BooleanValueList) As Cell

			Return AddUnsafe(column, value, Nothing)
		End Function
		''' <summary>
		''' Like the single-value unchecked form, this trusts the caller about column type and
		''' aggregation, and it does not test the list for Nothing.
		''' </summary>
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As CellValues.BooleanValueList, ByVal typeName As String) As Cell

			Dim Cell As Cell
			Cell = New Cell(value, Parent, column)

			If Not String.IsNullOrEmpty(typeName) Then
				Cell.TypeName = typeName
			End If

			UpdateReferences(Cell, False)

			Return Cell
		End Function
#End Region

#Region "Double"
		''' <summary>
		''' Passing Nothing routes to the validated overload, where IsNullOrEmpty skips the TypeName
		''' assignment.
		''' </summary>
		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As Double) As Cell

			Return Add(key, value, Nothing)
		End Function
		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As Double, ByVal typeName As String) As Cell

			Dim ReturnCell As Cell
			Dim Column As ColumnBase = Nothing

			Column = GetColumn(key.Value)

			Select Case Column.ColumnType
				' Mixed columns accept Double alongside their own type. An Integer column rejects
				' a Double here instead of converting it.
				Case DataModel.Columns.ColumnType.Double, DataModel.Columns.ColumnType.Mixed
					If Column.AggregationType = AggregationType.Single Then
						ReturnCell = New Cell(New CellValues.DoubleValue(value), Parent, Column)
						Exit Select
					End If
					Throw New System.ArgumentException(String.Format("Double value can be added only in single aggregation type column (column aggregation type is {0}).", Column.AggregationType.ToString))
				Case Else
					Throw New System.ArgumentException(String.Format("Given value of type Double cannot be added to column of type {0}.", Column.ColumnType))
			End Select

			If Not String.IsNullOrEmpty(typeName) Then
				ReturnCell.TypeName = typeName
			End If

			UpdateReferences(ReturnCell, True)

			Return ReturnCell
		End Function
		''' <summary>
		''' This forwards with a Nothing type name to the unchecked three-argument Double form.
		''' </summary>
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Double) As Cell

			Return AddUnsafe(column, value, Nothing)
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Double, ByVal typeName As String) As Cell

			Dim Cell As Cell
			Cell = New Cell(New CellValues.DoubleValue(value), Parent, column)

			If Not String.IsNullOrEmpty(typeName) Then
				Cell.TypeName = typeName
			End If

			UpdateReferences(Cell, False)

			Return Cell
		End Function

		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As CellValues.DoubleValueList) As Cell

			Return Add(key, value, Nothing)
		End Function
		''' <summary>
		''' The Nothing guard, the Double or Mixed type check and the List aggregation check run in
		''' that order. The first one that fails throws ArgumentException.
		''' </summary>
		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As CellValues.DoubleValueList, ByVal typeName As String) As Cell

			Dim ReturnCell As Cell
			Dim Column As ColumnBase = Nothing

			If value Is Nothing Then
				Throw New System.ArgumentException("Value list cannot be Nothing.")
			End If

			Column = GetColumn(key.Value)

			Select Case Column.ColumnType
				Case DataModel.Columns.ColumnType.Double, DataModel.Columns.ColumnType.Mixed
					If Column.AggregationType = AggregationType.List Then
						ReturnCell = New Cell(value, Parent, Column)
						Exit Select
					End If
					Throw New System.ArgumentException(String.Format("Double value list can be added only in the list aggregation type column (column aggregation type is {0}).", Column.AggregationType.ToString))
				Case Else
					Throw New System.ArgumentException(String.Format("Given value of type Double cannot be added to column of type {0}.", Column.ColumnType))
			End Select

			If Not String.IsNullOrEmpty(typeName) Then
				ReturnCell.TypeName = typeName
			End If

			UpdateReferences(ReturnCell, True)

			Return ReturnCell
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As CellValues.DoubleValueList) As Cell

			Return AddUnsafe(column, value, Nothing)
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As CellValues.DoubleValueList, ByVal typeName As String) As Cell

			Dim Cell As Cell
			Cell = New Cell(value, Parent, column)

			If Not String.IsNullOrEmpty(typeName) Then
				Cell.TypeName = typeName
			End If

			UpdateReferences(Cell, False)

			Return Cell
		End Function
#End Region

#Region "Integer"
		''' <summary>
		''' An Integer argument resolves to this overload and is stored as an IntegerValue, not
		''' widened to Double, so it needs an Integer or Mixed column.
		''' </summary>
		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As Integer) As Cell

			Return Add(key, value, Nothing)
		End Function
		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As Integer, ByVal typeName As String) As Cell

			Dim ReturnCell As Cell
			Dim Column As ColumnBase = Nothing

			Column = GetColumn(key.Value)

			Select Case Column.ColumnType
				' The same Single-aggregation gate applies as for Boolean and Double, with the
				' Integer column type taking the place of the matching type.
				Case DataModel.Columns.ColumnType.Integer, DataModel.Columns.ColumnType.Mixed
					If Column.AggregationType = AggregationType.Single Then
						ReturnCell = New Cell(New CellValues.IntegerValue(value), Parent, Column)
						Exit Select
					End If
					Throw New System.ArgumentException(String.Format("Integer value can be added only in single aggregation type column (column aggregation type is {0}).", Column.AggregationType.ToString))
				Case Else
					Throw New System.ArgumentException(String.Format("Given value of type Integer cannot be added to column of type {0}.", Column.ColumnType))
			End Select

			If Not String.IsNullOrEmpty(typeName) Then
				ReturnCell.TypeName = typeName
			End If

			UpdateReferences(ReturnCell, True)

			Return ReturnCell
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Integer) As Cell

			Return AddUnsafe(column, value, Nothing)
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As Integer, ByVal typeName As String) As Cell

			Dim Cell As Cell
			Cell = New Cell(New CellValues.IntegerValue(value), Parent, column)

			If Not String.IsNullOrEmpty(typeName) Then
				Cell.TypeName = typeName
			End If

			UpdateReferences(Cell, False)

			Return Cell
		End Function

		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As CellValues.IntegerValueList) As Cell

			Return Add(key, value, Nothing)
		End Function
		''' <summary>
		''' An IntegerValueList goes only into an Integer or Mixed column with List aggregation. It
		''' is validated before the cell is bound and registered with True.
		''' </summary>
		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As CellValues.IntegerValueList, ByVal typeName As String) As Cell

			Dim ReturnCell As Cell
			Dim Column As ColumnBase = Nothing

			If value Is Nothing Then
				Throw New System.ArgumentException("Value list cannot be Nothing.")
			End If

			Column = GetColumn(key.Value)

			Select Case Column.ColumnType
				Case DataModel.Columns.ColumnType.Integer, DataModel.Columns.ColumnType.Mixed
					If Column.AggregationType = AggregationType.List Then
						ReturnCell = New Cell(value, Parent, Column)
						Exit Select
					End If
					Throw New System.ArgumentException(String.Format("Integer value list can be added only in the list aggregation type column (column aggregation type is {0}).", Column.AggregationType.ToString))
				Case Else
					Throw New System.ArgumentException(String.Format("Given value of type Integer cannot be added to column of type {0}.", Column.ColumnType))
			End Select

			If Not String.IsNullOrEmpty(typeName) Then
				ReturnCell.TypeName = typeName
			End If

			UpdateReferences(ReturnCell, True)

			Return ReturnCell
		End Function
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As CellValues.IntegerValueList) As Cell

			Return AddUnsafe(column, value, Nothing)
		End Function
		''' <summary>
		''' The list is bound to whatever column the caller passes, with no type or aggregation
		''' validation.
		''' </summary>
		Public Function AddUnsafe(ByVal column As ColumnBase, ByVal value As CellValues.IntegerValueList, ByVal typeName As String) As Cell

			Dim Cell As Cell
			Cell = New Cell(value, Parent, column)

			If Not String.IsNullOrEmpty(typeName) Then
				Cell.TypeName = typeName
			End If

			UpdateReferences(Cell, False)

			Return Cell
		End Function
#End Region

#Region "LogicalType"
		''' <summary>
		''' This forwards with String.Empty rather than Nothing, handing a LogicalType value and an
		''' empty type name to the three-argument overload.
		''' </summary>
		Public Function Add(ByVal key As DataCube.Identification.ColumnKey, ByVal value As LogicalType) As Cell

			Return Add(key, value, String.Empty)
		End Function
#End Region
	End Class
End Namespace
