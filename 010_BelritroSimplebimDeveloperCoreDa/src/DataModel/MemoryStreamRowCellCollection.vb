' Provides the cells of a MemoryStreamRow without keeping any storage of its own. Adding,
' removing, lookup and enumeration are all passed to the parent row through ParentRow. Contains
' and Count, however, answer from the parent table's columns rather than from the cells the row
' holds. Removal by key first looks the cell up by the key's integer value, then removes that cell
' object through the row.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
Public Class MemoryStreamRowCellCollection
    Inherits RowCellCollection
    Friend Sub New(parent As MemoryStreamRow)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' The new cell is handed to the row and the row's Add result is returned as the success flag;
    ''' oldItem plays no part here.
    ''' </summary>
    Protected Overrides Function TryAddCellToInternalStorage(newItem As Cell, oldItem As Cell) As Boolean
        Return ParentRow.Add(newItem)
    End Function

    ''' <summary>
    ''' Collects every cell into a separate list first and disposes them in a second pass, so the
    ''' enumeration over the row has finished before any cell is disposed.
    ''' </summary>
    Public Overrides Sub Clear()

        Dim cellsToBeDisposed = New List(Of Cell)

        For Each cell In Me
            cellsToBeDisposed.Add(cell)
        Next

        For Each cell In cellsToBeDisposed
            cell.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Membership is decided by the table's column collection, so the answer depends on which
    ''' columns the table defines, not on which cells this row holds.
    ''' </summary>
    Public Overrides ReadOnly Property Contains(ByVal key As ColumnKey) As Boolean
        Get
            Return Parent.Table.Columns.Contains(key)
        End Get
    End Property

    ''' <summary>
    ''' Count likewise equals the table's column count, not a count of the row's cells.
    ''' </summary>
    Public Overrides ReadOnly Property Count() As Integer
        Get
            Return Parent.Table.Columns.Count
        End Get
    End Property

    Public Overrides Function GetEnumerator() As IEnumerator(Of Cell)
        Return New MemoryStreamRowCellEnumerator(ParentRow)
    End Function

    Public Overrides Function GetEnumerator1() As IEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Unwraps the key to its integer value and reuses the Friend indexer, so both indexers return
    ''' the same cell from the row.
    ''' </summary>
    Default Public Overloads Overrides ReadOnly Property Item(key As ColumnKey) As Cell
        Get
            Return Me(key.Value)
        End Get
    End Property

    Default Friend Overloads Overrides ReadOnly Property Item(columnKeyValue As Integer) As Cell
        Get
            Return ParentRow(columnKeyValue)
        End Get
    End Property

    ''' <summary>
    ''' When the lookup finds no cell, removedCell is set to Nothing and False is returned;
    ''' otherwise the found cell is passed to the item overload, which removes it through the row.
    ''' </summary>
    Protected Friend Overrides Function TryRemoveCellFromInternalStorage(key As ColumnKey, ByRef removedCell As Cell) As Boolean
        CheckDisposed()
        Dim cellToBeRemoved = Me(key.Value)
        If cellToBeRemoved Is Nothing Then
            removedCell = Nothing
            Return False
        End If
        removedCell = cellToBeRemoved
        TryRemoveCellFromInternalStorage(cellToBeRemoved)
        Return True
    End Function

    Friend Overrides Function TryRemoveCellFromInternalStorage(item As Cell) As Boolean
        Return ParentRow.Remove(item)
    End Function

    ''' <summary>
    ''' The constructor only accepts a MemoryStreamRow as parent, and this cast relies on that.
    ''' </summary>
    Friend ReadOnly Property ParentRow() As MemoryStreamRow
        Get
            Return CType(Parent, MemoryStreamRow)
        End Get
    End Property
End Class

End Namespace
