' Exposes a group column collection for reading only. Every lookup, count, first-item read and
' enumeration is forwarded to the wrapped collection at the moment it is called, and no member
' here adds or removes columns. Columns are found by IdentityKey, and one overload accepts an
' identity and uses its key.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' Read access to an underlying group column collection.
    ''' </summary>
    Public Class RowViewGroupColumnReadOnlyCollection
        Implements IEnumerable(Of RowViewGroupColumn)

        ''' <summary>
        ''' Set once by the constructor and read by every member, so a Nothing seed makes each later
        ''' call fail with a null reference.
        ''' </summary>
        Private _parent As RowViewGroupColumnCollection

        Sub New(seed As RowViewGroupColumnCollection)
            _parent = seed
        End Sub

        Default Public ReadOnly Property Item(key As IdentityKey) As RowViewGroupColumn
            Get
                Return _parent.Item(key)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return _parent.Count
            End Get
        End Property

        Public ReadOnly Property First() As RowViewGroupColumn
            Get
                Return _parent.First
            End Get
        End Property

        Public Function Contains(key As IdentityKey) As Boolean
            Return _parent.ContainsKey(key)
        End Function

        Public Function TryGetItem(identity As IdentityBase, ByRef column As RowViewGroupColumn) As Boolean
            ' Delegates to the key overload, so both overloads give the same result. The identity
            ' must not be Nothing because its Key is read before any lookup.
            Return TryGetItem(identity.Key, column)
        End Function

        Public Function TryGetItem(key As IdentityKey, ByRef column As RowViewGroupColumn) As Boolean
            ' The Boolean result and the out column both come straight from the wrapped
            ' collection's TryGetItem.
            Return _parent.TryGetItem(key, column)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of RowViewGroupColumn) Implements IEnumerable(Of RowViewGroupColumn).GetEnumerator
            Return _parent.GetEnumerator
        End Function

        ''' <summary>
        ''' The non-generic enumeration reuses the generic enumerator, so both yield the same
        ''' columns in the same order.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

End Namespace
