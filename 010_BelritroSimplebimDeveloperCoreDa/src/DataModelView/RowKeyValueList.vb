Namespace DataModelView

    ''' <summary>
    ''' Written for the build from its caller, ColumnViewIndexBase: the key values of the rows of
    ''' an index that hold no value (in scope or filtered in).
    ''' </summary>
    Friend NotInheritable Class RowKeyValueList

        Private ReadOnly _keyValues As New HashSet(Of Integer)

        Friend ReadOnly Property Count As Integer
            Get
                Return _keyValues.Count
            End Get
        End Property

        Friend Sub Add(rowKeyValue As Integer)
            _keyValues.Add(rowKeyValue)
        End Sub

        Friend Function Contains(rowKeyValue As Integer) As Boolean
            Return _keyValues.Contains(rowKeyValue)
        End Function

        Friend Function Remove(rowKeyValue As Integer) As Boolean
            Return _keyValues.Remove(rowKeyValue)
        End Function

        ''' <summary>
        ''' The row key values held.
        ''' </summary>
        Friend Function GetIndex() As IEnumerable(Of Integer)
            Return _keyValues
        End Function

    End Class

End Namespace
