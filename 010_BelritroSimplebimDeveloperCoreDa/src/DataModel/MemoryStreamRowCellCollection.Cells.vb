' Exposes the cells of a MemoryStreamRow without storing any cells itself: every read and write is
' passed to the parent row or to that row's table. Count and Contains are answered from the
' table's columns, while lookups, enumeration, adds and removals go to the row (GetCell, SetCell,
' DeleteCell). Removal is possible only by passing the cell itself, and Clear disposes each cell
' instead of emptying a list.
Imports System.Collections.Generic
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace DataModel
	Public Class MemoryStreamRowCellCollection
        Inherits RowCellCollection
        Friend Sub New(ByVal parent As MemoryStreamRow)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' The cast is sound because the only constructor accepts a MemoryStreamRow as the parent.
        ''' </summary>
        Friend Shadows ReadOnly Property Parent() As MemoryStreamRow
            Get
                Return CType(MyBase.Parent, MemoryStreamRow)
            End Get
        End Property

        Protected Overrides Sub AddCell(ByVal item As Cell)
            Me.Parent.SetCell(item)
        End Sub

        Public Overrides Sub Clear()
            ' The cells are copied into a list first and disposed afterwards, so no Dispose call
            ' runs while the row's enumerator is still in use.
            Dim cellList As List(Of Cell) = New List(Of Cell)()
            For Each cell As Cell In Me
                cellList.Add(cell)
            Next
            For Each cell As Cell In cellList
                cell.Dispose()
            Next
        End Sub

        Public Overrides ReadOnly Property Contains(ByVal key As Identification.ColumnKey) As Boolean
            Get
                ' The answer depends on the table's columns, not on which cells the row has set,
                ' and Count below follows the same rule.
                Return Me.Parent.Table.Columns.Contains(key)
            End Get
        End Property

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Return Me.Parent.Table.Columns.Count
            End Get
        End Property

        Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Cell)
            Return New MemoryStreamRowCellEnumerator(Me.Parent)
        End Function

        Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
            Return Me.GetEnumerator
        End Function

        Public Overrides ReadOnly Property Item(ByVal key As Identification.ColumnKey) As Cell
            Get
                ' Both indexers end in Parent.GetCell, with the ColumnKey reduced to its integer
                ' Value.
                Return Me(key.Value)
            End Get
        End Property

        Friend Overrides ReadOnly Property Item(ByVal columnKeyValue As Integer) As Cell
            Get
                Return Me.Parent.GetCell(columnKeyValue)
            End Get
        End Property

        Protected Friend Overrides Function RemoveInternal(ByVal key As CellKey) As Boolean
            ' Removal by key is refused; cells leave the row only through RemoveCell.
            Throw New NotSupportedException()
        End Function

        Protected Friend Overrides Function RemoveInternal(ByVal key As Identification.ColumnKey) As Boolean
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' A cell that the parent row does not hold is ignored rather than reported (DeleteCell answers False).
        ''' </summary>
        Friend Overrides Sub RemoveCell(ByVal item As Cell)
            Me.Parent.DeleteCell(item)
        End Sub
    End Class
End Namespace
