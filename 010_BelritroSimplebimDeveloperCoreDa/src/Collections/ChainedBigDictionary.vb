' Spreads key/value pairs over a fixed array of ChainedDictionary buckets picked by the key's hash
' code, and keeps its own running item count so Count needs no pass over the buckets. Every keyed
' operation goes through GetBucket, so a key with a given hash always maps to the same bucket for
' the same bucket count. Adds and removals change itemCount only after the bucket has accepted the
' change. ChainedBigDictionaryEnumerator walks the buckets in index order through the Friend
' GetBucketAt and chains each bucket's own enumerator.
Imports System.Runtime.CompilerServices

Namespace Collections

    ''' <summary>
    ''' Represents a dictionary that spreads its items over buckets of <see cref="ChainedDictionary(Of TKey, TValue)"/> by the hash code of the key.
    ''' </summary>
    Public Class ChainedBigDictionary(Of TKey, TValue)
        Implements IDictionary(Of TKey, TValue)

        ''' <summary>
        ''' Fixed at construction; every bucket index is taken modulo this value, so it must stay
        ''' equal to the array length.
        ''' </summary>
        Private bucketCount As Integer
        Private buckets As ChainedDictionary(Of TKey, TValue)()
        ''' <summary>
        ''' Running total kept in step by Add, the Item setter, Remove and Clear instead of summing
        ''' the bucket counts.
        ''' </summary>
        Private itemCount As Integer

        ''' <summary>Creates the given number of empty buckets (StringValueTables.StringValueTable passes 1021).</summary>
        Public Sub New(ByVal bucketCount As Integer)
            Me.bucketCount = bucketCount
            ' ReDim takes the upper bound, so bucketCount - 1 gives exactly bucketCount slots.
            ReDim Me.buckets(bucketCount - 1)
            For i0 As Integer = 0 To bucketCount - 1
                ' Every slot is filled up front, so GetBucket and the enumerator never meet an
                ' empty slot.
                Me.buckets(i0) = New ChainedDictionary(Of TKey, TValue)()
            Next
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Add(ByVal item As KeyValuePair(Of TKey, TValue)) _
            Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Add

            Me.Add(item.Key, item.Value)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Clear() Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Clear
            Dim i0 As Integer

            ' The bucket objects are kept and only emptied, so the array and bucketCount stay
            ' valid for later use.
            For i0 = 0 To Me.bucketCount - 1
                Me.buckets(i0).Clear()
            Next

            Me.itemCount = 0
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function Contains(ByVal item As KeyValuePair(Of TKey, TValue)) _
            As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Contains

            ' Key and value are compared, by the bucket holding the key.
            Return Me.GetBucket(item.Key).Contains(item)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub CopyTo(ByVal array() As KeyValuePair(Of TKey, TValue),
                           ByVal arrayIndex As Integer) _
           Implements ICollection(Of KeyValuePair(Of TKey, TValue)).CopyTo

            Dim i1 As Integer
            Dim i0 As Integer = 0

            For i1 = 0 To Me.bucketCount - 1
                ' Each bucket writes at the caller's start index plus the number of pairs already
                ' written; with bucket counts 2, 0 and 3 and arrayIndex 5, the pairs land at 5 to
                ' 6, nothing is written for the empty bucket, then 7 to 9.
                Me.buckets(i1).CopyTo(array, arrayIndex + i0)
                i0 += Me.buckets(i1).Count
            Next
        End Sub

        Public ReadOnly Property Count() As Integer _
            Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Count
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                ' Matches the buckets' contents only while they are changed through this class's
                ' own members.
                Return Me.itemCount
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean _
            Implements ICollection(Of KeyValuePair(Of TKey, TValue)).IsReadOnly
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return False
            End Get
        End Property

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function Remove(ByVal item As KeyValuePair(Of TKey, TValue)) _
            As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Remove

            ' Removes only a stored pair whose key and value both match.
            If (Me.Contains(item)) Then Return Me.Remove(item.Key)
            Return False
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Add(ByVal key As TKey, ByVal value As TValue) Implements IDictionary(Of TKey, TValue).Add
            ' The count is raised after the bucket's Add returns, so an exception thrown there
            ' leaves the count unchanged.
            Me.GetBucket(key).Add(key, value)
            Me.itemCount += 1
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function ContainsKey(ByVal key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).ContainsKey
            Return Me.GetBucket(key).ContainsKey(key)
        End Function

        Default Public Property Item(ByVal key As TKey) As TValue Implements IDictionary(Of TKey, TValue).Item
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                ' A missing key is handled however the bucket's own indexer handles it.
                Return Me.GetBucket(key)(key)
            End Get
            <MethodImpl(MethodImplOptions.NoInlining)>
            Set(ByVal value As TValue)
                Dim bucket As ChainedDictionary(Of TKey, TValue) = Me.GetBucket(key)
                ' Checked before the assignment because afterwards the key is always present; only
                ' a key that was new raises the count, and replacing a value leaves it alone.
                Dim isNew As Boolean = Not bucket.ContainsKey(key)
                bucket(key) = value
                If (isNew) Then
                    Me.itemCount += 1
                End If
            End Set
        End Property

        Public ReadOnly Property Keys() As ICollection(Of TKey) Implements IDictionary(Of TKey, TValue).Keys
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                ' Builds a new list presized to the item count, in bucket order and then each
                ' bucket's own order; later changes to the dictionary do not show in it.
                Dim s As New ChainedList(Of TKey)(Me.Count)
                Dim i0 As Integer
                Dim k As TKey

                For i0 = 0 To Me.bucketCount - 1
                    For Each k In Me.buckets(i0).Keys
                        s.Add(k)
                    Next
                Next

                Return s
            End Get
        End Property

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function Remove(ByVal key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).Remove
            ' The count drops only when the bucket reports that it really removed the key, so
            ' removing an absent key keeps the total correct.
            If (Me.GetBucket(key).Remove(key)) Then
                Me.itemCount -= 1
                Return True
            Else
                Return False
            End If
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function TryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean _
           Implements IDictionary(Of TKey, TValue).TryGetValue

            ' A pure lookup that never touches itemCount.
            Return Me.GetBucket(key).TryGetValue(key, value)
        End Function

        Public ReadOnly Property Values() As ICollection(Of TValue) Implements IDictionary(Of TKey, TValue).Values
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                ' Same snapshot as Keys, and in the same order, so the nth value belongs to the
                ' nth key if nothing changes in between.
                Dim s As New ChainedList(Of TValue)(Me.Count)
                Dim i0 As Integer
                Dim k As TValue

                For i0 = 0 To Me.bucketCount - 1
                    For Each k In Me.buckets(i0).Values
                        s.Add(k)
                    Next
                Next

                Return s
            End Get
        End Property

