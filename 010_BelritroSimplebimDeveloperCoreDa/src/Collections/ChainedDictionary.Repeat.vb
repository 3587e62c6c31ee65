Namespace Collections
#Disable Warning DW1006 ' Do Not Preface Descriptive Type Names With Collection Type Names
''' <summary>
''' Represents a collection of keys and values. For large collections (count>4000) use this to avoid LOH fragmentation
''' </summary>
''' <typeparam name="TKey">The type of the key (wenn two keys have the same hash code, 
''' the comparer function must compare them for inequality.</typeparam>
''' <typeparam name="TValue">The type of the value.</typeparam>
''' <seealso cref="System.Collections.Generic.IDictionary(Of TKey, TValue)" />
Partial Public Class ChainedDictionary(Of TKey, TValue)
#Enable Warning DW1006 ' Do Not Preface Descriptive Type Names With Collection Type Names
    Implements IDictionary(Of TKey, TValue)

    ''' <summary>
    ''' When True, Add_Unsafe gives new links this link's _maxCount.
    ''' </summary>
    Private _hasCapacity As Boolean
    Private Const DefaultMaxCount = 4000
    Private _maxCount As Integer
#Disable Warning RSENH05 ' Private Fields are Initialized with Default Expressions
    Private _dictionary As Dictionary(Of TKey, TValue)
#Enable Warning RSENH05 ' Private Fields are Initialized with Default Expressions
    ''' <summary>
    ''' Stays Nothing until this link is full, and is created by Add_Unsafe.
    ''' </summary>
    Private _next As ChainedDictionary(Of TKey, TValue)

    ''' <summary>
    ''' Splits a capacity above _maxCount into equal parts that each stay strictly below _maxCount,
    ''' using the smallest divisor from 2 upwards. For example, with _maxCount 4000, capacity 10000
    ''' gives divisor 3 and 3334. Capacity 8000 also needs divisor 3, because 4000 is not below the
    ''' limit, and gives 2667. Capacities up to _maxCount come back unchanged.
    ''' </summary>
    Private Function GetLinkCapacity(ByVal capacity As Integer) As Integer
        If capacity > _maxCount Then
            Dim divisor = 2
            While Math.Ceiling(capacity / divisor) >= _maxCount
                divisor += 1
            End While
            Return CInt(Math.Ceiling(capacity / divisor))
        End If
        Return capacity
    End Function


#Disable Warning RS0005 ' Do not use generic CodeAction.Create to create CodeAction
    ''' <summary>
    ''' Gets or sets the element with the specified key.
    ''' </summary>
    ''' <param name="key"> The key of the element to get or set.</param>
    ''' <returns>
    ''' The element with the specified key.
    ''' </returns>
    ''' <exception cref="ArgumentNullException">key is null.</exception>
    ''' <exception cref = "KeyNotFoundException">The property is retrieved and key is not found.</exception>
    Default Public Property Item(key As TKey) As TValue Implements IDictionary(Of TKey, TValue).Item
#Enable Warning RS0005 ' Do not use generic CodeAction.Create to create CodeAction
        Get
            Dim value As TValue
            If _dictionary.TryGetValue(key, value) Then
                Return value
            End If
            If _next Is Nothing Then
                ' TryGetValue has already failed here, so this indexer read only raises
                ' KeyNotFoundException from the last link.
                Return _dictionary(key)
            End If
            Return _next(key)
        End Get
        Set(value As TValue)
            ' A key that no earlier link holds ends up in the last link, which adds it through the
            ' Dictionary indexer without the _maxCount test that Add applies. The ContainsKey
            ' check below must come before passing on, so an existing key is updated in the link
            ' that holds it and never duplicated further down.
            If _next Is Nothing Then
                _dictionary(key) = value
            ElseIf _dictionary.ContainsKey(key) Then
                _dictionary(key) = value
            Else
                _next(key) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the value associated with the specified key.
    ''' </summary>
    ''' <param name="key">The key whose value to get.</param>
    ''' <param name="value">When this method returns, the value associated with the specified key, if the
    ''' key is found; otherwise, the default value for the type of the <paramref name="value" />
    ''' parameter. This parameter is passed uninitialized.</param>
    ''' <returns>
    ''' true if the object that implements <see cref="T:System.Collections.Generic.IDictionary`2" /> contains
    ''' an element with the specified key; otherwise, false.
    ''' </returns>
    ''' <exception cref="T:System.ArgumentNullException">key is null.</exception>
    Public Function TryGetValue(key As TKey, ByRef value As TValue) As Boolean Implements IDictionary(Of TKey, TValue).TryGetValue
        ' A failed TryGetValue sets value to its default; the next link overwrites it if it finds
        ' the key.
        If _dictionary.TryGetValue(key, value) Then
            Return True
        End If
        If _next Is Nothing Then
            Return False
        End If
        Return _next.TryGetValue(key, value)
    End Function

    ''' <summary>
    ''' Removes the value with the specified key from the
    ''' <see cref="T:System.Collections.Generic.IDictionary`2" />.
    ''' </summary>
    ''' <param name="key">The key of the element to remove.</param>
    ''' <returns>
    ''' true if the element is successfully removed; otherwise, false.  This method also returns false
    ''' if <paramref name="key" /> was not found in the original <see cref="T:System.Collections.Generic.Dictionary`2" />.
    ''' </returns>
    ''' <exception cref="T:System.ArgumentNullException">key is null.</exception>
    ''' <exception cref="T:System.NotSupportedException">The <see cref="T:System.Collections.Generic.IDictionary`2" /> is read-only.</exception>
    Public Function Remove(key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).Remove
        ' The search stops at the first link that removes the key. An emptied link stays in the
        ' chain.
        If _dictionary.Remove(key) Then
            Return True
        End If
        If _next Is Nothing Then
            Return False
        End If
        Return _next.Remove(key)
    End Function

    ''' <summary>
    ''' Adds an element with the provided key and value to the
    ''' <see cref="T:System.Collections.Generic.IDictionary`2" />.
    ''' </summary>
    ''' <param name="key">The object to use as the key of the element to add.</param>
    ''' <param name="value">The object to use as the value of the element to add.</param>
    ''' <exception cref="T:System.ArgumentNullException">key is null.</exception>
    ''' <exception cref="T:System.ArgumentException">An element with the same key already exists in the
    ''' <see
    '''     cref="T:System.Collections.Generic.IDictionary`2" />
    '''  .</exception>
    ''' <exception cref="T:System.NotSupportedException">The <see cref="T:System.Collections.Generic.IDictionary`2" /> is read-only.</exception>
    Public Sub Add(key As TKey, value As TValue) Implements IDictionary(Of TKey, TValue).Add
        ' ContainsKey walks every link, because Dictionary.Add on the receiving link would not see
        ' a key held in another link.
        If ContainsKey(key) Then
            Throw New ArgumentException("ColdictionaryContainsakeyalreadyingkey")
        End If
        Add_Unsafe(key, value)
    End Sub

#Disable Warning RS0005 ' Do not use generic CodeAction.Create to create CodeAction
    ''' <summary> If you are sure, that the key ist not already added, then you can
    ''' use this function. This is save to use.</summary>
    ''' <param name="key">The object to use as the key of the element to add.</param>
    ''' <param name="value">The object to use as the value of the element to add.</param>
    Public Sub AddUnsafe(key As TKey, value As TValue)
#Enable Warning RS0005 ' Do not use generic CodeAction.Create to create CodeAction
        ' The caller must make sure the key is absent from the whole chain. A duplicate in the
        ' receiving link's Dictionary throws ArgumentException, but a duplicate held in another
        ' link is stored a second time, and later lookups find only the copy in the earlier link.
        Add_Unsafe(key, value)
    End Sub

    ''' <summary>
    ''' Fills this link until it holds _maxCount entries, then passes the entry down the chain,
    ''' creating the next link only when it is needed. A slot freed by Remove in an earlier link is
    ''' filled again first, so entries do not stay in insertion order across links. For example,
    ''' with _maxCount 4000 the 4001st new key starts the second link.
    ''' </summary>
    Private Sub Add_Unsafe(key As TKey, value As TValue)
        If _dictionary.Count < _maxCount Then
            _dictionary.Add(key, value)
        Else
            If _next Is Nothing Then
                ' With _hasCapacity set, each new link gets the same _maxCount as this one;
                ' otherwise the parameterless constructor decides it.
                If _hasCapacity Then
                    _next = New ChainedDictionary(Of TKey, TValue)(_maxCount)
                Else
                    _next = New ChainedDictionary(Of TKey, TValue)
                End If
            End If
            _next.Add_Unsafe(key, value)
        End If
    End Sub

    ''' <summary>
    ''' Determines whether the <see cref="T:System.Collections.Generic.IDictionary`2" /> contains an element
    ''' with the specified key.
    ''' </summary>
    ''' <param name="key">The key to locate in the
    ''' <see
    '''     cref="T:System.Collections.Generic.IDictionary`2" />
    '''  .</param>
    ''' <returns>
    ''' true if the <see cref="T:System.Collections.Generic.IDictionary`2" /> contains an element with
    ''' the key; otherwise, false.
    ''' </returns>
    ''' <exception cref="T:System.ArgumentNullException">key is null.</exception>
    Public Function ContainsKey(key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).ContainsKey
        If _dictionary.ContainsKey(key) Then
            Return True
        End If
        If _next Is Nothing Then
            Return False
        End If
        Return _next.ContainsKey(key)
    End Function

#Disable Warning RS0005 ' Do not use generic CodeAction.Create to create CodeAction
    ''' <summary>
    ''' Gets an <see cref="T:System.Collections.Generic.ICollection`1" /> containing the values in the
    ''' <see
    '''     cref="T:System.Collections.Generic.IDictionary`2" />
    '''  .
    ''' </summary>
    ''' <returns>
    ''' An <see cref="T:System.Collections.Generic.ICollection`1" /> containing the values in the
    ''' object that implements <see cref="T:System.Collections.Generic.IDictionary`2" />.
    ''' </returns>
    Public ReadOnly Property Values As ICollection(Of TValue) Implements IDictionary(Of TKey, TValue).Values
#Enable Warning RS0005 ' Do not use generic CodeAction.Create to create CodeAction
        Get
            ' With one link, the live value collection of the Dictionary is returned. With more
            ' links, a new ChainedList is filled, so that result is a snapshot and does not follow
            ' later changes.
            If _next Is Nothing Then
                Return _dictionary.Values
            Else
                Dim list As New ChainedList(Of TValue)()
                CollectValues(list)
                Return list
            End If
        End Get
    End Property

    Private Sub CollectValues(ByVal list As ChainedList(Of TValue))
        For Each value In _dictionary.Values
            list.Add(value)
        Next
        If _next IsNot Nothing Then
            _next.CollectValues(list)
        End If
    End Sub

    ''' <summary>
    ''' Gets an <see cref="T:System.Collections.Generic.ICollection`1" /> containing the keys of the
    ''' <see
    '''     cref="T:System.Collections.Generic.IDictionary`2" />
    '''  .
    ''' </summary>
    ''' <returns>
    ''' An <see cref="T:System.Collections.Generic.ICollection`1" /> containing the keys of the object that
    ''' implements <see cref="T:System.Collections.Generic.IDictionary`2" />.
    ''' </returns>
    Public ReadOnly Property Keys As ICollection(Of TKey) Implements IDictionary(Of TKey, TValue).Keys
        Get
            ' As with Values, this is a live view for a single link and a filled snapshot
            ' otherwise.
            If _next Is Nothing Then
                Return _dictionary.Keys
            Else
                Dim list As New ChainedList(Of TKey)()
                CollectKeys(list)
                Return list
            End If
        End Get
    End Property

    Private Sub CollectKeys(ByVal list As ChainedList(Of TKey))
        For Each key In _dictionary.Keys
            list.Add(key)
        Next
        If _next IsNot Nothing Then
            _next.CollectKeys(list)
        End If
    End Sub

    ''' <summary>Removes all items from the <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />.</summary>
    ''' <exception cref="T:System.NotSupportedException">The <see cref="T:System.Collections.Generic.ICollection`1" /> is read-only.</exception>
    Public Sub Clear() Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Clear
        ' Later links are cleared and dropped, so the chain is back to a single link.
        _dictionary.Clear()
        If _next IsNot Nothing Then
            _next.Clear()
            _next = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Removes the first occurrence of a specific object from the
    ''' <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />
    ''' .
    ''' </summary>
    ''' <param name="item">The object to remove from the
    ''' <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />
    ''' .</param>
    ''' <returns>
    ''' true if <paramref name="item" /> was successfully removed from the
    ''' <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />
    ''' . This method also returns false if <paramref name="item" /> is not
    ''' found in the original <see cref="T:System.Collections.Generic.ICollection`1" />.
    ''' </returns>
    ''' <exception cref="T:System.NotSupportedException">The <see cref="T:System.Collections.Generic.ICollection`1" /> is read-only.</exception>
    Public Function Remove(item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Remove
        ' Matches key and value together, link by link, as Contains does.
        If CType(_dictionary, ICollection(Of KeyValuePair(Of TKey, TValue))).Remove(item) Then
            Return True
        End If
        If _next Is Nothing Then
            Return False
        End If
        Return _next.Remove(item)
    End Function

    ''' <summary>
    ''' Copies the elements of the <see cref="T:System.Collections.Generic.ICollection`1" /> to an
    ''' <see
    '''     cref="T:System.Array" />
    ''' , starting at a particular index.
    ''' </summary>
    ''' <param name="array">The one-dimensional <see
    '''     cref="T:System.Array" />
    '''  that is the destination of the elements copied from
    ''' <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />
    ''' . The <see cref="T:System.Array" /> must have zero-based
    ''' indexing.</param>
    ''' <param name="arrayIndex">The zero-based index in <paramref name="array" /> at which copying begins.</param>
    ''' <exception cref="T:System.ArgumentOutOfRangeException">
    ''' arrayIndex is less than 0. -or- arrayIndex is equal to or
    ''' greater than the length of <paramref name="array" />.
    ''' </exception>
    ''' <exception cref="T:System.ArgumentException">
    ''' The number of elements in the source <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />
    '''  is
    ''' greater than the available space from <paramref name="arrayIndex" /> to the end of the destination
    ''' <paramref name="array" />.
    ''' </exception>
    ''' <exception cref="T:System.ArgumentNullException">array is null.</exception>
    Public Sub CopyTo(array As KeyValuePair(Of TKey, TValue)(), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).CopyTo
        ' Each link writes its own entries, and the next link continues right after them. For
        ' example, from arrayIndex 10 with 4000 entries in this link, the next link starts at
        ' 4010. The Dictionary checks space only for this link's entries, so a too-short array can
        ' throw after earlier links have already written.
        CType(_dictionary, 
            ICollection(Of KeyValuePair(Of TKey, TValue))).CopyTo(array, arrayIndex)
        If _next IsNot Nothing Then
            _next.CopyTo(array, arrayIndex + _dictionary.Count)
        End If
    End Sub

    ''' <summary>
    ''' Adds an item to the <see cref="T:System.Collections.Generic.ICollection`1" />.
    ''' </summary>
    ''' <param name="item">The object to add to the
    ''' <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />
    ''' .</param>
    ''' <exception cref="T:System.ArgumentException">An element with the same key already exists in the
    ''' <see
    '''     cref="T:System.Collections.Generic.IDictionary`2" />
    '''  .</exception>
    ''' <exception cref="T:System.NotSupportedException">The <see cref="T:System.Collections.Generic.ICollection`1" /> is read-only.</exception>
    ''' <exception cref="T:System.ArgumentNullException">key is null.</exception>
    Public Sub Add(item As KeyValuePair(Of TKey, TValue)) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Add
        Add(item.Key, item.Value)
    End Sub

    ''' <summary>
    ''' Determines whether the <see cref="T:System.Collections.Generic.ICollection`1" /> contains a
    ''' specific value.
    ''' </summary>
    ''' <param name="item">The object to locate in the
    ''' <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />
    ''' .</param>
    ''' <returns>
    ''' true if <paramref name="item" /> is found in the
    ''' <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />
    ''' ; otherwise, false.
    ''' </returns>
    ''' <exception cref="T:System.ArgumentNullException">key is null.</exception>
    Public Function Contains(item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Contains
        ' Matches key and value together, link by link.
        If CType(_dictionary, ICollection(Of KeyValuePair(Of TKey, TValue))).Contains(item) Then
            Return True
        End If
        If _next Is Nothing Then
            Return False
        End If
        Return _next.Contains(item)
    End Function

#Disable Warning RS0005 ' Do not use generic CodeAction.Create to create CodeAction
    ''' <summary>
    ''' Gets the number of elements contained in the <see cref="T:System.Collections.Generic.ICollection`1" />
    ''' .
    ''' </summary>
    ''' <returns>
    ''' The number of elements contained in the
    ''' <see
    '''     cref="T:System.Collections.Generic.ICollection`1" />
    ''' .
    ''' </returns>
    Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Count
#Enable Warning RS0005 ' Do not use generic CodeAction.Create to create CodeAction
        Get
            ' Walks every link, so the cost grows with the number of links.
            Dim count_ = 0
            AddCount(count_)
            Return count_
        End Get
    End Property

    Private Sub AddCount(ByRef total As Integer)
        total += _dictionary.Count
        If _next IsNot Nothing Then
            _next.AddCount(total)
        End If
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the
    ''' <see cref="T:System.Collections.Generic.ICollection`1" />
    ''' is read-only.
    ''' </summary>
    ''' <returns>
    ''' true if the <see cref="T:System.Collections.Generic.ICollection`1" /> is read-only; otherwise, false.
    ''' </returns>
    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets the first value. O(1)
    ''' </summary>
    Public ReadOnly Property FirstValue As TValue
        Get
            ' An empty collection yields Nothing, the default of TValue. First means first in
            ' enumeration order, which starts with this link's Dictionary.
            If Count = 0 Then
                Return Nothing
            End If
            For Each item In Me
                Return item.Value
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the first key. O(1)
    ''' </summary>
    Public ReadOnly Property FirstKey As TKey
        Get
            ' An empty collection yields Nothing, the default of TKey.
            If Count = 0 Then
                Return Nothing
            End If
            For Each item In Me
                Return item.Key
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Trims the excess unused capacity
    ''' </summary>
    Public Sub TrimExcess()
        ' A new Dictionary sized to the current count holds no spare buckets and then replaces the
        ' old one. Each link is trimmed in turn.
        Dim dictionary = New Dictionary(Of TKey, TValue)(_dictionary.Count)
        For Each value In _dictionary
            dictionary.Add(value.Key, value.Value)
        Next
        _dictionary = dictionary
        If _next IsNot Nothing Then
            _next.TrimExcess()
        End If
    End Sub

    ''' <summary>
    ''' Gets the maximum length of the chain
    ''' </summary>
    Friend Function GetMaxLinkCount() As Integer
        Return 4000
    End Function

    ''' <summary>
    ''' Returns an enumerator that iterates through the collection.
    ''' </summary>
    ''' <returns>
    ''' A <see cref="T:System.Collections.Generic.IEnumerator`1" /> that can be used to iterate through the
    ''' collection.
    ''' </returns>
    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue)) Implements IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator
        Return New ChainedDictionaryEnumerator(Of TKey, TValue)(Me)
    End Function

    ''' <summary>
    ''' Returns an enumerator that iterates through a collection.
    ''' </summary>
    ''' <returns>
    ''' An <see cref="T:System.Collections.IEnumerator" /> object that can be used to iterate through the
    ''' collection.
    ''' </returns>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Returns only this link's entries; HasNext and NextLink lead on to the following links.
    ''' </summary>
    Friend Function GetLinkEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue))
        Return _dictionary.GetEnumerator()
    End Function

    Friend ReadOnly Property HasNext() As Boolean
        Get
            Return _next IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property NextLink() As ChainedDictionary(Of TKey, TValue)
        Get
            Return _next
        End Get
    End Property

End Class
End Namespace
