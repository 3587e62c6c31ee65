Namespace Collections

    ''' <summary>
    ''' Represents an ascending ordered collection of key/value pairs that is optimized to
    ''' retrieve values by using the key beased on a binary search algorithm
    ''' </summary>
    ''' <remarks></remarks>
Public MustInherit Class ChainedAscKeyDictionary(Of TValue)
    Implements IEnumerable(Of TValue), IDisposable


    'Represents the list being used to store values
    Private _chainList As ChainedList(Of TValue)
    'Represents the last key value
    Private _lastKeyValue As Integer
    'Indicates if dispose has been invoked
    Private _disposed As Boolean

    ''' <summary>
    ''' Gets the KeyValue of a given item
    ''' </summary>
    ''' <param name="item">The item to recover the keyValue from</param>
    ''' <returns>The key value associated to the current item</returns>
    ''' <remarks></remarks>
    Protected MustOverride Function GetKeyValue(ByVal item As TValue) As Integer
    ''' <summary>
    ''' Allows the implementing class to free unused memory
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub TrimExcess()
        Me._chainList.TrimExcess()
    End Sub

    ''' <summary>
    ''' Adds a <paramref name="item"/> to the collection, ensuring that its key value
    ''' is greater than the current last key value
    ''' </summary>
    ''' <param name="item">The item to add to the collection</param>
    ''' <exception cref="System.ArgumentNullException">If item is nothing</exception>
    ''' <exception cref="System.ArgumentException">If item's key value is lower than the current last key value</exception>
    ''' <remarks></remarks>
    Public Sub Add(ByVal item As TValue)
        If item Is Nothing Then Throw New ArgumentNullException("item", "Can't add a null item")

        Dim keyValue As Integer = GetKeyValue(item)

        ' Keys must be strictly greater than the last key, so duplicates are rejected.
        ' _lastKeyValue starts at 0, so the first key must be at least 1.
        If keyValue <= _lastKeyValue Then _
            Throw New ArgumentException("The key value of the item to add should be greater than the current last key value")

        Me._chainList.Add(item)
        ' The last key is recorded only after the item is stored, so an insert that throws leaves
        ' it unchanged.
        Me._lastKeyValue = keyValue
    End Sub

    '''<summary>
    ''' Gets the number of elements actually contained in this collection
    ''' </summary>
    ''' <value></value>
    ''' <returns>The number of elements actually contained in the collection</returns>
    Public ReadOnly Property Count() As Integer
        Get
            Return Me._chainList.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets the item assoctiated with <paramref name="keyValue"/>
    ''' </summary>
    ''' <param name="keyValue">The key whose value to get</param>
    ''' <value></value>
    ''' <returns>The item assoctiated with the specified value</returns>
    Default Public Property Item(ByVal keyValue As Integer) As TValue
        Get
            Return GetValue(keyValue)
        End Get
        Set(ByVal value As TValue)
            ' The keyValue argument is ignored and the key is taken from the item itself. Only an
            ' item whose key is already stored is replaced, and otherwise nothing changes and no
            ' error is raised.
            SetValue(value)
        End Set
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the key exists in the collection
    ''' </summary>
    ''' <param name="keyValue">The Key value to determine whether the collection contains.</param>
    ''' <value></value>
    ''' <returns>true if collection contains an element with the specified key value; otherwise, false.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ContainsKey(ByVal keyValue As Integer) As Boolean
        Get
            ' A missing key is detected through GetValue returning Nothing, so this relies on
            ' stored items never being Nothing. Add rejects Nothing for that reason.
            Return Not Item(keyValue) Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Removes the item having <paramref name="keyValue"/> from collection if found
    ''' </summary>
    ''' <param name="keyValue">The element to remove</param>
    ''' <returns>True if found, otherwise false. This method also returns false if item was not found in the collection.</returns>
    ''' <remarks></remarks>
    Public Function Remove(ByVal keyValue As Integer) As Boolean
        Dim index As Integer = GetKeyIndex(keyValue)

        If index = -1 Then Return False
        ' RemoveAt keeps the remaining items in ascending order. A gap in the middle turns off the
        ' offset shortcut and lookups fall back to the binary search.
        Me._chainList.RemoveAt(index)
        Return True
    End Function


    ''' <summary>
    ''' Removes all elements from the collection.
    ''' </summary>
    ''' <remarks>Count is set to 0, and references to other objects from elements of the collection are also released.</remarks>
    Public Sub Clear()
        ' _lastKeyValue is kept, so items added after clearing must still have keys above the
        ' highest key ever added.
        Me._chainList.Clear()
    End Sub

    ''' <summary>
    ''' Gets the item associated with the specified key value
    ''' </summary>
    ''' <param name="keyValue">The value of the key whose value to get</param>
    ''' <param name="item">When this method returns, contains the item associated with <paramref name="keyValue"/>. If value is not found, contains a null value.</param>
    ''' <returns> true if this item contains an item with the specified key value; otherwise, false.</returns>
    ''' <remarks></remarks>
    Public Function TryGetValue(ByVal keyValue As Integer, ByRef item As TValue) As Boolean
        Dim value As TValue = GetValue(keyValue)

        If value Is Nothing Then Return False

        ' On a miss item is not assigned and keeps the value the caller passed in.
        item = value
        Return True
    End Function

    ''' <summary>
    ''' Gets the item with specified key value
    ''' </summary>
    ''' <param name="keyValue">The key value of the item to get</param>
    ''' <returns>The item associated with the specified key value</returns>
    ''' <remarks></remarks>
    Private Function GetValue(ByVal keyValue As Integer) As TValue
        Dim index As Integer = GetKeyIndex(keyValue)
        If index = -1 Then Return Nothing
        Return _chainList(index)
    End Function

    ''' <summary>
    ''' Sets/Replaces an existing value associated to a specified key value
    ''' </summary>
    ''' <param name="item">The item to set/replace</param>
    ''' <returns>True if item is successfully replaced (key exists in the collection), otherwise false</returns>
    ''' <remarks></remarks>
    Private Function SetValue(ByVal item As TValue) As Boolean
        Dim index As Integer = GetKeyIndex(GetKeyValue(item))
        If index = -1 Then Return False
        Me._chainList(index) = item
        Return True
    End Function

    ''' <summary>
    ''' Gets the key index of a non empty collection 
    ''' </summary>
    ''' <param name="keyValue">The key value to find</param>
    ''' <returns>Key index if found; otherwise -1</returns>
    ''' <remarks></remarks>
    Private Function GetKeyIndex(ByVal keyValue As Integer) As Integer
        Dim mid As Integer
        Dim low As Integer
        Dim high As Integer
        Dim midItem As TValue
        Dim midKeyValue As Integer
        Dim itemCount As Integer = Me._chainList.Count

        'If list is empty then do nothing
        If itemCount = 0 Then Return -1

        ' The bounds are read from the stored items rather than _lastKeyValue, because Remove and
        ' Clear never lower _lastKeyValue and it can be above the last stored key.
        Dim firstKeyValue As Integer = GetKeyValue(Me._chainList.First)
        'Recover lastKeyValue from last item
        Dim lastKeyValue As Integer = GetKeyValue(Me._chainList(itemCount - 1))

        'If keys are continuous the index is the offset from the first key value
        If lastKeyValue - firstKeyValue + 1 = itemCount Then
            If keyValue < firstKeyValue Then Return -1
            If keyValue <= lastKeyValue Then Return keyValue - firstKeyValue
            Return -1
        End If

        low = 0
        high = itemCount - 1

        Do While (low <= high)
            ' low and high are valid indices, so the floor of their average lies between them. For
            ' example, low 0 and high 5 give mid 2.
            mid = CInt(Math.Floor((high + low) / 2))
            midItem = Me._chainList(mid)
            midKeyValue = GetKeyValue(midItem)

            If keyValue = midKeyValue Then
                ' key is found
                Return mid
            ElseIf keyValue < midKeyValue Then
                ' Keys above mid are all greater than keyValue here, so the upper half is dropped.
                high = mid - 1
            Else
                ' Keys below mid are all smaller than keyValue here, so the lower half is dropped.
                low = mid + 1
            End If
        Loop

        ' returns -1 if not found
        Return -1
    End Function

    ''' <summary>
    ''' Retrieves all the elements that match the conditions defined by the specified predicate.
    ''' </summary>
    ''' <param name="match">The Predicate(Of T) delegate that defines the conditions of the elements to search for.</param>
    ''' <returns>The chained list containing all the elements that match the conditions defined by the specified predicate, if found; otherwise, an empty chained list.</returns>
    ''' <exception cref="System.ArgumentNullException">match is null.</exception>
    ''' <remarks>The method performs a linear search therefore this method is an O(n) operation, where n is count.</remarks>
    Public Function FindAll(ByVal match As Predicate(Of TValue)) As ChainedList(Of TValue)
        Dim returnList As New ChainedList(Of TValue)

        ' Items are visited in ascending key order, so the result keeps that order.
        For Each item As TValue In Me
            If match(item) Then returnList.Add(item)
        Next

        Return returnList

    End Function


    ''' <summary>
    ''' Removes the first occurrence of a specific object from the chained key dictionary
    ''' </summary>
    ''' <param name="item">The element to remove</param>
    ''' <returns>True if found, otherwise false. This method also returns false if item was not found in the collection.</returns>
    ''' <remarks></remarks>
    Public Function Remove(ByVal item As TValue) As Boolean
        ' The match is made by key, so this removes whichever stored item has the same key, even
        ' if it is a different instance.
        Dim index As Integer = GetKeyIndex(GetKeyValue(item))
        If index = -1 Then Return False
        Me._chainList.RemoveAt(index)
        Return True
    End Function

    ''' <summary>
    ''' Returns a read-only System.Collections.Generic.IReadOnlyCollection(Of T) wrapper for the current collection.
    ''' </summary>
    ''' <returns></returns>
    Public Function AsReadOnly() As ChainedReadOnlyCollection(Of TValue)
        Return Me._chainList.AsReadOnly
    End Function

    ''' <summary>
    ''' Returns an enumarator that iterates throgh collection items
    ''' in from first(0) to last(Count-1)
    ''' </summary>
    ''' <returns>An enumerator for this collection</returns>
    Public Function GetEnumerator() As IEnumerator(Of TValue) Implements IEnumerable(Of TValue).GetEnumerator
        Return Me._chainList.GetEnumerator
    End Function

    ''' <summary>
    ''' Returns an enumarator that iterates throgh collection items
    ''' in from first(0) to last(Count-1)
    ''' </summary>
    ''' <returns>An enumerator for this collection</returns>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function

    ''' <summary>
    ''' Releases unmanaged and - optionally - managed resources.
    ''' </summary>
    ''' <param name="disposing">if true, places object marked to be dispose in
    ''' <paramref name="disposing"/>queue; otherwise, executes nothing</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Repeated calls do nothing more. Once _chainList is Nothing, every other member that uses
        ' it throws a NullReferenceException.
        If Not Me._disposed Then
            If disposing Then
                'Set large fields to null to free memory
                Me._chainList = Nothing
            End If
        End If

        'Set state to disposed
        Me._disposed = True
    End Sub

    ''' <summary>
    ''' Releases unmanaged and managed resources.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Instructs the garbage collector not to call the finalizer  
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

End Namespace
