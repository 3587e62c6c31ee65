' Stores row group columns keyed by the key of each column's identity, and offers a read-only view
' over such a store. GroupColumnReadOnlyCollection keeps a reference to the collection it is given
' rather than its own copy of the items, so later additions or removals in that collection show
' through the view. The view itself offers lookup, counting and enumeration but no way to change
' the collection.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Query
    Public NotInheritable Class GroupColumnCollection
        Inherits ChainedKeyedCollection(Of IdentityKey, RowGroupColumn)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The key comes from the column's identity, so lookups in both classes take an IdentityKey
        ''' rather than the column itself.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(item As RowGroupColumn) As IdentityKey
            Return item.Identity.Key
        End Function
    End Class

    Public Class GroupColumnReadOnlyCollection
        Implements IEnumerable(Of RowGroupColumn)

        Private _baseCollection As GroupColumnCollection

        Public Sub New(seed As GroupColumnCollection)
            _baseCollection = seed
        End Sub

        Default Public ReadOnly Property Item(key As IdentityKey) As RowGroupColumn
            Get
                Return _baseCollection(key)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _baseCollection.Count
            End Get
        End Property

        Public ReadOnly Property First As RowGroupColumn
            Get
                Return _baseCollection.First
            End Get
        End Property

        ''' <summary>
        ''' Checks by key through ContainsKey rather than by comparing column objects.
        ''' </summary>
        Public Function Contains(key As IdentityKey) As Boolean
            Return _baseCollection.ContainsKey(key)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of RowGroupColumn) Implements IEnumerable(Of RowGroupColumn).GetEnumerator
            Return _baseCollection.GetEnumerator
        End Function

        ''' <summary>
        ''' Forwards to the generic enumerator so both interfaces walk the same sequence.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
