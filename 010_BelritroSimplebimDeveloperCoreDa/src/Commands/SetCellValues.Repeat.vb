' Sets one column to a single value across a set of rows and records an undo group that restores
' the earlier values. Execute finds the column, calls IG564ikfh with the row map and model, remaps
' reference values through the map, snapshots the column, writes the cells, then adds undo
' commands.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Commands
	Partial Public Class SetCellValues
		Inherits SetCellValuesBase

		Public Sub New(setcolumn As ColumnBase, rows As IEnumerable(Of Row), findColumnIdentity As IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, cellValue As CellValueBase)
			MyBase.New(setcolumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)

			Me.mSetData = New CellData(cellValue)
		End Sub

		Public ReadOnly Property SetValue As CellValueBase
			Get
				Return Me.mSetData.Value
			End Get
		End Property

		Friend Overrides Function Execute(rowMap As eS2Eyrg6jE5rJX7Z8y.gjVFKuaUOFJGBtVvpc) As Boolean

			Dim column As ColumnBase = Me.Table.Columns(Me.SetColumnIdentity.Key)

			Dim key As ColumnKey = column.Key

			Me.IG564ikfh(rowMap, Me.Model)

			If (Me.mSetData.Status = CellStatus.Available) Then
				Select Case True
					Case (TypeOf Me.mSetData.Value Is CellValues.ReferenceValue)
						' Only available data is remapped through rowMap; the TypeName is kept,
						' and other value types stay as they are.
						Me.mSetData = New CellData(rowMap.dcf4YXiba(DirectCast(Me.mSetData.Value, CellValues.ReferenceValue)), Me.mSetData.TypeName)
					Case (TypeOf Me.mSetData.Value Is CellValues.ReferenceValueList)
						Me.mSetData = New CellData(rowMap.v4Y1l7j1E(DirectCast(Me.mSetData.Value, CellValues.ReferenceValueList)), Me.mSetData.TypeName)
				End Select
			End If

			' The snapshot must come before the write loop, or undo would restore the new value.
			Dim cd As New ColumnData(column, Me.Rows)

			For Each rowItem As Row In Me.Rows
				' Every row gets the same CellData instance.
				rowItem.Cells.Add(key, Me.mSetData)
			Next

			Me.CreateUndoGroup()

			' One undo command for each previous CellData entry, covering the rows that held it.
			For Each entry As KeyValuePair(Of CellData, RowCollection) In cd.Data
				Dim set1 As New SetCellValues(Me.Table, column.SourceIdentity, entry.Value, entry.Key)

				Me.UndoGroup.Commands.Add(set1)
			Next

			Return True
		End Function

	End Class
End Namespace
