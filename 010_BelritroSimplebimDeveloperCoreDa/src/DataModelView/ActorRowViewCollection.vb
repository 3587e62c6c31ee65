' Written for part 010 from ModelView.ActorFilters.vb's calls: the row view registered for each actor key value
' (TryGetValue, TryAdd, enumerated as key/row pairs). Nothing in the first commit declares it.
Namespace DataModelView
    Friend NotInheritable Class ActorRowViewCollection
        Inherits Dictionary(Of Integer, RowView)

        ''' <summary>
        ''' Adds the row under the key unless the key is taken; returns whether it was added.
        ''' </summary>
        Friend Function TryAdd(keyValue As Integer, row As RowView) As Boolean
            If Me.ContainsKey(keyValue) Then Return False
            Me.Add(keyValue, row)
            Return True
        End Function
    End Class
End Namespace
