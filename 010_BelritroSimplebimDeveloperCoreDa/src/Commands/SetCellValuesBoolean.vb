' Sets one boolean column to a single value, or clears it, across a set of rows, and builds the
' commands that undo the change. Execute changes only cells whose value actually differs and
' groups the changed rows by their old value. Each group becomes a SetCellValuesBoolean inside an
' undo group, and rows whose cell was empty are restored by a command with a null value. The
' constructors only store the target value and pass the column, rows or find criteria to the base
' class.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands
	Public NotInheritable Class SetCellValuesBoolean
		Inherits SetCellValuesBase
		''' <summary>
		''' Nothing means the cell is removed instead of being given a value.
		''' </summary>
		Private _setValue As [Boolean]?

#Region "Constructors"

		Public Sub New(column As ColumnBase, rows As IEnumerable(Of Row), value As [Boolean]?)
			MyBase.New(column, rows)

			_setValue = value
		End Sub

		Public Sub New(table As Table, columnIdentity As Identification.IdentityBase, rows As RowCollection, value As [Boolean]?)
			MyBase.New(table, columnIdentity, rows)

			_setValue = value
		End Sub

		Public Sub New(column As ColumnBase, row As Row, value As [Boolean]?)
			MyBase.New(column, row)

			_setValue = value
		End Sub

		Public Sub New(table As Table, columnIdentity As Identification.IdentityBase, row As Row, value As [Boolean]?)
			MyBase.New(table, columnIdentity, row)

			_setValue = value
		End Sub

		Public Sub New(table As Table, setColumnIdentity As Identification.IdentityBase, findColumnIdentity As Identification.IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, setValue As [Boolean]?)
			MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)

			_setValue = setValue
		End Sub

		Public Sub New(setColumn As ColumnBase, rows As IEnumerable(Of Row), findColumnIdentity As Identification.IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, setValue As [Boolean]?)
			MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)

			_setValue = setValue
		End Sub

#End Region

		Public ReadOnly Property SetValue() As [Boolean]?
			Get
				Return _setValue
			End Get
		End Property

#Region "Internal methods"

		Friend Overrides Function Execute(ByVal rowTracker As RowTracker) As Boolean
			Dim success As Boolean = False
			Dim oldValueIsNull As RowCollection = Nothing

			Dim setColumn As ColumnBase = Table.Columns(SetColumnIdentity.Key)

			UpdateItemReferences(rowTracker, Model)

			Dim rowsBySetValue As New Dictionary(Of [Boolean], RowCollection)

			For Each row As Row In Rows
				' Rows from another table are skipped, so they never appear in the undo.
				If row.Table Is setColumn.Table Then
					Dim valueChanged As Boolean = False
					Dim cell = row.Cells(setColumn)
					Dim oldValue As [Boolean]?

					' A missing or empty cell counts as a null old value.
					If cell.HasNonEmptyValue Then
						oldValue = CType(cell.Value, BooleanValue).Value
					Else
						oldValue = Nothing
					End If

					If oldValue.HasValue Then
						If SetValue.HasValue Then
							' If old and new are both True, nothing is written and the row stays
							' out of the undo. If old is True and new is False, the cell is
							' written and the row is filed under True.
							If Not oldValue = SetValue Then
								row.Cells.Add(setColumn.Key, SetValue.Value)
								valueChanged = True
							End If
						Else
							row.Cells.Remove(setColumn.Key)
							valueChanged = True
						End If
					ElseIf SetValue.HasValue Then
						row.Cells.Add(setColumn.Key, SetValue.Value)
						valueChanged = True
					End If

					If valueChanged Then
						If oldValue.HasValue Then
							' Undo needs one command per distinct old value, so rows sharing a
							' value share one collection.
							If Not rowsBySetValue.ContainsKey(oldValue.Value) Then
								rowsBySetValue.Add(oldValue.Value, New RowCollection())
							End If
							rowsBySetValue(oldValue.Value).Add(row)
						Else
							If oldValueIsNull Is Nothing Then
								oldValueIsNull = New RowCollection()
							End If
							oldValueIsNull.Add(row)
						End If
					End If
				End If
			Next

			' If nothing changed, no undo group is created and the method returns False.
			If rowsBySetValue.Count <> 0 OrElse oldValueIsNull IsNot Nothing Then
				CreateUndoGroup()

				For Each setValue As KeyValuePair(Of [Boolean], RowCollection) In rowsBySetValue
					Dim command As New SetCellValuesBoolean(setColumn, setValue.Value, setValue.Key)
					UndoGroup.Commands.Add(command)
				Next

				If oldValueIsNull IsNot Nothing Then
					' Undo clears these cells again, restoring their empty state.
					UndoGroup.Commands.Add(New SetCellValuesBoolean(setColumn, oldValueIsNull, Nothing))
				End If

				success = True
			End If

			Return success
		End Function

#End Region
	End Class
End Namespace
