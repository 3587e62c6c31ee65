' Spreads key/value pairs across an array of ordinary Dictionary buckets, so no single dictionary
' has to hold every entry, and exposes the whole set as one IDictionary. Each keyed operation
' first picks a bucket with GetBucketForKey and then hands the work to that bucket's dictionary.
' _Count is kept in step by hand on every add, insert and remove. Keys, Values, CopyTo and
' enumeration walk the buckets in index order, so entries come out grouped by bucket rather than
' in insertion order.
Namespace Collections
    ''' <summary>
    ''' Resembles a simple dictionary for more than 2 GB of data
    ''' </summary>
    Public Class BigDictionary(Of TKey, TValue)
        Implements IDictionary(Of TKey, TValue)

        ''' <summary>
        ''' Every loop and the modulo in GetBucketForKey assume that indexes 0 to _BucketCount - 1
        ''' of _Buckets each hold a dictionary.
        ''' </summary>
        Private _BucketCount As Integer
        Private _Buckets() As Dictionary(Of TKey, TValue)
        ''' <summary>
        ''' Total entries across all buckets, tracked here instead of summed, so each path that
        ''' changes a bucket must adjust it.
        ''' </summary>
        Private _Count As Integer

        Public Sub Add(item As KeyValuePair(Of TKey, TValue)) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Add
            Add(item.Key, item.Value)
        End Sub

        Public Sub Clear() Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Clear
            ' Empties each bucket but keeps the bucket array, so later adds reuse the same
            ' buckets.
            For i As Integer = 0 To _BucketCount - 1
                _Buckets(i).Clear()
            Next
            _Count = 0
        End Sub

        Public Function Contains(item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Contains
            Dim value As TValue = Nothing
            ' A pair counts as present only when the key exists and its stored value equals
            ' item.Value under the default comparer for TValue.
            Return TryGetValue(item.Key, value) AndAlso EqualityComparer(Of TValue).Default.Equals(value, item.Value)
        End Function

        ''' <summary>
        ''' Writes entries bucket by bucket from arrayIndex; the array needs room for Count entries
        ''' from there, or an IndexOutOfRangeException is raised after some entries are already
        ''' written.
        ''' </summary>
        Public Sub CopyTo(array() As KeyValuePair(Of TKey, TValue), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).CopyTo
            Dim k As Integer = 0
            For i As Integer = 0 To _BucketCount - 1
                For Each kV As KeyValuePair(Of TKey, TValue) In _Buckets(i)
                    array(arrayIndex + k) = kV
                    k += 1
                Next
            Next
        End Sub

        Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Count
            Get
                Return _Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Function Remove(item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Remove
            ' A pair with the right key but a different value is left in place.
            If Contains(item) Then Return Remove(item.Key)
            Return False
        End Function

        Public Sub Add(key As TKey, value As TValue) Implements IDictionary(Of TKey, TValue).Add
            ' Dictionary.Add throws on a duplicate key before _Count is incremented, so the count
            ' stays correct.
            GetBucketForKey(key).Add(key, value)
            _Count += 1
        End Sub

        Public Function ContainsKey(key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).ContainsKey
            Return GetBucketForKey(key).ContainsKey(key)
        End Function

        Default Public Property Item(key As TKey) As TValue Implements IDictionary(Of TKey, TValue).Item
            Get
                Return GetBucketForKey(key).Item(key)
            End Get
            Set(value As TValue)
                Dim bucket As Dictionary(Of TKey, TValue) = GetBucketForKey(key)
                ' Existence is checked before assigning so that _Count grows only on an insert,
                ' not on an overwrite.
                Dim isNew As Boolean = Not bucket.ContainsKey(key)
                bucket.Item(key) = value
                If isNew Then _Count += 1
            End Set
        End Property

        Public ReadOnly Property Keys As ICollection(Of TKey) Implements IDictionary(Of TKey, TValue).Keys
            Get
                ' Builds a new list presized to Count, so it is a snapshot that does not follow
                ' later changes in either direction.
                Dim result As New List(Of TKey)(Count)
                For i As Integer = 0 To _BucketCount - 1
                    For Each k As TKey In _Buckets(i).Keys
                        result.Add(k)
                    Next
                Next
                Return result
            End Get
        End Property

        Public Function Remove(key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).Remove
            If GetBucketForKey(key).Remove(key) Then
                _Count -= 1
                Return True
            Else
                Return False
            End If
        End Function

        Public Function TryGetValue(key As TKey, ByRef value As TValue) As Boolean Implements IDictionary(Of TKey, TValue).TryGetValue
            Return GetBucketForKey(key).TryGetValue(key, value)
        End Function

        Public ReadOnly Property Values As ICollection(Of TValue) Implements IDictionary(Of TKey, TValue).Values
            Get
                Dim result As New List(Of TValue)(Count)
                For i As Integer = 0 To _BucketCount - 1
                    For Each k As TValue In _Buckets(i).Values
                        result.Add(k)
                    Next
                Next
                Return result
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue)) Implements IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator
            Return New BigDictionaryEnumerator(Of TKey, TValue)(Me, _BucketCount)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Private Function GetBucketForKey(key As TKey) As Dictionary(Of TKey, TValue)
            ' A Nothing key of a reference type fails here with a NullReferenceException.
            Dim hash As Integer = key.GetHashCode
            Dim bucket As Dictionary(Of TKey, TValue)
            ' Math.Abs cannot negate Integer.MinValue and would throw OverflowException, so that
            ' single hash goes to bucket 0.
            If hash = Integer.MinValue Then
                bucket = _Buckets(0)
            Else
                ' Example: hash -7 with 4 buckets gives Abs 7, and 7 Mod 4 = 3, so bucket 3; a key
                ' keeps its bucket only while _BucketCount stays the same.
                bucket = _Buckets(System.Math.Abs(hash) Mod _BucketCount)
            End If
            Return bucket
        End Function

        ''' <summary>
        ''' Used by BigDictionaryEnumerator; i must lie between 0 and _BucketCount - 1.
        ''' </summary>
        Friend Function GetBucket(i As Integer) As Dictionary(Of TKey, TValue)
            Return _Buckets(i)
        End Function
    End Class
End Namespace