#Region "Deterministic IEnumerator pattern"

        ''' <summary>
        ''' Gets the deterministic enumerator of this collection.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue)) _
            Implements IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator
            ' The bucket count is handed over so the enumerator knows which index is the last
            ' bucket.
            Return New ChainedBigDictionaryEnumerator(Of TKey, TValue)(Me, Me.bucketCount)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

#End Region

        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function GetBucket(ByVal key As TKey) As ChainedDictionary(Of TKey, TValue)
            ' Calling GetHashCode on a null key throws, so keys must not be null.
            Dim bucket As Integer = key.GetHashCode

            ' Math.Abs overflows on Integer.MinValue, so that single hash value is sent straight
            ' to bucket 0.
            If (bucket = Integer.MinValue) Then
                Return Me.buckets(0)
            End If

            ' Abs then Mod gives an index from 0 to bucketCount - 1; with 1021 buckets a hash of
            ' -2050 becomes 2050, and 2050 Mod 1021 = 8.
            Return Me.buckets(System.Math.Abs(bucket) Mod Me.bucketCount)
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Function GetBucketAt(ByVal index As Integer) As ChainedDictionary(Of TKey, TValue)
            ' No range check; an index outside 0 to bucketCount - 1 fails on the array access.
            Return Me.buckets(index)
        End Function

    End Class

    ''' <summary>
    ''' Represents an enumerator of the collection <see cref="ChainedBigDictionary(Of TKey, TValue)"/>.
    ''' </summary>
    Public Class ChainedBigDictionaryEnumerator(Of TKey, TValue)
        Implements IEnumerator(Of KeyValuePair(Of TKey, TValue))

        Private owner As ChainedBigDictionary(Of TKey, TValue)
        ''' <summary>
        ''' Used only to recognize the last bucket, at index bucketCount - 1.
        ''' </summary>
        Private bucketCount As Integer
        Private bucketIndex As Integer
        Private currentBucket As ChainedDictionary(Of TKey, TValue)
        ''' <summary>
        ''' The enumerator of the current bucket.
        ''' </summary>
        Private currentEnumerator As IEnumerator(Of KeyValuePair(Of TKey, TValue))
        Private disposed As Boolean

        ''' <summary>
        ''' Creates the new instance of this enumerator.
        ''' </summary>
        ''' <param name="parent">the parent dictionary.</param>
        ''' <param name="buckets">the number of buckets.</param>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub New(ByVal parent As ChainedBigDictionary(Of TKey, TValue), ByVal buckets As Integer)
            Me.owner = parent
            Me.bucketCount = buckets
            ' Reset sets the position to bucket 0, so the first MoveNext starts on that bucket's
            ' own enumerator.
            Me.Reset()
        End Sub

        Public ReadOnly Property Current() As KeyValuePair(Of TKey, TValue) Implements IEnumerator(Of KeyValuePair(Of TKey, TValue)).Current
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                ' Passes through the current bucket's enumerator, so it is meaningful only after
                ' MoveNext has returned True.
                Return Me.currentEnumerator.Current
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Me.Current
            End Get
        End Property

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' When the current bucket's enumerator runs out, the walk moves on to the next bucket
            ' instead of ending.
            If (Not Me.currentEnumerator.MoveNext) Then
                ' Ends only when the last bucket is exhausted; an empty dictionary returns False
                ' after stepping through every bucket.
                If (Me.bucketIndex = Me.bucketCount - 1) Then
                    Return False
                End If

                Me.bucketIndex += 1
            Else
                Return True
            End If

            ' Takes the bucket at the new index and starts a fresh enumerator on it.
            Me.currentBucket = Me.owner.GetBucketAt(Me.bucketIndex)
            Me.currentEnumerator = Me.currentBucket.GetEnumerator
            ' The recursive call either returns the first pair of the new bucket or skips on past
            ' it, so each run of empty buckets adds one nested call per bucket.
            Return Me.MoveNext()
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub Reset() Implements IEnumerator.Reset
            ' Starting again from bucket 0 with a new enumerator is the same state the constructor
            ' sets up.
            Me.bucketIndex = 0
            Me.currentBucket = Me.owner.GetBucketAt(Me.bucketIndex)
            Me.currentEnumerator = Me.currentBucket.GetEnumerator
        End Sub

#Region "Dispose Pattern"

        ''' <summary>
        ''' Releases the references held by this enumerator.
        ''' </summary>
        ''' <param name="disposing">true if called from <see cref="Dispose()"/>, false if finalization is called.</param>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If (Not Me.disposed) Then
                If (disposing) Then
                    ' Only the references are dropped, and after this call any MoveNext or Current
                    ' fails on the cleared fields.
                    Me.owner = Nothing
                    Me.currentBucket = Nothing
                    Me.currentEnumerator = Nothing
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
