Imports System.Collections.Generic

Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel
	''' <summary>
	''' Represents the collection of table columns and values cells in the row.
	''' </summary>
	Partial Public NotInheritable Class SQLiteRowCellCollection
		Inherits DatabaseRowCellCollection

		''' <summary>
		''' Gets the cell with the specified column.
		''' </summary>
		''' <param name="columnKeyValue">The columnKeyValue local to the model of the cell to get.</param>
		''' <returns>The cell with the specified column.</returns>
		Default Friend Overrides ReadOnly Property Item(ByVal columnKeyValue As Integer) As Cell
			Get
				Dim column As ColumnBase
				Dim foundCell As Cell = Nothing

				' An unknown column key still yields a cell bound to the row, so callers never
				' receive Nothing.
				column = CType(Parent.Table.Columns.ace(columnKeyValue), ColumnBase)

				If column Is Nothing Then
					Return New Cell(CType(Parent, Row))
				End If

				If GetCellDictionary().TryGetValue(columnKeyValue, foundCell) Then
					Return foundCell
				End If

				' The column exists but the row holds no cell for it, so an Unavailable cell is
				' returned; it is not added to the cache.
				Return New Cell(CellStatus.Unavailable, CType(Parent, Row), column)

			End Get
		End Property
		''' <summary>
		''' Gets the cell with the <paramref name="key"/>.
		''' </summary>
		''' <param name="key">The column key of the cell to get.</param>
		''' <returns>The cell with the <paramref name="key"/>.</returns>
		Default Public Overrides ReadOnly Property Item(ByVal key As ColumnKey) As Cell
			Get
				Return Me(key.Value)
			End Get
		End Property

		''' <summary>
		''' Gets the number of cells contained in the collection.
		''' </summary>
		''' <returns>The number of cells contained in the collection.</returns>
		Public Overrides ReadOnly Property Count() As Integer
			Get
				' When the cache is empty, counting rebuilds the whole dictionary, which may read
				' from the database.
				Dim cells As ChainedDictionary(Of Integer, Cell) = GetCellDictionary()

				Return cells.Count
			End Get
		End Property
		''' <summary>
		''' Gets an enumerator that iterates through the collection.
		''' </summary>
		''' <returns>An enumerator that iterates through the collection.</returns>
		Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
			Return GetEnumerator()
		End Function
		''' <summary>
		''' Gets an enumerator that iterates through the collection.
		''' </summary>
		''' <returns>An enumerator that iterates through the collection.</returns>
		Public Overrides Function GetEnumerator() As IEnumerator(Of Cell)
			Return New SQLiteRowCellEnumerator(CType(Me.Parent, SQLiteRow))
		End Function
		''' <summary>
		''' Gets a value indicating whether the row contains a cell with the <paramref name="key"/>.
		''' </summary>
		''' <returns>True if the row contains the cell, False otherwise.</returns>
		Public Overrides ReadOnly Property Contains(ByVal key As ColumnKey) As Boolean
			Get
				Return CType(Parent, SQLiteRow).ContainsCell(key)
			End Get
		End Property

		''' <summary>
		''' Gets the cell collection of the current row.
		''' </summary>
		''' <returns>The cell collection of the current row.</returns>
		Private Function GetCellDictionary() As ChainedDictionary(Of Integer, Cell)
			Dim cells As ChainedDictionary(Of Integer, Cell) = Nothing

			' Target is Nothing after ResetCellCache or once the cache has been reclaimed; the
			' dictionary is then rebuilt.
			cells = CType(Me.CellDictionary.Target, ChainedDictionary(Of Integer, Cell))

			If cells Is Nothing Then

				Dim foundCell As Cell = Nothing
				Dim ownerRow As SQLiteRow

				' The column count is the upper bound on cells, since each column adds at most one
				' entry.
				cells = New ChainedDictionary(Of Integer, Cell)(Me.Parent.Table.Columns.Count)

				ownerRow = CType(Me.Parent, SQLiteRow)

				With ownerRow
					Dim weakDictionary As ChainedDictionary(Of Integer, Cell)

					weakDictionary = HdSgewBRabA1TLswaS.XHXbvgh1wVm63Ja6ae.SBQfRPfeg(ownerRow)

					' looking for cell that are available and unavailable, from the database
					For Each column As ColumnBase In Me.Parent.Table.Columns
						Dim columnKeyValue As Integer = column.l02ZUnlrR()

						' Referenced-by columns always get a cell, built from the row's reference
						' list rather than from stored status.
						If column.ColumnType = ColumnType.ReferencedBy Then

							Dim referencedBy As ReferenceValueList

							referencedBy = .Item(CType(column, ReferencedByColumn))

							cells.Add(columnKeyValue, New Cell(CType(referencedBy, CellValueBase), CType(ownerRow, Row), column))

						Else
							' Cells already held in this dictionary are reused before anything is
							' read from the table.
							If weakDictionary.TryGetValue(columnKeyValue, foundCell) Then
								cells.Add(columnKeyValue, foundCell)
							Else
								' Here we must read the cell from the database!
								Dim status As CellStatus

								With .SQLiteTable
									Dim key As New CellKey(column.Key, ownerRow.Key)

									' Columns with no stored status get no entry, so Item later
									' returns an Unavailable cell for them.
									If .TryGetCellStatus(key, status) Then
										cells.Add(columnKeyValue, New Cell(status, CType(ownerRow, Row), column))
									End If
								End With
							End If
						End If
					Next

					' Texts are read only after the dictionary is complete, for every cell,
					' including referenced-by ones.
					For Each item As KeyValuePair(Of Integer, Cell) In cells
						.SQLiteTable.GetCellText(item.Value)
					Next

				End With

				' The cache is published only once it is fully built.
				Me.CellDictionary.Target = cells

			End If

			Return cells

		End Function
		''' <summary>
		''' Adds a <paramref name="item"/> to the collection.
		''' </summary>
		''' <param name="item">The <see cref="Cell">item</see> to add.</param>
		Protected Overrides Sub AddCell(ByVal item As Cell)
			Dim oldCell As Cell
			Dim rowTable As SQLiteTable

			With CType(Parent, SQLiteRow)

				rowTable = CType(.Table, SQLiteTable)

				' An existing cell is replaced, so the old one is removed first
				If Not .AddingNewCellsOnly Then
					oldCell = .GetCell(item.Key.ColumnKey)

					' An Unavailable cell has nothing stored in the table, so there is nothing to
					' remove.
					If oldCell.Status <> CellStatus.Unavailable Then
						RemoveCellFromTable(oldCell)
					End If
				End If

				' Only statuses other than Available and Unavailable are written to the status
				' store.
				If item.Status <> CellStatus.Available Then
					If item.Status <> CellStatus.Unavailable Then
						rowTable.AddCellStatus(item)
					End If
				End If

				' Update the typename if necessary
				If Not String.IsNullOrEmpty(item.TypeName) Then
					rowTable.SetCellText(item)
				End If

				If .IsCellsLoaded() Then
					HdSgewBRabA1TLswaS.XHXbvgh1wVm63Ja6ae.AoX5YqWrU(item, rowTable)
				End If

			End With

			' Only Available cells update the column; RemoveCellFromTable makes the matching call
			' on removal.
			If item.Status = CellStatus.Available Then
				With CType(item.Column, ColumnBase)
					.NCcP9MfxK()
				End With
			End If

			' Mark the collection changed
			ResetCellCache()

		End Sub
		''' <summary>
		''' Removes the <paramref name="removedCell"/> from the table of the row.
		''' </summary>
		''' <param name="removedCell">The cell to remove.</param>
		Private Sub RemoveCellFromTable(ByVal removedCell As Cell)
			Dim rowTable As SQLiteTable

			rowTable = CType(Parent.Table, SQLiteTable)

			' Available cells also drop their value, referenced-by data and type name; other
			' statuses only lose their status entry.
			If removedCell.Status = CellStatus.Available Then

				CType(removedCell.Column, ColumnBase).ykyEve9ge()

				Dim builder As CellBuilders.CellValueBuilder

				builder = CType(CType(CType(CType(rowTable.Model, Model).Cube, Cube).ig(), CellFactories.CellBuilderProvider).vdQnNGAws(), CellBuilders.CellValueBuilder)

				builder.IEQPQUCnr(removedCell)

				CleanupReferencedByInternal(removedCell)

				If removedCell.HasTypeName Then
					rowTable.RemoveCellColumnType(removedCell)
				End If

			ElseIf removedCell.Status <> CellStatus.Unavailable Then

				rowTable.RemoveCellStatus(removedCell)

			End If

			' The cache is dropped even when nothing was removed, so the next read reflects the
			' table.
			ResetCellCache()

		End Sub
		''' <summary>
		''' Drops the cached cell collection of the row.
		''' </summary>
		Friend Sub ResetCellCache()
			Me.CellDictionary.Target = Nothing
		End Sub
	End Class
End Namespace
