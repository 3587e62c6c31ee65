' Keeps items in a ChainedDictionary under keys that a derived class computes from each item
' through GetKeyForItem, so callers work with items rather than key/value pairs.
' ChainedKeyedCollectionBase owns the dictionary and exposes lookup, counting and enumeration,
' while its mutating members stay protected. ChainedKeyedCollection makes Add, Remove and Clear
' public by forwarding to them. A capacity, when given, goes to the ChainedDictionary and sets its
' per-link size.
Namespace Collections

    Public MustInherit Class ChainedKeyedCollection(Of TKey, TItem)
        Inherits ChainedKeyedCollectionBase(Of TKey, TItem)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal capacity As Integer)
            MyBase.New(capacity)
        End Sub

        Public Overloads Sub Add(ByVal item As TItem)
            AddBase(item)
        End Sub

        Public Overloads Function Remove(ByVal key As TKey) As Boolean
            Return RemoveBase(key)
        End Function

        ''' <summary>
        ''' Removes whatever item is stored under this item's key, even if the stored item is a
        ''' different object.
        ''' </summary>
        Public Overloads Function Remove(ByVal item As TItem) As Boolean
            Return RemoveBase(GetKeyForItem(item))
        End Function

        Public Overloads Sub Clear()
            ClearBase()
        End Sub
    End Class

    Public MustInherit Class ChainedKeyedCollectionBase(Of TKey, TItem)
        Implements IEnumerable(Of TItem)

        ''' <summary>
        ''' Holds all items. Each entry's key is GetKeyForItem of its item, since AddBase and the
        ''' indexer setter both compute it that way.
        ''' </summary>
        Private cdKey As ChainedDictionary(Of TKey, TItem)

        ' You have to define this guy when you inherit the base class.

        Protected MustOverride Function GetKeyForItem(ByVal item As TItem) As TKey

        Protected Sub AddBase(ByVal item As TItem)

            ' ChainedDictionary.Add raises ArgumentException when an item with the same key is
            ' already anywhere in the chain.
            cdKey.Add(GetKeyForItem(item), item)

        End Sub

        ' new Remove method
        Protected Function RemoveBase(ByVal key As TKey) As Boolean

            Return cdKey.Remove(key)

        End Function

        Protected Function RemoveBase(ByVal item As TItem) As Boolean

            Return cdKey.Remove(GetKeyForItem(item))

        End Function


        ' new Clear method, clears the dictionary
        Protected Sub ClearBase()

            cdKey.Clear()

        End Sub

        ' the new lookup method
        Default Public Property Item(ByVal key As TKey) As TItem
            Get
                Return cdKey.Item(key)

            End Get
            Set(ByVal value As TItem)
                ' The key argument is ignored. The item is stored under its own computed key,
                ' replacing any item with that key or adding a new one.
                cdKey.Item(GetKeyForItem(value)) = value

            End Set
        End Property

        Public Function TryGetItem(ByVal key As TKey, ByRef item As TItem) As Boolean
            Return cdKey.TryGetValue(key, item)
        End Function

        ' We can also include a Contains method, since we elected to use the
        ' Dictionary key lookup functionality. This also has the nice side effect
        ' of making the lookup faster.
        Public ReadOnly Property Contains(ByVal item As TItem) As Boolean
            Get
                ' Only the computed key is checked, so a different item with the same key counts
                ' as contained.
                Return cdKey.ContainsKey(GetKeyForItem(item))
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal key As TKey) As Boolean
            Get
                Return cdKey.ContainsKey(key)
            End Get
        End Property

        Public ReadOnly Property ContainsKey(ByVal key As TKey) As Boolean
            Get
                Return cdKey.ContainsKey(key)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return cdKey.Count
            End Get
        End Property

        'Returns the first item in the collection
        Public ReadOnly Property First() As TItem
            Get
                ' Gives the default of TItem when empty, otherwise the first item met in chain
                ' order.
                Return cdKey.FirstValue
            End Get
        End Property

#Region " IEnumerable(Of TItem) Interface Support "

        Public Function GetEnumerator() As IEnumerator(Of TItem) Implements IEnumerable(Of TItem).GetEnumerator
            Return New ChainedKeyedCollectionEnumerator(Of TKey, TItem)(cdKey)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#End Region

#Region " Constructors "
        Public Sub New()

            cdKey = New ChainedDictionary(Of TKey, TItem)

        End Sub

        Public Sub New(ByVal capacity As Integer)
            ' The capacity becomes the per-link size, reduced by FindMinLargerProd when it is
            ' above 4000.
            cdKey = New ChainedDictionary(Of TKey, TItem)(capacity)

        End Sub
#End Region
    End Class

End Namespace
