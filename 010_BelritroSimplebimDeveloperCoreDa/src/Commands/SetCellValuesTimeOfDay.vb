Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands

	''' <summary>
	''' Represents the operation to set a time of day value to cells
	''' </summary>
	Public NotInheritable Class SetCellValuesTimeOfDay
		Inherits SetCellValuesBase

#Region " Attributes "

		''' <summary>
		''' Nothing means the targeted cells are cleared.
		''' </summary>
		Private _value As TimeOfDay?

#End Region

#Region " Constructors "


		''' <summary>
		''' Creates a document of SetCellValues command for the given column and exact list of rows
		''' </summary>
		''' <param name="column">The column whose cells are going to be set</param>
		''' <param name="rows">The exact collection of rows whose cell values in the given column are going to be set</param>
		''' <param name="value">The value to set</param>
		Public Sub New(column As ColumnBase, rows As IEnumerable(Of Row), value As TimeOfDay?)
			MyBase.New(column, rows)
			_value = value
		End Sub

		''' <summary>
		''' Creates a document of SetCellValues command for the given column and exact list of rows
		''' </summary>
		''' <param name="table">The table of the operation</param>
		''' <param name="columnIdentity">The identity of the column whose cells are going to be set</param>
		''' <param name="rows">The exact collection of rows whose cell values in the given column are going to be set</param>
		''' <param name="value">The value to set</param>
		Public Sub New(table As Table, columnIdentity As IdentityBase, rows As RowCollection, value As TimeOfDay?)
			MyBase.New(table, columnIdentity, DirectCast(rows, IEnumerable(Of Row)))
			_value = value
		End Sub

		''' <summary>
		''' Creates a document of SetCellValues command for the given column and the exact row to query
		''' </summary>
		''' <param name="column">The column whose cell is going to be set</param>
		''' <param name="row">The exact row whose cell in the given column is going to be set</param>
		''' <param name="value">The value to set</param>
		Public Sub New(column As ColumnBase, row As Row, value As TimeOfDay?)
			MyBase.New(column, row)
			_value = value
		End Sub

		''' <summary>
		''' Creates a document of SetCellValues command for the given column and the exact row to query
		''' </summary>
		''' <param name="table">The table of the operation</param>
		''' <param name="columnIdentity">The identity of the column whose cell is going to be set</param>
		''' <param name="row">The exact row whose cell in the given column is going to be set</param>
		''' <param name="value">The value to set</param>
		Public Sub New(table As Table, columnIdentity As IdentityBase, row As Row, value As TimeOfDay?)
			MyBase.New(table, columnIdentity, row)
			_value = value
		End Sub

		''' <summary>
		''' Creates a document of SetCellValues command for the given column and a condition for other column's row value
		''' </summary>
		''' <param name="table">The table of the operation</param>
		''' <param name="setColumnIdentity">The identity of the column whose cells are going to be set</param>
		''' <param name="findColumnIdentity">The identity of the column whose row value is going to be compared with the give value and operator</param>
		''' <param name="findOperator">The string operator to define a comparison type</param>
		''' <param name="findCaseSensitive">A value indicates whether the comparison should be case-sensitive or not</param>
		''' <param name="findValue">The value to be compared with target row</param>
		''' <param name="setValue">The value to set</param>
		Public Sub New(table As Table, setColumnIdentity As IdentityBase, findColumnIdentity As IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, setValue As TimeOfDay?)
			MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)
			_value = setValue
		End Sub

		''' <summary>
		''' Creates a document of SetCellValues command for the given column and a condition for other column's row value
		''' </summary>
		''' <param name="setColumn">The column whose cells are going to be set</param>
		''' <param name="rows">The possible rows to be set, the rule of condition will determine the actual row to be set</param>
		''' <param name="findColumnIdentity">The identity of the column whose row value is going to be compared with the give value and operator</param>
		''' <param name="findOperator">The string operator to define a comparison type</param>
		''' <param name="findCaseSensitive">A value indicates whether the comparison should be case-sensitive or not</param>
		''' <param name="findValue">The value to be compared with target row</param>
		''' <param name="setValue">The value to set</param>
		Public Sub New(setColumn As ColumnBase, rows As IEnumerable(Of Row), findColumnIdentity As IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, setValue As TimeOfDay?)
			MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
			_value = setValue
		End Sub

