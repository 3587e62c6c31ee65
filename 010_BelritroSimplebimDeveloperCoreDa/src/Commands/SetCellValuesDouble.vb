' Writes one nullable double into a single column for a set of rows and records how to undo it.
' The constructors hand the column, table or row selection to the base class and keep only the
' value to write. Execute skips rows from other tables and writes, replaces or removes each
' remaining cell. It then groups the rows that changed by their previous value. For each distinct
' old value it builds an inverse command of this same type in the undo group, plus one inverse
' command for rows whose cell was empty before.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands

''' <inheritdoc cref="SetCellValuesBase"/>
Public NotInheritable Class SetCellValuesDouble : Inherits SetCellValuesBase

	''' <summary>
	''' Nothing means the cell is cleared; a value means it is written as a plain double or as a
	''' MeasureValue, depending on the column type.
	''' </summary>
	Private set_value As Double?
	
	''' <inheritdoc cref="SetCellValuesBase.New(Belritro.Simplebim.Developer.Core.DataCube.DataModel.ColumnBase, IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row))"/>
	''' <param name="value">The cell value</param>
	Public Sub New(ByVal column As ColumnBase, ByVal rows As IEnumerable(Of Row), value As Double?)

		MyBase.New(column, rows)
		Me.set_value = value
		
	End Sub
	
	''' <inheritdoc cref="SetCellValuesBase.New(Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table, Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase, IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row))"/>
	''' <param name="value">The double value</param>
	Public Sub New(ByVal table As Table, ByVal columnIdentity As IdentityBase, ByVal rows As IEnumerable(Of Row), value As Double?)

		MyBase.New(table, columnIdentity, rows)
		Me.set_value = value
		
	End Sub
	
	''' <inheritdoc cref="SetCellValuesBase.New(Belritro.Simplebim.Developer.Core.DataCube.DataModel.ColumnBase, Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)"/>
	''' <param name="value">The cell value</param>
	Public Sub New(ByVal column As ColumnBase, ByVal row As Row, value As Double?)

		MyBase.New(column, row)
		Me.set_value = value
		
	End Sub
	
	''' <inheritdoc cref="SetCellValuesBase.New(Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table, Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase, Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)"/>
	''' <param name="value">The double value</param>
	Public Sub New(ByVal table As Table, ByVal columnIdentity As IdentityBase, ByVal row As Row, value As Double?)

		MyBase.New(table, columnIdentity, row)
		Me.set_value = value
		
	End Sub
	
	''' <inheritdoc cref="SetCellValuesBase.New(Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table, Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase, Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase, Belritro.Simplebim.Developer.Core.DataCube.Query.StringOperator, System.Boolean, System.String)"/>
	''' <param name="setValue">The cell value</param>
	Public Sub New(ByVal table As Table, ByVal setColumnIdentity As IdentityBase, ByVal findColumnIdentity As IdentityBase, ByVal findOperator As StringOperator, ByVal findCaseSensitive As Boolean, ByVal findValue As String, setValue As Double?)

		' The find arguments are passed to the base unchanged; this overload differs from the
		' others only in the parameter name for the value.
		MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)
		Me.set_value = setValue
		
	End Sub
	
	''' <inheritdoc cref="SetCellValuesBase.New(Belritro.Simplebim.Developer.Core.DataCube.DataModel.ColumnBase, System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row), Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase, Belritro.Simplebim.Developer.Core.DataCube.Query.StringOperator, System.Boolean, System.String)"/>
	''' <param name="setValue">The cell value</param>
	Public Sub New(ByVal setColumn As ColumnBase, ByVal rows As IEnumerable(Of Row), ByVal findColumnIdentity As IdentityBase, ByVal findOperator As StringOperator, ByVal findCaseSensitive As Boolean, ByVal findValue As String, setValue As Double?)

		MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
		Me.set_value = setValue
		
	End Sub
	
	''' <summary>
	''' The property set in the command
	''' </summary>
	Public ReadOnly Property SetValue As Double?
		Get
			Return set_value
		End Get
	End Property
	
	''' <inheritdoc/>
	Friend Overrides Function Execute(ByVal rowMap As yWusq4rcEOEhye7n6r.Ld6QB4a3XURJy3Zo8M) As Boolean

		Dim rowCollection As RowCollection = Nothing
		' The column is looked up by key in this command's Table, so a row belongs to the same
		' table only if its Table is this column's Table.
		Dim setColumn As ColumnBase = Table.Columns.Item(Me.SetColumnIdentity.Key)

		' Check validity
		IMNlgilGHR(rowMap, Model)

		''''''''''''''''''''''''''''''''''''''''''
		' Seperate rows by their old cell value
		''''''''''''''''''''''''''''''''''''''''''
		Dim rowCollections As New Dictionary(Of Double, RowCollection)
		Dim cellValue As Double?
		Dim hasChanged As Boolean
		Dim currentCell As Cell

		For Each row As Row In Rows

			' Rows from another table are neither written nor recorded for undo.
			If row.Table IsNot setColumn.Table Then Continue For

			hasChanged = False
			currentCell = row.Cells.Item(setColumn)

			' The stored value is unwrapped according to the column type, so the comparison below
			' works on the raw double in both cases.
			If currentCell.HasNonEmptyValue Then
				''''''''''''''''''''''''''''''
				' Measure Column Type
				''''''''''''''''''''''''''''''
				If setColumn.ColumnType = DataModel.Columns.ColumnType.MeasureValue Then
					cellValue = DirectCast(currentCell.Value, MeasureValue).Value
				Else
					cellValue = DirectCast(currentCell.Value, DoubleValue).Value
				End If
			Else
				cellValue = Nothing
			End If

			If cellValue.HasValue Then
				If SetValue.HasValue Then
					' An equal value leaves the row untouched and keeps it out of the undo group.
					' For example, an old value of 2.5 with a new value of 2.5 changes nothing.
					If Not cellValue = SetValue Then
						If setColumn.ColumnType = DataModel.Columns.ColumnType.MeasureValue Then
							row.Cells.Add(setColumn.Key, New MeasureValue(SetValue.Value))
						Else
							row.Cells.Add(setColumn.Key, SetValue.Value)
						End If
						hasChanged = True
					End If
				Else
					' This branch is reached only when an old value exists, so clearing a cell
					' that is already empty counts as no change.
					row.Cells.Remove(setColumn.Key)
					hasChanged = True
				End If
			Else
				If SetValue.HasValue Then
					If setColumn.ColumnType = DataModel.Columns.ColumnType.MeasureValue Then
						row.Cells.Add(setColumn.Key, New MeasureValue(SetValue.Value))
					Else
						row.Cells.Add(setColumn.Key, SetValue.Value)
					End If
					hasChanged = True
				End If
			End If

			' Only changed rows are recorded, so undo restores exactly what was overwritten.
			If hasChanged = False Then Continue For

			' For example, with old values 1.0, 1.0, 3.0 and one empty cell, and a new value of
			' 2.0, the dictionary becomes {1.0: two rows, 3.0: one row}, and the empty row goes
			' into rowCollection.
			If cellValue.HasValue Then
				If rowCollections.ContainsKey(cellValue.Value) = False Then rowCollections.Add(cellValue.Value, New RowCollection)
				rowCollections.Item(cellValue.Value).Add(row)
			Else
				If rowCollection Is Nothing Then rowCollection = New RowCollection
				rowCollection.Add(row)
			End If
		Next

		' When no row changed, the method returns False before any undo group is created.
		If rowCollections.Count = 0 AndAlso rowCollection Is Nothing Then Return False

		''''''''''''''''''''''''''''''''''''''''''''''
		' Create Commands for every cellValue
		''''''''''''''''''''''''''''''''''''''''''''''
		CreateUndoGroup()

		Dim newCommand As SetCellValuesDouble
		' Loop through different cellvalues
		For Each element As KeyValuePair(Of Double, RowCollection) In rowCollections
			' Each inverse command writes the old value back to its rows. In the example above,
			' this gives 1.0 for two rows and 3.0 for one row.
			newCommand = New SetCellValuesDouble(
				setColumn,
				element.Value,
				element.Key)
			UndoGroup.Commands.Add(newCommand)
		Next

		' Command for cellValue nothing
		If rowCollection IsNot Nothing Then
			' A Nothing value makes the inverse command remove the cell, which restores the rows
			' that had no value before.
			newCommand = New SetCellValuesDouble(
					setColumn,
					rowCollection,
					Nothing)
			UndoGroup.Commands.Add(newCommand)
		End If

		' True signals that at least one cell changed and that the undo group holds at least one
		' command.
		Return True

	End Function

End Class
End Namespace
