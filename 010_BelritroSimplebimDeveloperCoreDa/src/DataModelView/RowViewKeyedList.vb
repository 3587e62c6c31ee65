Namespace DataModelView

    ''' <summary>
    ''' Written for the build from its one caller, TableViewInScopeRowCollection: the row views of
    ''' one table view, in the order they were added, found by each row's key value (Remove for
    ''' TableView.RemoveRowView).
    ''' </summary>
    Friend NotInheritable Class RowViewKeyedList
        Implements IEnumerable(Of RowView)

        Private ReadOnly _tableKeyValue As Integer
        Private ReadOnly _list As List(Of RowView)
        Private ReadOnly _byKeyValue As Dictionary(Of Integer, RowView)

        Friend Sub New(tableKeyValue As Integer, capacity As Integer)
            _tableKeyValue = tableKeyValue
            _list = New List(Of RowView)(capacity)
            _byKeyValue = New Dictionary(Of Integer, RowView)(capacity)
        End Sub

        ''' <summary>
        ''' Adds the row view; one already held under its key is left as it is.
        ''' </summary>
        Friend Sub OnAdd(rowView As RowView)
            QueryAdd(rowView)
        End Sub

        ''' <summary>
        ''' Adds the row view and answers True, or answers False when its key is already held.
        ''' </summary>
        Friend Function QueryAdd(rowView As RowView) As Boolean
            If _byKeyValue.ContainsKey(rowView.KeyValue) Then Return False
            _byKeyValue.Add(rowView.KeyValue, rowView)
            _list.Add(rowView)
            Return True
        End Function

        ''' <summary>
        ''' Removes the row view held under its key and answers whether one was held.
        ''' </summary>
        Friend Function Remove(rowView As RowView) As Boolean
            If Not _byKeyValue.Remove(rowView.KeyValue) Then Return False
            _list.Remove(rowView)
            Return True
        End Function

        Friend ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Friend Function Contains(rowKeyValue As Integer) As Boolean
            Return _byKeyValue.ContainsKey(rowKeyValue)
        End Function

        Friend Function TryItem(rowKeyValue As Integer, ByRef rowView As RowView) As Boolean
            Return _byKeyValue.TryGetValue(rowKeyValue, rowView)
        End Function

        Friend Sub TrimExcess()
            _list.TrimExcess()
        End Sub

        Friend Sub Clear()
            _list.Clear()
            _byKeyValue.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of RowView) Implements IEnumerable(Of RowView).GetEnumerator
            Return _list.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

End Namespace
