Namespace DataModelView

    ''' <summary>
    ''' The key values of the rows a column view index holds in scope or filtered in
    ''' (ColumnViewIndexBase.InScopeItems / FilteredInItems): count, membership, removal and the keys
    ''' themselves. Written from those callers.
    ''' </summary>
    Friend NotInheritable Class RowKeyValueList

        Private ReadOnly _items As New HashSet(Of Integer)

        Friend ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Friend Function Contains(rowKeyValue As Integer) As Boolean
            Return _items.Contains(rowKeyValue)
        End Function

        Friend Function Remove(rowKeyValue As Integer) As Boolean
            Return _items.Remove(rowKeyValue)
        End Function

        Friend Function GetIndex() As IEnumerable(Of Integer)
            Return _items
        End Function

    End Class

End Namespace
