Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
	''' <summary>
	''' Common base class for RowCellCollection.
	''' Contains all methods for accessing the collection.
	''' </summary>
	Partial Public MustInherit Class RowCellCollection
		Implements IEnumerable(Of Cell)

		Private _isDisposed As Boolean

		''' <summary>
		''' The model is cached from the parent's table at construction. The parent row must already
		''' belong to a table.
		''' </summary>
		Friend Sub New(parent As Row)
			Me._parent = parent
			Me._model = CType(Me._parent.Table.Model, Model)
		End Sub

		Protected ReadOnly Property Parent As Row
			Get
				Return Me._parent
			End Get
		End Property

		'*******************************************************************************************************
		'**             GetReferencedByColumn
		'*******************************************************************************************************
		Protected Function GetReferencedByColumn(columnKeyValue As Integer) As ColumnBase
			'prüfen ob column existiert & rc:
			Dim reft As ColumnBase
			' Returns Nothing both for an unknown column key and for a column of any other type
			' than ReferencedBy.
			reft = Me.Parent.Table.Columns.GetColumn(columnKeyValue)
			If reft Is Nothing Then Return Nothing
			If reft.ColumnType <> ColumnType.ReferencedBy Then Return Nothing
			Return reft
		End Function 'GetReferencedByColumn

		''' <summary>
		''' This is shared by all checked Add overloads. It throws ObjectDisposedException after
		''' disposal and ArgumentException when the column key is not in this row's table.
		''' </summary>
		Protected Overridable Function PreCheckAddCell(ByVal columnKeyValue As Integer) As ColumnBase
			Dim column As ColumnBase = Nothing
			CheckDisposed()
			If Not Me.Parent.Table.TryGetColumn(columnKeyValue, column) Then
				Throw New ArgumentException($"column does not exist in table {Me.Parent.Table.Name}")
			End If
			Return column
		End Function 'PreCheckAddCell

		''' <summary>
		''' Add the newly created cell to the collection and raise the change event
		''' </summary>
		''' <param name="item"></param>
		Private Sub AddCellWithEvent(item As Cell)
			' The old cell is read before AddCell replaces it. Reading it afterwards would return
			' the new cell, and the event would report no change. It is only read when an event
			' will be raised: events are on, or suspended but being collected.
			Dim oldCell As Cell = Nothing

			If Not Me._model.IsSuspendedEvents OrElse Me._model.IsCollectingEvents Then
				oldCell = Me.Item(item.Column)
			End If
			Me.AddCell(item)
			' This is the same condition as above, so oldCell is always set when the event fires.
			' Under suspended events without collection, no change event is raised for this add.
			If Not Me._model.IsSuspendedEvents OrElse Me._model.IsCollectingEvents Then
				Me._model.DoCellValueChanged(New CellValueChangeEventArgs(oldCell, item))
			End If
		End Sub

		''' <summary>
		''' No change event is raised and no old cell is read, unlike AddCellWithEvent.
		''' </summary>
		Private Sub AddCellUnsafe(item As Cell)
			Me.AddCell(item)
		End Sub

		''' <summary>
		''' Clean up any reference by Values in the old cell, to avoid invalid references to the already added value item in the list
		''' </summary>
		''' <param name="item">Item to be added to the list</param>
		Protected Sub CleanupReferencedByInternal(item As Cell)
			Dim refValue As ReferenceValue

			' Only available cells hold a value. Cells with any other status have no references to
			' clean up.
			If item.Status = CellStatus.Available Then
				If TypeOf item.Value Is ReferenceValueList Then
					' A reference list removes its own back-references.
					DirectCast(item.Value, ReferenceValueList).RemoveReferencedBy()
				ElseIf TypeOf item.Value Is ReferenceValue Then
					refValue = DirectCast(item.Value, ReferenceValue)
					' A single reference is deleted through the model, using this cell's table
					' number, column number and row key.
					Me.Parent.Model.DeleteReferenceValue(refValue, Me.Parent.Table.ModelTableNumber, item.Column.ColumnNumber, Me.Parent.KeyValue, Nothing)
				End If
			End If
		End Sub


		'*******************************************************************************************************
		'**             Property Item
		'*******************************************************************************************************
		''' <summary>
		''' Get the Cell at the given column location by column identifier
		''' </summary>
		''' <param name="columnIdentityKey">key to select a column</param>
		Default Public ReadOnly Property Item(columnIdentityKey As String) As Cell
			Get
				Dim column As ColumnBase
				CheckDisposed()
				column = Me.Parent.Table.Columns.Item(columnIdentityKey)
				Return Me.Item(column)
			End Get
		End Property

		''' <summary>
		''' Get the Cell at the given column location
		''' </summary>
		''' <param name="columnIdentityKey">key to select a column</param>
		Default Public ReadOnly Property Item(columnIdentityKey As IdentityKey) As Cell
			Get
				Dim column As ColumnBase
				CheckDisposed()
				column = Me.Parent.Table.Columns(columnIdentityKey)
				Return Me.Item(column)
			End Get
		End Property

		''' <summary>
		''' Get the Cell at the given column location
		''' Or an empty cell if the given column is nothing
		''' </summary>
		''' <param name="column"></param>
		Default Public ReadOnly Property Item(column As ColumnBase) As Cell
			Get
				CheckDisposed()
				' A missing column gives a new empty cell of this row instead of Nothing, so
				' callers can test Status without a null check.
				If column Is Nothing Then
					Return New Cell(Me.Parent)
				Else
					Return Me.Item(column.Key)
				End If
			End Get
		End Property
		''' <summary>
		''' Get the Cell at the given column and row
		''' Or an empty cell if the row is not the parent row
		''' </summary>
		''' <param name="key">Identification of a cell</param>
		Default Public ReadOnly Property Item(key As CellKey) As Cell
			Get
				CheckDisposed()
				' A key for another row gives an empty cell rather than Nothing or an exception.
				If Me.Parent.Key = key.RowKey Then
					Return Me.Item(key.ColumnKey)
				Else
					Return New Cell(Me.Parent)
				End If
			End Get
		End Property

		Public ReadOnly Property Contains(key As CellKey) As Boolean
			Get
				CheckDisposed()
				' Returns False for a key of another row without looking at the column.
				If Not (Me.Parent.Key = key.RowKey) Then Return False
				Return Me.Contains(key.ColumnKey)
			End Get
		End Property

		''' <summary>
		''' Add a cell to the collection with the given table column identity
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As CellValueBase) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Add a cell to the collection with the given table column identity
		''' see also table.columns.Add(column)
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <param name="typeName">optional datatypename of the value</param>
		Public Function Add(key As ColumnKey, value As CellValueBase, typeName As String) As Cell
			CheckDisposed()
			' Each value type is passed to its typed overload, so column type and aggregation
			' checks still apply. StringValue passes only its text, so the string store lookup
			' applies too.
			If TypeOf value Is StringValue Then
				Return Me.Add(key, DirectCast(value, StringValue).Value, typeName)
			ElseIf TypeOf value Is StringValueList Then
				Return Me.Add(key, DirectCast(value, StringValueList), typeName)
			ElseIf TypeOf value Is DoubleValue Then
				Return Me.Add(key, DirectCast(value, DoubleValue).Value, typeName)
			ElseIf TypeOf value Is DoubleValueList Then
				Return Me.Add(key, DirectCast(value, DoubleValueList), typeName)
			ElseIf TypeOf value Is IntegerValue Then
				Return Me.Add(key, DirectCast(value, IntegerValue).Value, typeName)
			ElseIf TypeOf value Is IntegerValueList Then
				Return Me.Add(key, DirectCast(value, IntegerValueList), typeName)
			ElseIf TypeOf value Is MeasureValue Then
				Return Me.Add(key, DirectCast(value, MeasureValue), typeName)
			ElseIf TypeOf value Is MeasureValueList Then
				Return Me.Add(key, DirectCast(value, MeasureValueList), typeName)
			ElseIf TypeOf value Is LogicalValue Then
				Return Me.Add(key, DirectCast(value, LogicalValue).Value, typeName)
			ElseIf TypeOf value Is LogicalValueList Then
				Return Me.Add(key, DirectCast(value, LogicalValueList), typeName)
			ElseIf TypeOf value Is BooleanValue Then
				Return Me.Add(key, DirectCast(value, BooleanValue).Value, typeName)
			ElseIf TypeOf value Is BooleanValueList Then
				Return Me.Add(key, DirectCast(value, BooleanValueList), typeName)
			ElseIf TypeOf value Is ReferenceValue Then
				Return Me.Add(key, DirectCast(value, ReferenceValue), typeName)
			ElseIf TypeOf value Is ReferenceValueList Then
				Return Me.Add(key, DirectCast(value, ReferenceValueList), typeName)
			ElseIf TypeOf value Is BinaryValue Then
				Return Me.Add(key, DirectCast(value, BinaryValue), typeName)
			End If
			' A value of any other type, or Nothing, matches no branch and returns Nothing without
			' adding a cell.
			Return Nothing
		End Function
		''' <summary>
		''' Add a cell to the collection with the given table column identity
		''' see also table.columns.Add(column)
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="item">The Cells value and typename</param>
		Public Function Add(key As ColumnKey, item As CellData) As Cell
			Dim tmp As Cell
			CheckDisposed()
			' An available cell needs its value. Any other status goes to the status overload,
			' which rejects Available.
			If item.Status = CellStatus.Available Then
				tmp = Me.Add(key, item.Value, item.TypeName)
			Else
				tmp = Me.Add(key, item.Status, item.TypeName)
			End If
			Return tmp
		End Function

		''' <summary>
		''' Add a cell to the collection with the given binary value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As ContiguousByteArray) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Add a cell to the collection with the given binary value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As ContiguousByteArray, typeName As String) As Cell
			Dim newb As BinaryValue
			Dim column As ColumnBase
			Dim newCell As Cell

			column = Me.PreCheckAddCell(key.Value)
			' Binary accepts only Binary columns, not Mixed.
			If column.ColumnType <> ColumnType.Binary Then Throw New ArgumentException($"Expected ColumnType.Binary but found {column.ColumnType}")
			' Single values need a Single column. The List overloads below require a List column
			' instead.
			If column.AggregationType <> AggregationType.Single Then Throw New ArgumentException($"Expected AggregationType.Single but found {column.AggregationType.ToString}")
			newb = New BinaryValue(value)
			newCell = New Cell(newb, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given boolean value, datatype will be boolean
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As Boolean) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Add a cell to the collection with the given boolean value, datatype will be boolean
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As Boolean, typeName As String) As Cell
			Dim newb As BooleanValue
			Dim column As ColumnBase
			Dim newCell As Cell

			column = Me.PreCheckAddCell(key.Value)
			' Mixed columns accept every scalar and list type except Binary and Reference.
			If Not (column.ColumnType = ColumnType.Boolean Or column.ColumnType = ColumnType.Mixed) Then
				Throw New ArgumentException($"Expected ColumnType.Boolean but found {column.ColumnType}")
			End If
			If column.AggregationType <> AggregationType.Single Then Throw New ArgumentException($"Expected AggregationType.Single but found {column.AggregationType.ToString}")
			newb = New BooleanValue(value)
			newCell = New Cell(newb, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the specified column
		''' The method avoids searching for the columnbase in the table.
		''' </summary>
		''' <param name="column">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns></returns>
		Public Function AddUnsafe(column As ColumnBase, value As Boolean) As Cell
			Return Me.AddUnsafe(column, value, Nothing)
		End Function
		''' <summary>
		''' Add a cell to the specified column
		''' The method avoids searching for the columnbase in the table.
		''' </summary>
		''' <param name="column">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns></returns>
		Public Function AddUnsafe(column As ColumnBase, value As Boolean, typeName As String) As Cell
			Dim newCell As Cell
			Dim newb As BooleanValue

			' AddUnsafe skips the disposed check, the column lookup, the type and aggregation
			' checks and the change event. The caller must pass a column of this row's table whose
			' type and aggregation fit the value.
			newb = New BooleanValue(value)
			newCell = New Cell(newb, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellUnsafe(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given booleanList value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As BooleanValueList) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		Public Function Add(key As ColumnKey, value As BooleanValueList, typeName As String) As Cell
			Dim column As ColumnBase
			Dim newCell As Cell

			' The value is checked before the column so that Nothing fails with this message.
			If value Is Nothing Then Throw New ArgumentException("Value cannot be nothing")
			column = Me.PreCheckAddCell(key.Value)
			If Not (column.ColumnType = ColumnType.Boolean Or column.ColumnType = ColumnType.Mixed) Then
				Throw New ArgumentException($"Expected Boolean as ColumnType but found {column.ColumnType}")
			End If
			If column.AggregationType <> AggregationType.List Then
				Throw New ArgumentException($"Expected AggregationType.List but found {column.AggregationType.ToString}")
			End If
			newCell = New Cell(value, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given double value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As Double) As Cell
			CheckDisposed()
			Return Me.Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Add a cell to the collection with the given double value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As Double, typeName As String) As Cell
			Dim column As ColumnBase
			Dim newb As DoubleValue
			Dim newCell As Cell
			column = Me.PreCheckAddCell(key.Value)
			If Not (column.ColumnType = ColumnType.Double Or column.ColumnType = ColumnType.Mixed) Then
				Throw New ArgumentException($"Expected ColumnType.Double but found {column.ColumnType}")
			End If
			If column.AggregationType <> AggregationType.Single Then Throw New ArgumentException($"Expected AggregationType.Single but found {column.AggregationType.ToString}")
			newb = New DoubleValue(value)
			newCell = New Cell(newb, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the specified column
		''' The method avoids searching for the columnbase in the table.
		''' </summary>
		''' <param name="column">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns></returns>
		Public Function AddUnsafe(column As ColumnBase, value As Double) As Cell
			Return Me.AddUnsafe(column, value, Nothing)
		End Function

		Public Function AddUnsafe(column As ColumnBase, value As Double, typeName As String) As Cell
			'POSS0 does not allow to neglect aggregationtype !!!
			Dim newb As DoubleValue
			Dim jc As Cell

			newb = New DoubleValue(value)
			jc = New Cell(newb, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				jc.TypeName = typeName
			End If
			Me.AddCellUnsafe(jc)
			Return jc
		End Function

		''' <summary>
		''' Add a cell to the collection with the given double list value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As DoubleValueList) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Add a cell to the specified column
		''' </summary>
		''' <param name="key"></param>
		''' <param name="value"></param>
		''' <param name="typeName"></param>
		''' <returns></returns>
		Public Function Add(key As ColumnKey, value As DoubleValueList, typeName As String) As Cell
			Dim readColumn As ColumnBase
			Dim newCell As Cell

			If value Is Nothing Then Throw New ArgumentException("Value cannot be nothing")
			readColumn = Me.PreCheckAddCell(key.Value)
			If Not (readColumn.ColumnType = ColumnType.Double Or readColumn.ColumnType = ColumnType.Mixed) Then
				Throw New ArgumentException($"Exptected ColumnType Double or Mixed but found {readColumn.ColumnType}")
			End If
			If readColumn.AggregationType <> AggregationType.List Then
				Throw New ArgumentException($"Expected AggregationType.List but found {readColumn.AggregationType.ToString}")
			End If
			newCell = New Cell(value, Me.Parent, readColumn)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given integer value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As Integer) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		''' <summary>
		''' Add a cell to the collection with the given integer value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <param name="typeName">optional datatypename of the value</param>
		Public Function Add(key As ColumnKey, value As Integer, typeName As String) As Cell
			Dim column As ColumnBase
			Dim newb As IntegerValue
			Dim jc As Cell

			column = Me.PreCheckAddCell(key.Value)
			If Not (column.ColumnType = ColumnType.Integer Or column.ColumnType = ColumnType.Mixed) Then Throw New ArgumentException($"Expected ColumnType.Integer but found {column.ColumnType}")
			If column.AggregationType <> AggregationType.Single Then Throw New ArgumentException($"Expected AggregationType.Single but found {column.AggregationType.ToString}")
			newb = New IntegerValue(value)
			jc = New Cell(newb, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				jc.TypeName = typeName
			End If
			Me.AddCellWithEvent(jc)
			Return jc
		End Function

		''' <summary>
		''' Add a cell to the specified column
		''' The method avoids searching for the columnbase in the table.
		''' </summary>
		''' <param name="column">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns></returns>
		Public Function AddUnsafe(column As ColumnBase, value As Integer) As Cell
			Return Me.AddUnsafe(column, value, Nothing)
		End Function
		''' <summary>
		''' Add a cell to the specified column with the given integer value
		''' </summary>
		''' <param name="column">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns></returns>
		Public Function AddUnsafe(column As ColumnBase, value As Integer, typeName As String) As Cell
			Dim newCell As Cell
			Dim newb As IntegerValue

			newb = New IntegerValue(value)
			newCell = New Cell(newb, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellUnsafe(newCell)
			Return newCell
		End Function


		''' <summary>
		''' Add a cell to the collection with the given integerList value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As IntegerValueList) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		Public Function Add(key As ColumnKey, value As IntegerValueList, typeName As String) As Cell
			Dim readColumn As ColumnBase
			Dim builtCell As Cell
			If value Is Nothing Then Throw New ArgumentException("Value cannot be nothing")
			readColumn = Me.PreCheckAddCell(key.Value)
			If Not (readColumn.ColumnType = ColumnType.Integer Or readColumn.ColumnType = ColumnType.Mixed) Then Throw New ArgumentException($"Expected ColumnType Integer but found {readColumn.ColumnType}")
			If readColumn.AggregationType <> AggregationType.List Then Throw New ArgumentException($"Expected AggregationType.List but found {readColumn.AggregationType.ToString}")
			builtCell = New Cell(value, Me.Parent, readColumn)
			If Not String.IsNullOrEmpty(typeName) Then
				builtCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(builtCell)
			Return builtCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given logical value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As LogicalType) As Cell
			' String.Empty has the same effect as Nothing, since only a non-empty typeName is
			' applied.
			Return Me.Add(key, value, String.Empty)
		End Function
		''' <summary>
		''' Add a cell to the collection with the given logical value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As LogicalType, typeName As String) As Cell
			Dim column As ColumnBase
			Dim newb As LogicalValue
			Dim newCell As Cell

			column = Me.PreCheckAddCell(key.Value)
			If Not (column.ColumnType = ColumnType.Logical Or column.ColumnType = ColumnType.Mixed) Then
				Throw New ArgumentException($"Expected ColumnType.Logical but found {column.ColumnType}")
			End If
			If column.AggregationType <> AggregationType.Single Then Throw New ArgumentException($"Exception AggregationType.Single but found {column.AggregationType.ToString}")
			newb = New LogicalValue(value)
			newCell = New Cell(newb, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the specified column
		''' </summary>
		''' <param name="column">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns></returns>
		Public Function AddUnsafe(column As ColumnBase, value As LogicalType) As Cell
			Return Me.AddUnsafe(column, value, String.Empty)
		End Function
		''' <summary>
		''' Add a cell to the specified column with the given logical value
		''' </summary>
		''' <param name="column">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns></returns>
		Public Function AddUnsafe(column As ColumnBase, value As LogicalType, typeName As String) As Cell
			Dim newCell As Cell
			Dim newb As LogicalValue

			newb = New LogicalValue(value)
			newCell = New Cell(newb, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellUnsafe(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given logical list value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As LogicalValueList) As Cell
			Return Me.Add(key, value, Nothing)
		End Function
		Public Function Add(key As ColumnKey, value As LogicalValueList, typeName As String) As Cell
			Dim column As ColumnBase
			Dim newCell As Cell

			If value Is Nothing Then Throw New ArgumentException("Value cannot be nothing")
			column = Me.PreCheckAddCell(key.Value)
			If Not (column.ColumnType = ColumnType.Logical Or column.ColumnType = ColumnType.Mixed) Then
				Throw New ArgumentException($"Expected ColumnType.Logical but found {column.ColumnType}")
			End If
			If column.AggregationType <> AggregationType.List Then
				Throw New ArgumentException($"Expected AggregationType.List but found {column.AggregationType.ToString}")
			End If
			newCell = New Cell(value, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given measure value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As MeasureValue) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		Public Function Add(key As ColumnKey, value As MeasureValue, typeName As String) As Cell
			Dim column As ColumnBase
			Dim newCell As Cell

			If value Is Nothing Then Throw New ArgumentException("Value cannot be nothing")
			column = Me.PreCheckAddCell(key.Value)
			If Not (column.ColumnType = ColumnType.MeasureValue Or column.ColumnType = ColumnType.Mixed) Then
				Throw New ArgumentException($"Expected ColumnType.MeasureValue but found {column.ColumnType}")
			End If
			If column.AggregationType <> AggregationType.Single Then
				Throw New ArgumentException($"Expected AggregationType.Single but found {column.AggregationType.ToString}")
			End If
			newCell = New Cell(value, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the specified column
		''' The method avoids searching for the columnbase in the table.
		''' </summary>
		''' <param name="column">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns></returns>
		Public Function AddUnsafe(column As ColumnBase, value As MeasureValue) As Cell
			Return Me.AddUnsafe(column, value, Nothing)
		End Function

		Public Function AddUnsafe(column As ColumnBase, value As MeasureValue, typeName As String) As Cell
			Dim newCell As Cell

			newCell = New Cell(value, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellUnsafe(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given measure list value
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As MeasureValueList) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		Public Function Add(key As ColumnKey, value As MeasureValueList, typeName As String) As Cell
			Dim column As ColumnBase
			Dim newCell As Cell

			If value Is Nothing Then Throw New ArgumentException("Value cannot be nothing")
			column = Me.PreCheckAddCell(key.Value)
			If Not (column.ColumnType = ColumnType.MeasureValue Or column.ColumnType = ColumnType.Mixed) Then
				Throw New ArgumentException($"Expected ColumnType.MeasureValue but found {column.ColumnType}")
			End If
			If column.AggregationType <> AggregationType.List Then
				Throw New ArgumentException($"Expected AggregationType.List but found {column.AggregationType.ToString}")
			End If
			newCell = New Cell(value, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given referencing value
		''' </summary>
		''' <param name="key">The reference column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns>A new cell referencing the value</returns>
		Public Function Add(key As ColumnKey, value As ReferenceValue) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		Public Function Add(key As ColumnKey, value As ReferenceValue, typeName As String) As Cell
			Dim column As ColumnBase
			Dim newCell As Cell
			Dim reft As Table = Nothing

			If value Is Nothing Then Throw New ArgumentException("Value cannot be nothing")
			column = Me.PreCheckAddCell(key.Value)
			' Reference columns must be exactly Reference; Mixed is rejected.
			If column.ColumnType <> ColumnType.Reference Then Throw New ArgumentException($"Expected ColumnType.Reference but found {column.ColumnType}")
			If column.AggregationType <> AggregationType.Single Then Throw New ArgumentException($"Expected AggregationType.Single but found {column.AggregationType.ToString}")
			newCell = New Cell(value, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			' The back-reference is registered after the cell is added. It links the target table
			' and row to this table number, column number and row key.
			Me.Parent.Model.AddReference(value.TableNumber, value.RowNumber, Me.Parent.Table.ModelTableNumber, column.ColumnNumber, Me.Parent.KeyValue, reft)
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection with the given referencing valuelist
		''' </summary>
		''' <param name="key">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		Public Function Add(key As ColumnKey, value As ReferenceValueList) As Cell
			Return Me.Add(key, value, Nothing)
		End Function

		Public Function Add(key As ColumnKey, value As ReferenceValueList, typeName As String) As Cell
			Dim newCell As Cell
			Dim column As ColumnBase
			Dim myreflist As ReferenceValueList

			If value Is Nothing Then Throw New ArgumentException("Value cannot be nothing")
			column = Me.PreCheckAddCell(key.Value)
			If column.ColumnType <> ColumnType.Reference Then
				Throw New ArgumentException($"Expected ColumnType Reference but found {column.ColumnType}")
			End If
			If column.AggregationType <> AggregationType.List Then
				Throw New ArgumentException($"Expected AggregationType.List but found {column.AggregationType.ToString}")
			End If
			' The list that is initialised and stored is the one returned by Clone, not the
			' caller's argument. Initialise binds that copy to this row and column.
			myreflist = DirectCast(value.Clone, ReferenceValueList)
			myreflist.Initialise(Me.Parent, column)
			newCell = New Cell(myreflist, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			' The cell is added and its event raised before back-references are registered.
			' AddReferencedBy is skipped for an empty list, so a list with Count 0 still gives a
			' cell but registers nothing.
			Me.AddCellWithEvent(newCell)
			If value.Count > 0 Then
				myreflist.AddReferencedBy()
			End If
			Return newCell
		End Function

		''' <summary>
		''' Add a cell to the collection; string values, which are the same, will be accumulated in
		''' the string store and stored only once.
		''' </summary>
		''' <param name="key">string cell definition</param>
		''' <param name="value">string cellvalue</param>
		Public Function Add(key As ColumnKey, value As String) As Cell
			Return Me.Add(key, value, Nothing)
		End Function
		Public Function Add(key As ColumnKey, value As String, typeName As String) As Cell
			Dim column As ColumnBase
			Dim readCell, jc As Cell
			Dim bworking As StringValue

			If value Is Nothing Then Throw New ArgumentException("[Table].Cells.Add(column as columnbase, string as string) string must not be nothing")
			column = Me.PreCheckAddCell(key.Value)
			If Not (column.ColumnType = ColumnType.String Or column.ColumnType = ColumnType.Mixed) Then Throw New ArgumentException($"Expected ColumnType String but found {column.ColumnType}")
			If column.AggregationType <> AggregationType.Single Then
				Throw New ArgumentException($"Expected AggregationType.Single but found {column.AggregationType.ToString}")
			End If

			' If the column already holds an available StringValue with the same text, the
			' existing cell is reused and returned. No new string store entry is made and no
			' change event is raised. Only TypeName changes, and it is reset to empty when no
			' typeName is given.
			readCell = Me.Item(column.ColumnNumber)
			If readCell.Status = CellStatus.Available AndAlso
			   TypeOf readCell.Value Is StringValue AndAlso
			   DirectCast(readCell.Value, StringValue).Value = value Then
				If String.IsNullOrEmpty(typeName) Then
					readCell.TypeName = String.Empty
				Else
					readCell.TypeName = typeName
				End If
				Return readCell
			End If

			jc = New Cell(Me.Parent, column)
			' The string comes from the string store for this cell, so equal texts are stored
			' once. The cell must exist first because GetValue takes it as the owner.
			bworking = Me._model.Cube.Storage.StringStore.GetValue(jc, value)
			jc.SetValue(CType(bworking, CellValueBase))
			If Not String.IsNullOrEmpty(typeName) Then
				jc.TypeName = typeName
			End If
			Me.AddCellWithEvent(jc)
			Return jc
		End Function

		''' <summary>
		''' Add a string cell to the specified column
		''' The method avoids searching for the columnbase in the table.
		''' </summary>
		''' <param name="column">The column definition</param>
		''' <param name="value">The cellvalue to be set</param>
		''' <returns></returns>
		Public Function AddUnsafe(column As ColumnBase, value As String) As Cell
			Return Me.AddUnsafe(column, value, Nothing)
		End Function

		Public Function AddUnsafe(column As ColumnBase, value As String, typeName As String) As Cell
			Dim newCell As Cell
			Dim bworking As StringValue

			' As in the checked string Add, the cell is created before the string store lookup
			' because GetValue takes the cell.
			newCell = New Cell(Me.Parent, column)
			bworking = Me._model.Cube.Storage.StringStore.GetValue(newCell, value)
			newCell.SetValue(CType(bworking, CellValueBase))
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellUnsafe(newCell)
			Return newCell
		End Function

		'****************************************************************************************************
		'**             AddStringCell
		'****************************************************************************************************
		Public Function AddStringCellWithIndex(key As ColumnKey, index As Integer) As Cell
			Dim column As ColumnBase
			Dim newCell, readCell As Cell
			Dim btemp As StringValue

			column = Me.PreCheckAddCell(key.Value)
			' Only String columns are accepted here, not Mixed, because the cell is looked up by
			' string store index.
			If column.ColumnType <> ColumnType.String Then Throw New ArgumentException($"Expected ColumnType.String but found {column.ColumnType}")
			If column.AggregationType <> AggregationType.Single Then Throw New ArgumentException($"Expected AggregationType.Single but found {column.AggregationType.ToString}")
			' If the cell already holds the string with this index, it is returned without an
			' event.
			readCell = Me.Item(column.ColumnNumber)
			If readCell.Status <> CellStatus.Available OrElse
			   DirectCast(readCell.Value, StringValue).Index <> index Then
				newCell = New Cell(Me.Parent, column)
				btemp = Me._model.Cube.Storage.StringStore.GetValueByIndex(newCell, index)
				' An index unknown to the string store adds nothing and returns Nothing.
				If btemp Is Nothing Then Return Nothing
				newCell.SetValue(CType(btemp, CellValueBase))
				Me.AddCellWithEvent(newCell)
				Return newCell
			End If
			Return readCell
		End Function


		Public Function Add(key As ColumnKey, value As StringValueList) As Cell
			Return Me.Add(key, value, Nothing)
		End Function
		Public Function Add(key As ColumnKey, value As StringValueList, typeName As String) As Cell
			Dim column As ColumnBase
			Dim newCell As Cell

			If value Is Nothing Then Throw New ArgumentException("value cannot be nothing")
			column = Me.PreCheckAddCell(key.Value)
			If Not (column.ColumnType = ColumnType.String Or column.ColumnType = ColumnType.Mixed) Then
				Throw New ArgumentException($"Expected ColumnType.String but found {column.ColumnType}")
			End If
			If column.AggregationType <> AggregationType.List Then
				Throw New ArgumentException($"Expected AggregationType.List but found {column.AggregationType.ToString}")
			End If

			newCell = New Cell(value, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				newCell.TypeName = typeName
			End If
			Me.AddCellWithEvent(newCell)
			Return newCell
		End Function

		Public Function Add(key As ColumnKey, status As CellStatus) As Cell
			Return Me.Add(key.Value, status, Nothing)
		End Function

		Public Function Add(key As ColumnKey, status As CellStatus, typeName As String) As Cell
			Return Me.Add(key.Value, status, typeName)
		End Function

		Friend Function Add(columnKeyValue As Integer, status As CellStatus, typeName As String) As Cell
			Dim column As ColumnBase
			Dim ncell As Cell

			column = Me.PreCheckAddCell(columnKeyValue)
			' A status-only cell cannot be Available, because Available requires a value.
			If status = CellStatus.Available Then Throw New ArgumentException("Value expected for CellStatus.Available")
			ncell = New Cell(status, Me.Parent, column)
			If Not String.IsNullOrEmpty(typeName) Then
				ncell.TypeName = typeName
			End If
			Me.AddCellWithEvent(ncell)
			Return ncell
		End Function

		''' <summary>
		''' Read a cell from the stream and add it to the collection
		''' </summary>
		''' <param name="reader"></param>
		''' <returns>The new cell or nothing</returns>
		Friend Function ReadCell(reader As StreamSectionReader, columnKeyValue As Integer, remapTables As Boolean, checkExists As Boolean, ignoreErrors As Boolean, typeName As String) As Cell
			Dim key As ColumnKey
			Dim valueType As StreamValueType
			Dim count, i As Integer
			Dim tableNumber, rowNumber As Integer
			Dim booleans As BooleanValueList
			Dim doubles As DoubleValueList
			Dim integers As IntegerValueList
			Dim logicals As LogicalValueList
			Dim logical As LogicalValue
			Dim measures As MeasureValueList
			Dim measure As MeasureValue
			Dim references As ReferenceValueList
			Dim reference As ReferenceValue
			Dim strings As StringValueList
			Dim bytes As ContiguousByteArray

			key = New ColumnKey(columnKeyValue)
			' Each cell starts with one byte naming its StreamValueType, followed by that type's
			' payload. List types write an Int32 count and then that many items.
			valueType = CType(reader.ReadByte(), StreamValueType)
			Select Case valueType
				Case StreamValueType.Logical
					Return Me.Add(key, CType(reader.ReadInt32(), LogicalType), typeName)
				Case StreamValueType.LogicalList
					count = reader.ReadInt32()
					logicals = New LogicalValueList()
					' A count of 0 or below makes this loop run zero times, giving an empty list
					' that is still added as a cell.
					For i = 1 To count
						logical = New LogicalValue(CType(reader.ReadInt32(), LogicalType))
						logicals.AddItem(logical)
					Next i
					Return Me.Add(key, logicals, typeName)
				Case StreamValueType.MeasureValueList
					count = reader.ReadInt32()
					measures = New MeasureValueList()
					For i = 1 To count
						measure = New MeasureValue(reader.ReadDouble())
						measures.AddItem(measure)
					Next i
					Return Me.Add(key, measures, typeName)
				Case StreamValueType.MeasureValue
					measure = New MeasureValue(reader.ReadDouble())
					Return Me.Add(key, measure, typeName)
				Case StreamValueType.Boolean
					Return Me.Add(key, reader.ReadBoolean(), typeName)
				Case StreamValueType.Binary
					bytes = New ContiguousByteArray(reader)
					Return Me.Add(key, bytes, typeName)
				Case StreamValueType.BooleanList
					count = reader.ReadInt32()
					booleans = New BooleanValueList()
					For i = 1 To count
						booleans.AddItem(reader.ReadBoolean())
					Next i
					Return Me.Add(key, booleans, typeName)
				Case StreamValueType.Integer
					Return Me.Add(key, reader.ReadInt32(), typeName)
				Case StreamValueType.IntegerList
					count = reader.ReadInt32()
					integers = New IntegerValueList()
					For i = 1 To count
						integers.AddItem(reader.ReadInt32())
					Next i
					Return Me.Add(key, integers, typeName)
				Case StreamValueType.ReferenceValueList
					count = reader.ReadInt32()
					references = New ReferenceValueList(0)
					For i = 1 To count
						tableNumber = reader.ReadInt32()
						rowNumber = reader.ReadInt32()
						reference = Nothing
						' References that cannot be resolved under ignoreErrors are left out of
						' the list. Example: 3 stored pairs with one missing row give a list of 2
						' and one warning.
						If Me.TryResolveReference(tableNumber, rowNumber, remapTables, checkExists, ignoreErrors, reference) Then
							references.Add(reference)
						End If
					Next i
					Return Me.Add(key, references, typeName)
				Case StreamValueType.ReferenceValue
					tableNumber = reader.ReadInt32()
					rowNumber = reader.ReadInt32()
					reference = Nothing
					' An unresolvable single reference adds no cell, and ReadCell returns Nothing.
					If Me.TryResolveReference(tableNumber, rowNumber, remapTables, checkExists, ignoreErrors, reference) Then
						Return Me.Add(key, reference, typeName)
					End If
					Return Nothing
				Case StreamValueType.String
					Return Me.Add(key, reader.ReadString(), typeName)
				Case StreamValueType.StringList
					count = reader.ReadInt32()
					strings = New StringValueList()
					For i = 1 To count
						strings.AddItem(reader.ReadString())
					Next i
					Return Me.Add(key, strings, typeName)
				Case StreamValueType.Double
					Return Me.Add(key, reader.ReadDouble(), typeName)
				Case StreamValueType.DoubleList
					count = reader.ReadInt32()
					doubles = New DoubleValueList()
					For i = 1 To count
						doubles.AddItem(reader.ReadDouble())
					Next i
					Return Me.Add(key, doubles, typeName)
				' Void, Empty, Unavailable and Undefined carry no payload here. No cell is added
				' and Nothing is returned, as for any unknown type.
				Case StreamValueType.Void, StreamValueType.Empty, StreamValueType.Unavailable, StreamValueType.Undefined
					Return Nothing
				Case Else
					Return Nothing
			End Select
		End Function

		''' <summary>
		''' Resolve the table and row number of a reference read from the stream
		''' </summary>
		Private Function TryResolveReference(tableNumber As Integer, rowNumber As Integer, remapTables As Boolean, checkExists As Boolean, ignoreErrors As Boolean, ByRef reference As ReferenceValue) As Boolean
			Dim targetRow As Row = Nothing
			Dim resolvedRow, resolvedTable As Integer
			Dim targetCube As Cube
			Dim targetTable As Table

			' There are three modes. With remapTables, stream table and row numbers are translated
			' through the cube. With checkExists alone, they are checked against this model's
			' tables and rows and kept unchanged. With neither, they are used as read. Example:
			' table 3, row 17 with both flags off gives ReferenceValue(3, 17).
			If remapTables Then
				targetCube = Me.Parent.Table.Cube
				If checkExists Then
					If targetCube.TryGetTableNumber(tableNumber, resolvedTable) Then
						If targetCube.TryGetRow(tableNumber, rowNumber, targetRow) Then
							' When remapping, the stored row number is the target row's KeyValue,
							' not the number read from the stream.
							resolvedRow = targetRow.KeyValue
						ElseIf ignoreErrors Then
							' With ignoreErrors, a missing row only produces a warning. The
							' reference is then dropped rather than stored as invalid.
							Application.ReportWarning(String.Format("Referenced row {1} in table {0} not found", tableNumber, rowNumber))
							resolvedRow = -1
						Else
							Throw New Exception(String.Format("Referenced row {1} in table {0} not found", tableNumber, rowNumber))
						End If
					ElseIf ignoreErrors Then
						Application.ReportWarning(String.Format("Referenced table {0} not found", tableNumber))
						resolvedTable = -1
					Else
						Throw New Exception(String.Format("Referenced table {0} not found", tableNumber))
					End If
				Else
					' With checkExists off, GetTableNumber and GetRow are called directly. A
					' missing target is not turned into a -1 here; it is left to what those calls
					' do.
					resolvedTable = targetCube.GetTableNumber(tableNumber)
					targetRow = targetCube.GetRow(tableNumber, rowNumber)
					resolvedRow = targetRow.Reference.RowNumber
				End If
			ElseIf checkExists Then
				targetTable = Nothing
				If Me.Parent.Model.Tables.TryGetTable(tableNumber, targetTable) Then
					resolvedTable = tableNumber
					If targetTable.Rows.Contains(New RowKey(rowNumber)) Then
						resolvedRow = rowNumber
					ElseIf ignoreErrors Then
						Application.ReportWarning(String.Format("Referenced row {1} not found in table {0}", targetTable.Name, rowNumber))
						resolvedRow = -1
					Else
						Throw New Exception(String.Format("Referenced row {1} not found in table {0}", targetTable.Name, rowNumber))
					End If
				ElseIf ignoreErrors Then
					Application.ReportWarning(String.Format("Referenced table {0} does not exist", tableNumber))
					resolvedTable = -1
				Else
					Throw New Exception(String.Format("Referenced table {0} does not exist", tableNumber))
				End If
			Else
				resolvedTable = tableNumber
				resolvedRow = rowNumber
			End If
			' -1 marks a missing table or row. Either one makes the reference unresolved, so
			' nothing is created. Example: table found, row 17 missing and ignoreErrors set gives
			' resolvedRow -1, so the result is False.
			If resolvedTable = -1 Or resolvedRow = -1 Then Return False
			reference = New ReferenceValue(resolvedTable, resolvedRow)
			Return True
		End Function

#Region "Methodes to go into execute class"

		''' <summary>
		''' Skip a cell in the stream
		''' </summary>
		''' <returns>The number of values of the cell, -1 for an unknown type</returns>
		Friend Function SkipCell(reader As StreamSectionReader) As Integer
			Dim valueType As StreamValueType
			Dim count, i As Integer
			Dim bla As ContiguousByteArray

			' This must consume exactly the bytes ReadCell would, or the reader is left mid-cell
			' and the following cells are misread. Types with no payload return -1.
			valueType = CType(reader.ReadByte(), StreamValueType)
			count = -1
			Select Case valueType
				Case StreamValueType.Boolean
					count = 1
					reader.ReadBoolean()
				Case StreamValueType.Logical
					count = 1
					reader.ReadInt32()
				Case StreamValueType.StringList
					count = reader.ReadInt32()
					For i = 1 To count
						reader.ReadInt32() 'keyvalue
					Next i
				Case StreamValueType.Integer
					count = 1
					reader.ReadInt32()
				Case StreamValueType.Binary
					count = 1
					' Constructing the array reads the binary payload from the reader. The
					' instance itself is not used.
					bla = New ContiguousByteArray(reader)
				Case StreamValueType.LogicalList
					count = reader.ReadInt32()
					For i = 1 To count
						reader.ReadInt32()
					Next i
				Case StreamValueType.String
					count = 1
					reader.ReadInt32()
				Case StreamValueType.MeasureValueList
					count = reader.ReadInt32()
					For i = 1 To count
						reader.ReadDouble()
					Next i
				Case StreamValueType.BooleanList
					count = reader.ReadInt32()
					For i = 1 To count
						reader.ReadBoolean()
					Next i
				Case StreamValueType.IntegerList
					count = reader.ReadInt32()
					For i = 1 To count
						reader.ReadInt32()
					Next i
				Case StreamValueType.Double
					count = 1
					reader.ReadDouble()
				Case StreamValueType.ReferenceValueList
					count = reader.ReadInt32()
					For i = 1 To count
						reader.ReadInt32()
						reader.ReadInt32()
					Next i
				Case StreamValueType.DoubleList
					count = reader.ReadInt32()
					For i = 1 To count
						reader.ReadDouble()
					Next i
				Case StreamValueType.ReferenceValue
					count = 1
					reader.ReadInt32()
					reader.ReadInt32()
				Case StreamValueType.MeasureValue
					count = 1
					reader.ReadDouble()
				Case StreamValueType.Void, StreamValueType.Empty, StreamValueType.Unavailable, StreamValueType.Undefined
				Case Else
			End Select
			Return count
		End Function


#End Region

		'*******************************************************************************************************
		'**             Entfernt eine Spalte. Dabei werden die Zeilen dieser Spalte auch entfernt. 
		'*******************************************************************************************************
		Public Function Remove(key As CellKey) As Boolean
			Return Me.Remove(key.ColumnKey)
		End Function

		Public Function Remove(key As ColumnKey) As Boolean
			Dim readColumn As ColumnBase

			' If RemoveInternal removed nothing, no event is raised and False is returned.
			If Not Me.RemoveInternal(key) Then Return False
			If Not Me._model.IsSuspendedEvents OrElse Me._model.IsCollectingEvents Then
				' The event is built from table, row and column numbers plus the column type,
				' because no cell remains to report.
				readColumn = Me.Parent.Table.Columns.Item(key)
				Me._model.DoCellValueChanged(New CellValueChangeEventArgs(Me.Parent.Table.ModelTableNumber, Me.Parent.KeyValue, key.Value, readColumn.ColumnType))
			End If
			Return True
		End Function

		''' <summary>
		''' Release the values held by the cell and clean up its references
		''' </summary>
		''' <param name="item"></param>
		Friend Sub ReleaseCell(item As Cell)
			' The column is invalidated before the cell's string store entry is released and its
			' references are cleaned. Cleanup still reads item.Column and item.Value after the
			' release.
			item.Column.Invalidate()
			Me.Parent.Table.Cube.Storage.StringStore.Release(item)
			Me.CleanupReferencedByInternal(item)
		End Sub

		'******************************************************************************************************************************
		'**             SetDisposed
		'******************************************************************************************************************************
		Friend Overridable Sub SetDisposed()
			If Not Me.IsDisposed Then
				' Clear runs while _parent and _model are still set. They are cleared only
				' afterwards, and the IsDisposed guard makes a second call do nothing.
				Me.Clear()
				Me._parent = Nothing
				Me._model = Nothing
				Me._isDisposed = True
			End If
		End Sub

		''' <summary>
		''' Dispose all cells of the collection
		''' </summary>
		Friend Overridable Sub DisposeAll()
			Dim jc As Cell

			' Each cell is marked disposed but not removed from the collection, and _model is left
			' set.
			For Each jc In Me
				jc.SetDisposed()
			Next
			Me._parent = Nothing
			Me._isDisposed = True
		End Sub

		'*******************************************************************************************************
		'**             IsDisposed/CheckDisposed
		'*******************************************************************************************************
		Public ReadOnly Property IsDisposed As Boolean
			Get
				Return Me._isDisposed
			End Get
		End Property

		Protected Sub CheckDisposed()
			' After disposal _parent is Nothing, so without this check callers would get a null
			' reference instead of ObjectDisposedException.
			If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
		End Sub

	End Class
End Namespace
