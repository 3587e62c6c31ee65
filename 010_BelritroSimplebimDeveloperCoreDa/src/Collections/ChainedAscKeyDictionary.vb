Imports System.Runtime.CompilerServices

Namespace Collections
    ''' <summary>
    ''' Base class for specific dictionaries. Uses <see cref="ChainedList(Of T)"/> as an internal storage
    ''' for the items and utilizes ascending sort order and binary search to find the items based on integer identifier (key value).
    ''' Items must be added in ascending order of their identifiers.
    ''' Uses <see cref="ChainedReadOnlyCollection(Of T)"/> instead of
    ''' <see cref="System.Collections.ObjectModel.ReadOnlyCollection(Of T)"/> for read-only views.
    ''' <b>The items are expected to not be null.</b>
    ''' </summary>
    Public MustInherit Class ChainedAscKeyDictionary(Of TValue)
        Implements IEnumerable(Of TValue), IDisposable

        ''' <summary>
        ''' Kept in strictly ascending key order. FindIndex depends on this order. Add enforces it,
        ''' and ReplaceItem keeps it because a replacement has the same key.
        ''' </summary>
        Private items As ChainedList(Of TValue)
        ''' <summary>
        ''' The greatest key ever accepted by Add. It starts at zero, so the first key must be at
        ''' least 1. Remove does not lower it; only Clear resets it.
        ''' </summary>
        Private maxKeyValue As Integer
        Private disposed As Boolean

        ''' <summary>
        ''' Gets the key value of the item. Implemented in inheritor.
        ''' </summary>
        ''' <param name="item">the tested item</param>
        ''' <returns>the unique value.</returns>
        Protected MustOverride Function GetKeyValue(ByVal item As TValue) As Integer

        ''' <summary>
        ''' Triggers the <see cref="ChainedList(Of T).TrimExcess"/> method.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub TrimExcess()
            Me.items.TrimExcess()
        End Sub

        ''' <summary>
        ''' Adds the item, throws exception if the item is null or if its key value
        ''' is less than or equal to the greatest key value already added.
        ''' </summary>
        ''' <param name="item">the item to add</param>
        ''' <exception cref="ArgumentNullException">the item is null.</exception>
        ''' <exception cref="ArgumentException">the key value is less than or equal to the greatest key value already added.</exception>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Add(ByVal item As TValue)
            If CObj(item) Is Nothing Then
                Throw New ArgumentNullException("item")
            End If
            Dim m = Me.GetKeyValue(item)

            ' Equal keys are rejected too, which keeps keys unique and strictly ascending. After
            ' key 9 is removed, adding key 9 again still fails until Clear is called.
            If (m <= Me.maxKeyValue) Then
                Throw New ArgumentException(
                    "The key value of the added item must be equal or greater than the maximum key value already added.")
            End If

            Me.items.Add(item)
            Me.maxKeyValue = m
        End Sub

        ''' <summary>
        ''' Gets the number of core items in this dictionary. (Alias property for <see cref="ChainedList(Of T).Count"/> which is not inherited from
        ''' <see cref="ChainedList(Of T)"/>.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Me.items.Count
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the item by key value. The setter replaces the existing item that has the same key value as the given item;
        ''' nothing is inserted.
        ''' </summary>
        ''' <param name="keyValue">the key (index).</param>
        Default Public Property Item(ByVal keyValue As Integer) As TValue
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Me.GetItemByKey(keyValue)
            End Get
            <MethodImpl(MethodImplOptions.NoInlining)>
            Set(ByVal value As TValue)
                ' The Boolean from ReplaceItem is dropped. If no stored item has the value's key,
                ' the dictionary is left unchanged and no exception is thrown.
                Me.ReplaceItem(value)
            End Set
        End Property

        ''' <summary>
        ''' Searches for the item with given key value. Uses binary search.
        ''' </summary>
        ''' <param name="keyValue">the key to search for.</param>
        Public ReadOnly Property ContainsKey(ByVal keyValue As Integer) As Boolean
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                ' Add rejects null items, so Nothing from the lookup means the key is absent.
                Return Me.Item(keyValue) IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Removes the item based on the key. Uses binary search and triggers the <see cref="ChainedList(Of T).RemoveAt(Integer)"/> method on the
        ''' found index, if any.
        ''' </summary>
        ''' <param name="keyValue">the key to remove for.</param>
        ''' <returns>false if the item is not in the list, true otherwise.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function Remove(ByVal keyValue As Integer) As Boolean
            Dim index As Integer = Me.FindIndex(keyValue)

            If (index = -1) Then
                Return False
            End If

            Me.items.RemoveAt(index)

            Return True
        End Function

        ''' <summary>
        ''' Triggers the <see cref="ChainedList(Of T).Clear"/> method, removes all data and resets some dictionary internals. Since all items
        ''' are removed, the greatest added key value is reset to zero too.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Clear()
            Me.items.Clear()
            ' With no items left, any positive key is accepted again.
            Me.maxKeyValue = 0
        End Sub

        ''' <summary>
        ''' Tries to get the item based on the key value.
        ''' </summary>
        ''' <param name="keyValue">the key value to seek for.</param>
        ''' <param name="item">the result.</param>
        ''' <returns>true if the value was found, false otherwise.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetValue(ByVal keyValue As Integer, ByRef item As TValue) As Boolean
            Dim found As TValue = Me.GetItemByKey(keyValue)

            ' When nothing is found, item keeps the value the caller passed in.
            If (found IsNot Nothing) Then
                item = found
                Return True
            End If

            Return False
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function GetItemByKey(ByVal keyValue As Integer) As TValue
            Dim m As Integer = Me.FindIndex(keyValue)

            If (m = -1) Then
                Return Nothing
            End If

            Return Me.items(m)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function ReplaceItem(ByVal item As TValue) As Boolean
            ' The key is the same, so writing in place keeps the ascending order.
            Dim m As Integer = Me.FindIndex(Me.GetKeyValue(item))

            If (m = -1) Then
                Return False
            End If

            Me.items(m) = item
            Return True
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function FindIndex(ByVal keyValue As Integer) As Integer
            Dim itemCount As Integer, firstKey As Integer, lastKey As Integer,
                low As Integer, high As Integer, middle As Integer, key As Integer,
                v As TValue

            itemCount = Me.items.Count

            If (itemCount = 0) Then
                Return -1
            End If

            firstKey = Me.GetKeyValue(Me.items.First)
            lastKey = Me.GetKeyValue(Me.items(itemCount - 1))

            ' With strictly ascending keys, a key span equal to the count means there are no gaps,
            ' so the index is the key minus the first key. Example: keys 5, 6, 7, 8 give 8 - 5 + 1
            ' = 4, which equals the count, and key 7 is at index 2. Keys 5, 6, 8 give 4, not 3, so
            ' they fall through to the binary search.
            If (lastKey - firstKey + 1 = itemCount) Then
                If (keyValue < firstKey) Then
                    Return -1
                End If

                If (keyValue <= lastKey) Then
                    Return keyValue - firstKey
                End If

                Return -1
            End If

            low = 0
            high = itemCount - 1

            While low <= high
                ' Both bounds are non-negative, so this equals integer division. For example, low
                ' 0 and high 5 give middle 2.
                middle = CInt(System.Math.Floor((high + low) / 2))
                v = Me.items(middle)

                key = Me.GetKeyValue(v)

                If (keyValue = key) Then
                    Return middle
                End If

                If (keyValue < key) Then
                    high = middle - 1
                Else
                    low = middle + 1
                End If
            End While

            Return -1
        End Function

        ''' <summary>
        ''' Finds all items matching the predicate and returns the collection with them.
        ''' </summary>
        ''' <param name="match">The condition.</param>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function FindAll(ByVal match As Predicate(Of TValue)) As ChainedList(Of TValue)
            ' Items are visited in ascending key order, and the result keeps that order.
            Dim t As New ChainedList(Of TValue)
            Dim i As TValue

            For Each i In Me
                If (match(i)) Then
                    t.Add(i)
                End If
            Next

            Return t
        End Function

        ''' <summary>
        ''' Removes the item if exists, returns false if not exists.
        ''' </summary>
        ''' <param name="item">the item to remove.</param>
        ''' <returns>true if removed, false if not exists.</returns>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function Remove(ByVal item As TValue) As Boolean
            ' Matching is by key only. Whatever stored item has the same key is removed, whether
            ' or not it is this instance.
            Dim index As Integer = Me.FindIndex(Me.GetKeyValue(item))

            If (index = -1) Then
                Return False
            End If

            Me.items.RemoveAt(index)

            Return True
        End Function

        ''' <summary>
        ''' Returns the items of this dictionary as a read-only collection.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function AsReadOnly() As ChainedReadOnlyCollection(Of TValue)
            Return Me.items.AsReadOnly()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetEnumerator() As IEnumerator(Of TValue) Implements IEnumerable(Of TValue).GetEnumerator
            Return Me.items.GetEnumerator
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator
        End Function

#Region "Dispose Pattern"

        ''' <summary>
        ''' Releases the internal storage.
        ''' </summary>
        ''' <param name="disposing">true if called from <see cref="Dispose()"/>, false if finalization is called.</param>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If (Not Me.disposed) Then
                If (disposing) Then
                    ' Only the reference is dropped; the list itself is not disposed here.
                    Me.items = Nothing
                End If
            End If

            Me.disposed = True
        End Sub

        ''' <summary>
        ''' Disposes the object.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
