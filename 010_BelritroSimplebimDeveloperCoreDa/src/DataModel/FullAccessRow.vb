Namespace DataModel

	''' <summary>
	''' Row cell access
	''' </summary>
	Public NotInheritable Class FullAccessRow
		Inherits Row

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
			mCells.DisposeCells()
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
