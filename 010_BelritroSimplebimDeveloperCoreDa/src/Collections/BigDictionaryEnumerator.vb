' Enumerates a BigDictionary by chaining the enumerators of its buckets. It starts on bucket 0,
' and when the current bucket's enumerator runs out it fetches the next bucket through GetBucket.
' The constructor calls Reset, so a new instance sits before the first entry of bucket 0.
Namespace Collections
    Public Class BigDictionaryEnumerator(Of TKey, TValue)
        Implements IEnumerator(Of KeyValuePair(Of TKey, TValue))

        Private _Parent As BigDictionary(Of TKey, TValue)
        Private _BucketCount As Integer
        Private _BucketIndex As Integer
        Private _Bucket As Dictionary(Of TKey, TValue)
        Private _Enumerator As IEnumerator(Of KeyValuePair(Of TKey, TValue))
        Private _Disposed As Boolean

        Public Sub New(parent As BigDictionary(Of TKey, TValue), buckets As Integer)
            _Parent = parent
            _BucketCount = buckets
            Reset()
        End Sub

        Public ReadOnly Property Current As KeyValuePair(Of TKey, TValue) Implements IEnumerator(Of KeyValuePair(Of TKey, TValue)).Current
            Get
                Return _Enumerator.Current
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            If _Enumerator.MoveNext Then
                Return True
            Else
                ' With 3 buckets, running out in bucket 0 moves to bucket 1 and retries, while
                ' running out in bucket 2 ends enumeration; each empty bucket in a row adds one
                ' nested call.
                If _BucketIndex = _BucketCount - 1 Then
                    Return False
                Else
                    _BucketIndex += 1
                    _Bucket = _Parent.GetBucket(_BucketIndex)
                    _Enumerator = _Bucket.GetEnumerator
                    Return MoveNext()
                End If
            End If
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _BucketIndex = 0
            _Bucket = _Parent.GetBucket(_BucketIndex)
            _Enumerator = _Bucket.GetEnumerator
        End Sub

        ''' <summary>
        ''' Only drops references; afterwards MoveNext, Reset or Current fail with a
        ''' NullReferenceException because _Enumerator or _Parent is Nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not (_Disposed) Then
                If disposing Then
                    _Parent = Nothing
                    _Bucket = Nothing
                    _Enumerator = Nothing
                End If
            End If
            _Disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
