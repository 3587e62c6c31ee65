Namespace DataModel

	''' <summary>
	''' Row cell access
	''' </summary>
	Public NotInheritable Class FullAccessRow
		Inherits Row

		Private mCells As FullAccessRowCellCollection

		Friend Sub New(ByVal table As Table, ByVal keyValue As Integer)
			MyBase.New(table, keyValue)
			mCells = New FullAccessRowCellCollection(Me)
		End Sub

		''' <summary>
		''' A new row whose 3D reference geometry holds the given actor.
		''' </summary>
		Friend Sub New(ByVal table As Table, ByRef actorKey As Identification.Actor3DKey)
			Me.New(table, -1)
			table.CreateReferenceGeometry3DInternal(Me.KeyValue).AddActor(actorKey)
		End Sub

		''' <summary>
		''' The row under the source row's key, with copies of its cells.
		''' </summary>
		Friend Sub New(ByVal table As Table, ByVal sourceRow As Row)
			Me.New(table, sourceRow.KeyValue)
			For Each sourceCell As Cell In sourceRow.Cells
				mCells.Add(sourceCell.Column.Key, sourceCell.Value, sourceCell.TypeName)
			Next
		End Sub

		Public Overrides ReadOnly Property Cells As RowCellCollection
			Get
				CheckDisposed()
				Return mCells
			End Get
		End Property

		''' <summary>
		''' Unlike DisposeAll, this leaves mCells assigned, so Cells can still be reached after the
		''' cell contents are disposed.
		''' </summary>
		Friend Sub DisposeCells()
			mCells.Clear()
		End Sub

		Friend Overrides Sub DisposeAll()

			MyBase.DisposeAll()


			'Dispose the cell objects- set to nothing to ensure that no other methods
			'try to access cells after this row has been disposed
			mCells.DisposeAll()
			mCells = Nothing
		End Sub

    End Class

End Namespace