#End Region

#Region " Properties "

		''' <summary>
		''' Gets the value to set
		''' </summary>
		Public ReadOnly Property SetValue As TimeOfDay?
			Get
				Return _value
			End Get
		End Property

#End Region

#Region " Internal API "

		Friend Overrides Function Execute(rowTracker As RowTracker) As Boolean
			Dim row As Row
			Dim column As ColumnBase
			Dim cell As Cell
			Dim oldValue As TimeOfDay?
			Dim changed As Boolean

			' This stays Nothing until a previously empty cell is filled, so the final test can
			' tell whether such rows exist.
			Dim emptyRows As RowCollection = Nothing

			column = Table.Columns(SetColumnIdentity.Key)

			UpdateItemReferences(rowTracker, Model)

			Dim valueRows As New Dictionary(Of TimeOfDay, RowCollection)

			For Each row In Rows

				' Rows from another table are skipped without error and are never recorded for
				' undo.
				If row.Table Is column.Table Then

					' Reset for each row so a change on an earlier row does not mark this one.
					changed = False

					cell = row.Cells(column)

					If cell.HasNonEmptyValue Then
						' A non-empty cell in this column must hold a TimeOfDayValue, or the cast
						' throws.
						oldValue = DirectCast(cell.Value, TimeOfDayValue).Value
					Else
						oldValue = Nothing
					End If

					If oldValue.HasValue Then
						If SetValue.HasValue Then
							' Both values are present here, so this is a plain equality test. An
							' equal value leaves the cell untouched and keeps the row out of the
							' undo record.
							If Not (oldValue = SetValue) Then
								row.Cells.Add(column.Key, New TimeOfDayValue(SetValue.Value))
								changed = True
							End If
						Else
							' A Nothing set value clears a filled cell. The undo step restores the
							' old value.
							row.Cells.Remove(column.Key)
							changed = True
						End If
					Else
						' An empty cell with a Nothing set value needs no change and gets no undo
						' step.
						If SetValue.HasValue Then
							row.Cells.Add(column.Key, New TimeOfDayValue(SetValue.Value))
							changed = True
						End If
					End If

					' Only rows that really changed are recorded, grouped by their old value so
					' undo needs one command per distinct value. For example, with rows A and B at
					' 08:00, C at 09:00 and D empty, undo gets three commands: {A,B}→08:00,
					' {C}→09:00 and {D}→cleared.
					If changed Then
						If oldValue.HasValue Then
							If Not valueRows.ContainsKey(oldValue.Value) Then
								valueRows.Add(oldValue.Value, New RowCollection)
							End If
							valueRows(oldValue.Value).Add(row)
						Else
							If emptyRows Is Nothing Then
								emptyRows = New RowCollection
							End If
							emptyRows.Add(row)
						End If
					End If

				End If
			Next

			' With no change at all, no undo group is created and False is returned.
			If valueRows.Count <> 0 OrElse emptyRows IsNot Nothing Then

				CreateUndoGroup()

				Dim undoCommand As SetCellValuesTimeOfDay

				For Each pair As KeyValuePair(Of TimeOfDay, RowCollection) In valueRows
					' Each undo command targets the exact rows it restores, not the original find
					' condition.
					undoCommand = New SetCellValuesTimeOfDay(column, DirectCast(pair.Value, IEnumerable(Of Row)), New TimeOfDay?(pair.Key))
					UndoGroup.Commands.Add(undoCommand)
				Next

				If emptyRows IsNot Nothing Then
					Dim noValue As TimeOfDay? = Nothing
					' Undoing the rows that were empty sets Nothing, which clears their cells
					' again.
					undoCommand = New SetCellValuesTimeOfDay(column, DirectCast(emptyRows, IEnumerable(Of Row)), noValue)
					UndoGroup.Commands.Add(undoCommand)
				End If

				Return True
			Else
				Return False
			End If

		End Function

#End Region

	End Class

End Namespace
