' Gives read-only access to a group collection keyed by GroupKey. Lookups, count, first item and
' enumeration are all forwarded to the wrapped collection when called, and nothing here changes
' it. Unlike the column wrapper, lookup is by key only, with no overload that takes an identity.
Namespace DataModelView

    ''' <summary>
    ''' Read access to an underlying grouped view.
    ''' </summary>
    Public Class RowViewGroupReadOnlyCollection
        Implements IEnumerable(Of RowViewGroup)

        ''' <summary>
        ''' Holds the wrapped collection from construction on. All reads go to it at call time, so a
        ''' Nothing seed only fails when a member is used.
        ''' </summary>
        Private _parent As RowViewGroupCollection

        ''' <summary>
        ''' Create a new RowViewGroupReadOnlyCollection wrapping the supplied RowViewGroupCollection.
        ''' </summary>
        ''' <param name="seed">The collection to be wrapped.</param>
        Sub New(seed As RowViewGroupCollection)
            _parent = seed
        End Sub

        Default Public ReadOnly Property Item(key As Identification.GroupKey) As RowViewGroup
            Get
                Return _parent.Item(key)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return _parent.Count
            End Get
        End Property

        Public ReadOnly Property First() As RowViewGroup
            Get
                Return _parent.First
            End Get
        End Property

        Public Function Contains(key As Identification.GroupKey) As Boolean
            Return _parent.ContainsKey(key)
        End Function

        ''' <summary>
        ''' The result and out value come straight from the wrapped collection's TryGetItem. The out
        ''' parameter is named column, but it receives a group.
        ''' </summary>
        Public Function TryGetItem(key As Identification.GroupKey, ByRef column As RowViewGroup) As Boolean
            Return _parent.TryGetItem(key, column)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of RowViewGroup) Implements IEnumerable(Of RowViewGroup).GetEnumerator
            Return _parent.GetEnumerator
        End Function

        ''' <summary>
        ''' The non-generic enumeration reuses the generic enumerator, so both yield the same groups
        ''' in the same order.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

End Namespace
