Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace Query
''' <summary>
''' This structure provides a readonly container for RowCollection
''' </summary>
Public Class RowReadOnlyCollection
    Implements IEnumerable(Of Row)
    Implements IEquatable(Of RowReadOnlyCollection)
    '''<deprecated since="1.15" comment="MakeFriend internal not exposed public"></deprecated>
    Friend ReadOnly Property Collection As RowCollection
    ''' <summary>
    ''' Create a read only list using an existing seed collection reference.
    ''' </summary>
    ''' <param name="seed">a identity collection to be used as seed for the
    ''' read collection.</param>
    Public Sub New(ByVal seed As RowCollection)
        ' Every member forwards to the seed passed in here. The view adds no checks or state of
        ' its own, so it reports whatever the seed holds when it is queried.
        Collection = seed
    End Sub

    ''' <summary>
    ''' Get a row instance corresponding to the given key from the
    ''' collection.
    ''' </summary>
    ''' <param name="key">The key of the row instance in the collection.</param>
    ''' <returns>The row having the given key; Nothing reference is key is
    ''' out of range.</returns>
    Default Public ReadOnly Property Item(key As RowKey) As Row
        Get
            ' Looks up by the key's raw Value, so any RowKey carrying the same Value reaches the
            ' same row.
            Return Collection.RowByKeyValue(key.Value)
        End Get
    End Property

    ''' <summary>
    ''' Gets a row instance based on a reference value from the collection.
    ''' </summary>
    ''' <param name="ref">the reference value outlining the row to access.
    ''' </param>
    ''' <returns>The row corresponding to the given references; Nothing if
    ''' the given reference is not associated to any context.</returns>
    Default Public ReadOnly Property Item(ref As ReferenceValue) As Row
        Get
            ' A reference is resolved only through its RowKeyValue. Any other part of the
            ' reference plays no part in the lookup.
            Return Collection.RowByKeyValue(ref.RowKeyValue)
        End Get
    End Property


    ''' <summary>
    ''' Determines whether or not a row with the passed key value exists in the
    ''' collection.
    ''' </summary>
    ''' <param name="keyValue">Row key value to locate in the collection; must
    ''' be specified as zero-based.</param>
    ''' <returns>True when a row instance having the given key exists in the
    ''' collection; False otherwise.</returns>
    Friend ReadOnly Property ContainsKeyValue(ByVal keyValue As Integer) As Boolean
        Get
            Return Collection.ContainsKey(keyValue)
        End Get
    End Property

    ''' <summary>
    ''' Determines whether or not a row with the passed key value exists in the
    ''' collection.
    ''' </summary>
    ''' <param name="item">A row instance to locate in the collection.
    ''' </param>
    ''' <returns>True when a row instance having the given key exists in the
    ''' collection; False otherwise.</returns>
    Public ReadOnly Property Contains(item As Row) As Boolean
        Get
            Return Collection.Contains(item)
        End Get
    End Property

    ''' <summary>
    ''' Determines whether or not a row with the passed key value exists in the
    ''' collection.
    ''' </summary>
    ''' <param name="item">A row key to be located in the collection.
    ''' </param>
    ''' <returns>True when a row instance having the given key exists in the
    ''' collection; False otherwise.</returns>
    Public ReadOnly Property Contains(item As RowKey) As Boolean
        Get
            Return Collection.Contains(item)
        End Get
    End Property

    ''' <summary>
    ''' Determines whether or not a row with the passed key value exists in the
    ''' collection.
    ''' </summary>
    ''' <param name="item">A row reference to be located in the collection.
    ''' </param>
    ''' <returns>True when a row instance having the given key exists in the
    ''' collection; False otherwise.</returns>
    Public ReadOnly Property Contains(item As ReferenceValue) As Boolean
        Get
            ' Matches by RowKeyValue alone, the same rule as the reference indexer, so this agrees
            ' with Item(ref).
            Return Collection.ContainsKey(item.RowKeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Get the number of rows in the collection.
    ''' </summary>
    ''' <returns>The number of rows within the containers. </returns>
    Public ReadOnly Property Count As Integer
        Get
            Return Collection.Count
        End Get
    End Property

    ''' <summary>
    ''' Get the first row in the collection
    ''' </summary>
    Public ReadOnly Property First As Row
        Get
            ' Count is checked first so an empty collection returns Nothing instead of depending
            ' on what the seed's First does when empty.
            If Collection.Count > 0 Then
                Return Collection.First
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets a row collection made of the rows that appears in both given
    ''' collections.
    ''' </summary>
    ''' <param name="other">The collection to intersect with the current one.
    ''' </param>
    ''' <returns>A row collection that is the intersection of both collections.
    ''' </returns>
    Public Function GetIntersection(other As RowReadOnlyCollection) As RowCollection
        ' The result is a RowCollection, not a read-only view. Other is dereferenced, so passing
        ' Nothing throws NullReferenceException.
        Return Collection.GetIntersection(other.Collection)
    End Function


    ''' <summary>
    ''' Gets the set a list of actor keys associated to this list of records.
    ''' </summary>
    Public Function ActorKeys() As Actor3DKeyCollection
        Return Collection.ActorKeys
    End Function

    ''' <summary>
    ''' Gets the table collection corresponding to the tables to which each
    ''' row belongs to.
    ''' </summary>
    Public Function GetApplicableTables() As TableCollection
        Return Collection.GetApplicableTables
    End Function

    Public Function GetReferences() As ReferenceValueList
        Return Collection.GetReferences
    End Function

    '''<summary>
    ''' Gets a clone of this collection, new row instances will be created
    ''' accordingly.
    ''' </summary>
    ''' <returns>A clone of the collection.</returns>
    Public Function Clone() As RowReadOnlyCollection
        ' The cloned seed is wrapped in a new view, so callers still get only read access.
        Return New RowReadOnlyCollection(Collection.Clone)
    End Function

    Public Overloads Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
        Return Collection.GetEnumerator()
    End Function

    ''' <summary>
    ''' The non-generic enumerator delegates to the generic one, so both walk the seed in the same
    ''' order.
    ''' </summary>
    Public Overloads Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Tests whether or not the given object can be considered as equal to
    ''' the current one.
    ''' </summary>
    ''' <param name="obj">The object to be tested.</param>
    ''' <returns>True if the objects content is equivalent; false otherwise.
    ''' </returns>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' TypeOf is False for Nothing and for other types, so those return False before the typed
        ' overload runs.
        If Not TypeOf obj Is RowReadOnlyCollection Then Return False
        Return Equals(DirectCast(obj, RowReadOnlyCollection))
    End Function

    ''' <summary>
    ''' Tests whether or not the given object can be considered as equal to
    ''' the current one.
    ''' </summary>
    ''' <param name="other">The identifier to be tested.</param>
    ''' <returns>True if the objects content is equivalent; false otherwise.
    ''' </returns>
    Public Overloads Function Equals(other As RowReadOnlyCollection) As Boolean _
        Implements IEquatable(Of RowReadOnlyCollection).Equals
        ' Equality means same count and every key value of this collection found in other. Order
        ' is ignored, so rows keyed {1, 2} equal rows keyed {2, 1}.
        If other.Count <> Count Then Return False
        ' Declared outside Try so Finally can dispose it after an early Return or an exception
        ' from a lookup.
        Dim iterator As IEnumerator(Of Row) = Nothing
        Try
            iterator = GetEnumerator()
            Do While iterator.MoveNext
                Dim row = iterator.Current
                ' Compared by key value, not by row instance, so a cloned collection whose rows
                ' have the same keys still counts as equal.
                If Not other.ContainsKeyValue(row.KeyValue) Then Return False
            Loop
        Finally
            If Not iterator Is Nothing Then
                iterator.Dispose()
            End If
        End Try
        Return True
    End Function

End Class
End Namespace
