Namespace DataModelView

    ''' <summary>
    ''' Written for the build from its caller, ColumnViewIndex(Of T): the values of an index's rows,
    ''' kept sorted, with the rows (by key value) that hold each value.
    ''' </summary>
    Friend NotInheritable Class SortedValueLookupList(Of T As Structure)

        Private ReadOnly _valueOfRow As New Dictionary(Of Integer, T)
        Private ReadOnly _rowsOfValue As New SortedDictionary(Of T, List(Of Integer))

        ''' <summary>
        ''' Records that the row holds value; a value the row held before is replaced.
        ''' </summary>
        Friend Sub AddReference(value As T, rowKeyValue As Integer)
            RemoveReference(rowKeyValue)
            _valueOfRow.Add(rowKeyValue, value)
            Dim rows As List(Of Integer) = Nothing
            If Not _rowsOfValue.TryGetValue(value, rows) Then
                rows = New List(Of Integer)
                _rowsOfValue.Add(value, rows)
            End If
            rows.Add(rowKeyValue)
        End Sub

        Friend Sub RemoveReference(rowKeyValue As Integer)
            Dim value As T
            If Not _valueOfRow.TryGetValue(rowKeyValue, value) Then Return
            _valueOfRow.Remove(rowKeyValue)
            Dim rows As List(Of Integer) = _rowsOfValue(value)
            rows.Remove(rowKeyValue)
            If rows.Count = 0 Then _rowsOfValue.Remove(value)
        End Sub

        Friend Function Contains(rowKeyValue As Integer) As Boolean
            Return _valueOfRow.ContainsKey(rowKeyValue)
        End Function

        Friend ReadOnly Property HasValue As Boolean
            Get
                Return _rowsOfValue.Count > 0
            End Get
        End Property

        ''' <summary>
        ''' How the values are spread over the rows: no value, one value for all, every row its own
        ''' value, or values shared by some rows.
        ''' </summary>
        Friend ReadOnly Property ValueStatus As ColumnViewIndexBase.ValueStatus
            Get
                If _rowsOfValue.Count = 0 Then Return ColumnViewIndexBase.ValueStatus.NoValues
                If _rowsOfValue.Count = 1 Then Return ColumnViewIndexBase.ValueStatus.SingleValue
                If _rowsOfValue.Count = _valueOfRow.Count Then Return ColumnViewIndexBase.ValueStatus.UniqueValues
                Return ColumnViewIndexBase.ValueStatus.MultipleValues
            End Get
        End Property

        ''' <summary>
        ''' The smallest value held, or Nothing when no row holds one.
        ''' </summary>
        Friend ReadOnly Property Value As Nullable(Of T)
            Get
                If _rowsOfValue.Count = 0 Then Return Nothing
                Return _rowsOfValue.Keys.First()
            End Get
        End Property

        ''' <summary>
        ''' The distinct values, in sorted order.
        ''' </summary>
        Friend Function GetAvailableValues() As IEnumerable(Of T)
            Return _rowsOfValue.Keys
        End Function

        ''' <summary>
        ''' The key values of the rows that hold value.
        ''' </summary>
        Friend Function GetReferences(value As T) As List(Of Integer)
            Dim rows As List(Of Integer) = Nothing
            If _rowsOfValue.TryGetValue(value, rows) Then Return New List(Of Integer)(rows)
            Return New List(Of Integer)
        End Function

        ''' <summary>
        ''' Each row's key value with the value it holds.
        ''' </summary>
        Friend Function GetValues() As IEnumerable(Of KeyValuePair(Of Integer, T))
            Return _valueOfRow
        End Function

    End Class

End Namespace
