Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    ''' <summary>
    ''' The members every row cell collection provides and RowCellCollection's other pieces call (the
    ''' cell count and lookups by column, adding and removing cells): written from the members the
    ''' full-access, memory-stream, stream and SQLite cell collections override.
    ''' </summary>
    Partial Public MustInherit Class RowCellCollection

        Public MustOverride ReadOnly Property Count() As Integer
        Public MustOverride ReadOnly Property Contains(key As ColumnKey) As Boolean
        Default Public MustOverride ReadOnly Property Item(key As ColumnKey) As Cell
        Default Friend MustOverride ReadOnly Property Item(columnKeyValue As Integer) As Cell
        Protected MustOverride Sub AddCell(item As Cell)
        Protected Friend MustOverride Function RemoveInternal(key As CellKey) As Boolean
        Protected Friend MustOverride Function RemoveInternal(key As ColumnKey) As Boolean
        Friend MustOverride Sub RemoveCell(item As Cell)

        ''' <summary>
        ''' Takes the column's cell out of the row's storage without disposing it (RemoveCell) and
        ''' hands it out, for Remove to unlink its references and report the change; False when the
        ''' row holds no cell for the column.
        ''' </summary>
        Private Function TryRemoveCellFromInternalStorage(ByVal key As ColumnKey, ByRef removedCell As Cell) As Boolean
            If Not Me.Contains(key) Then Return False
            removedCell = Me.Item(key)
            Me.RemoveCell(removedCell)
            Return True
        End Function

    End Class

End Namespace
