Namespace DataModelView

    ''' <summary>
    ''' The values of a column view index by row (ColumnViewIndex.InScopeValues / FilteredInValues): each
    ''' row key holds one value, each value the rows that hold it, values in sorted order. Written from
    ''' ColumnViewIndex's calls.
    ''' </summary>
    Friend NotInheritable Class SortedValueLookupList(Of T As Structure)

        Private ReadOnly _valueByRow As New Dictionary(Of Integer, T)
        Private ReadOnly _rowsByValue As New SortedDictionary(Of T, List(Of Integer))

        Friend ReadOnly Property HasValue As Boolean
            Get
                Return _rowsByValue.Count > 0
            End Get
        End Property

        ''' <summary>The smallest value, or Nothing when no row holds one.</summary>
        Friend ReadOnly Property Value As Nullable(Of T)
            Get
                For Each v In _rowsByValue.Keys
                    Return v
                Next
                Return Nothing
            End Get
        End Property

        Friend Function GetAvailableValues() As IEnumerable(Of T)
            Return _rowsByValue.Keys
        End Function

        Friend Function GetReferences(value As T) As List(Of Integer)
            Dim rows As List(Of Integer) = Nothing
            If _rowsByValue.TryGetValue(value, rows) Then Return New List(Of Integer)(rows)
            Return New List(Of Integer)
        End Function

        ''' <summary>Pairs of row key and that row's value.</summary>
        Friend Function GetValues() As IEnumerable(Of KeyValuePair(Of Integer, T))
            Return _valueByRow
        End Function

        Friend Function Contains(rowKeyValue As Integer) As Boolean
            Return _valueByRow.ContainsKey(rowKeyValue)
        End Function

        Friend Sub AddReference(value As T, rowKeyValue As Integer)
            RemoveReference(rowKeyValue)
            _valueByRow(rowKeyValue) = value
            Dim rows As List(Of Integer) = Nothing
            If Not _rowsByValue.TryGetValue(value, rows) Then
                rows = New List(Of Integer)
                _rowsByValue.Add(value, rows)
            End If
            rows.Add(rowKeyValue)
        End Sub

        Friend Sub RemoveReference(rowKeyValue As Integer)
            Dim value As T
            If Not _valueByRow.TryGetValue(rowKeyValue, value) Then Return
            _valueByRow.Remove(rowKeyValue)
            Dim rows = _rowsByValue(value)
            rows.Remove(rowKeyValue)
            If rows.Count = 0 Then _rowsByValue.Remove(value)
        End Sub

    End Class

End Namespace
