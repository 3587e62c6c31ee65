' Stores key/value pairs in a chain of standard Dictionary links. Each link holds up to
' ChainThreshold entries, and further additions spill into a next link that is created only when
' needed. Lookup, removal, counting and copying start at the first link and recurse along
' NextBucket until a link answers or the chain ends. Add and the indexer keep each key in a single
' link. The threshold is fixed in the constructor and handed to every overflow link.
' ChainedDictionaryEnumerator walks the links in order through HasOverflow, GetOverflow and
' GetPrimaryEnumerator.
Namespace Collections

    Public Class ChainedDictionary(Of TKey, TValue)
        Implements IDictionary(Of TKey, TValue)

        'Marks the threshold at which a new sub dictionary should be chained
        Private ChainThreshold As Integer
        ''' <summary>
        ''' True only when built with an explicit capacity. AddUnsafe then passes ChainThreshold on
        ''' to each new overflow link; otherwise new links use the 4000 default.
        ''' </summary>
        Private SetThreshold As Boolean
        ''' <summary>
        ''' The Dictionary holding this link's own entries; TrimExcess replaces it with a fresh
        ''' copy.
        ''' </summary>
        Private BucketLength As Dictionary(Of TKey, TValue)
        ''' <summary>
        ''' Next link in the chain. It stays Nothing until this link is full and AddUnsafe needs
        ''' room, and Clear drops it again.
        ''' </summary>
        Private NextBucket As ChainedDictionary(Of TKey, TValue)

        ''' <summary>
        ''' Turns a requested capacity into a per-link size checked against the current
        ''' ChainthreshoLd field. A request at or under it is kept. A larger request is split into
        ''' the fewest equal parts, two or more, whose rounded-up size falls below the threshold.
        ''' With the threshold at 4000, 10000 tries 2 parts (5000, too big) and then 3, giving 3334.
        ''' For 8000, 2 parts gives 4000, which is not below the threshold, so 3 parts give 2667.
        ''' </summary>
        Private Function FindMinLargerProd(ByVal LargerThan As Integer) As Integer
            Dim Result As Integer
            Dim Divisor As Integer
            If LargerThan <= ChainThreshold Then
                Result = LargerThan
            Else
                Divisor = 2
                Do While System.Math.Ceiling(LargerThan / Divisor) >= ChainThreshold
                    Divisor += 1
                Loop
                Result = CInt(System.Math.Ceiling(LargerThan / Divisor))
            End If
            Return Result
        End Function

        Default Public Property Item(ByVal key As TKey) As TValue Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Item
            Get
                Dim Value As TValue
                If BucketLength.TryGetValue(key, Value) = True Then
                    Return Value
                Else
                    If NextBucket Is Nothing = True Then
                        ' This is the last link and the key is still missing, so the Dictionary
                        ' indexer raises its usual KeyNotFoundException.
                        Return BucketLength.Item(key)
                    Else
                        Return NextBucket.Item(key)
                    End If
                End If
            End Get
            Set(ByVal value As TValue)
                ' An existing key is updated in whichever link holds it. A new key walks to the
                ' last link and is stored by the Dictionary indexer, which does not check
                ' ChainThreshold, so the last link can grow past it.
                If NextBucket Is Nothing = True Then
                    BucketLength.Item(key) = value
                Else
                    If BucketLength.ContainsKey(key) = True Then
                        BucketLength.Item(key) = value
                    Else
                        NextBucket.Item(key) = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Follows the same walk as the indexer. A miss in every link returns False, with value set
        ''' to the type's default by the last Dictionary's TryGetValue.
        ''' </summary>
        Public Function TryGetValue(ByVal key As TKey, ByRef value As TValue) As Boolean Implements System.Collections.Generic.IDictionary(Of TKey, TValue).TryGetValue
            If BucketLength.TryGetValue(key, value) = True Then
                Return True
            Else
                If NextBucket Is Nothing = False Then
                    Return NextBucket.TryGetValue(key, value)
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Removes from the first link holding the key. The freed room is reused, because AddUnsafe
        ''' fills the earliest link whose count is below the threshold.
        ''' </summary>
        Public Function Remove(ByVal key As TKey) As Boolean Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Remove
            If BucketLength.Remove(key) = True Then
                Return True
            Else
                If NextBucket Is Nothing = True Then
                    Return False
                Else
                    Return NextBucket.Remove(key)
                End If
            End If
        End Function

        ''' <summary>
        ''' A Dictionary only rejects duplicates within its own link, so the whole chain is searched
        ''' first; this costs one step per link.
        ''' </summary>
        Public Sub Add(ByVal key As TKey, ByVal value As TValue) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Add
            'Duplicate key prevention
            If ContainsKey(key) = True Then
                Throw New System.ArgumentException(My.Resources.ChainedDictionaryDuplicateKeyError)
            End If
            AddUnsafe(key, value)
        End Sub

        ''' <summary>
        ''' Skips the chain-wide duplicate check, so callers must know the key is absent from every
        ''' link; only the link that receives the entry rejects a duplicate. The entry goes into the
        ''' first link, from this one onward, whose count is below ChainThreshold. A new link is
        ''' appended when all are full.
        ''' </summary>
        Public Sub AddUnsafe(ByVal key As TKey, ByVal value As TValue)
            If BucketLength.Count < ChainThreshold Then
                BucketLength.Add(key, value)
            Else
                If NextBucket Is Nothing = True Then
                    If SetThreshold = True Then
                        ' Carries the explicit threshold to the new link. Its constructor runs it
                        ' through FindMinLargerProd again, which leaves it unchanged because
                        ' results never exceed 4000.
                        NextBucket = New ChainedDictionary(Of TKey, TValue)(ChainThreshold)
                    Else
                        NextBucket = New ChainedDictionary(Of TKey, TValue)()
                    End If
                End If
                NextBucket.AddUnsafe(key, value)
            End If
        End Sub

        Public Function ContainsKey(ByVal key As TKey) As Boolean Implements System.Collections.Generic.IDictionary(Of TKey, TValue).ContainsKey
            If BucketLength.ContainsKey(key) = True Then
                Return True
            Else
                If NextBucket Is Nothing = False Then
                    Return NextBucket.ContainsKey(key)
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Rebuilds each link's Dictionary at its current count, so spare capacity from earlier
        ''' growth or removals is released. Link membership stays the same.
        ''' </summary>
        Public Sub TrimExcess()
            Dim Buckets As New Dictionary(Of TKey, TValue)(BucketLength.Count)
            For Each KV As KeyValuePair(Of TKey, TValue) In BucketLength
                Buckets.Add(KV.Key, KV.Value)
            Next
            BucketLength = Buckets
            If NextBucket Is Nothing = False Then
                NextBucket.TrimExcess()
            End If
        End Sub

#Region " Enumeration "
        ''' <summary>
        ''' Both the default per-link size and the starting threshold that FindMinLargerProd
        ''' compares requested capacities against.
        ''' </summary>
        Friend Function GetMaxTableSize() As Integer
            Return 4000
        End Function

        Public Function GetEnumerator() As IEnumerator(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue)) Implements IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator
            Return New ChainedDictionaryEnumerator(Of TKey, TValue)(Me)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' Covers only this link's entries; the enumerator moves on to later links itself.
        ''' </summary>
        Friend Function GetPrimaryEnumerator() As IEnumerator(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue))
            Return BucketLength.GetEnumerator()
        End Function

        Friend ReadOnly Property HasOverflow() As Boolean
            Get
                Return Not NextBucket Is Nothing
            End Get
        End Property

        Friend ReadOnly Property GetOverflow() As ChainedDictionary(Of TKey, TValue)
            Get
                Return NextBucket
            End Get
        End Property
#End Region


#Region " IDictionary Generic Interface Members "
        ''' <summary>
        ''' With a single link, the Dictionary's own value collection is returned. With overflow
        ''' links, a new ChainedList is filled on each call, first link first.
        ''' </summary>
        Public ReadOnly Property Values() As System.Collections.Generic.ICollection(Of TValue) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Values
            Get
                If NextBucket Is Nothing = True Then
                    Return BucketLength.Values
                Else
                    Dim Vals As New ChainedList(Of TValue)
                    AddValues(Vals)
                    Return Vals
                End If
            End Get
        End Property

        Private Sub AddValues(ByVal Results As ChainedList(Of TValue))
            'Add local bucket values
            For Each V As TValue In BucketLength.Values
                Results.Add(V)
            Next
            'Pass on to next bucket
            If NextBucket Is Nothing = False Then
                NextBucket.AddValues(Results)
            End If
        End Sub

        ''' <summary>
        ''' Makes the same choice as Values: the Dictionary key collection for one link, otherwise a
        ''' ChainedList built per call in chain order.
        ''' </summary>
        Public ReadOnly Property Keys() As System.Collections.Generic.ICollection(Of TKey) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Keys
            Get
                If NextBucket Is Nothing = True Then
                    Return BucketLength.Keys
                Else
                    Dim KeyList As New ChainedList(Of TKey)
                    AddKeys(KeyList)
                    Return KeyList
                End If
            End Get
        End Property

        Private Sub AddKeys(ByVal Results As ChainedList(Of TKey))
            'Add local bucket keys
            For Each K As TKey In BucketLength.Keys
                Results.Add(K)
            Next
            'Pass on to next bucket
            If NextBucket Is Nothing = False Then
                NextBucket.AddKeys(Results)
            End If
        End Sub

        ''' <summary>
        ''' Clears every later link before dropping the reference, leaving one empty first link that
        ''' keeps its threshold.
        ''' </summary>
        Public Sub Clear() Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of TKey, TValue)).Clear
            BucketLength.Clear()
            If NextBucket Is Nothing = False Then
                NextBucket.Clear()
                NextBucket = Nothing
            End If
        End Sub

        Public Function Remove(ByVal item As KeyValuePair(Of TKey, TValue)) As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of TKey, TValue)).Remove
            ' Matches key and value together, as Contains does.
            If Me.Contains(item) = True Then Return Me.Remove(item.Key)
            Return False
        End Function

        ''' <summary>
        ''' Each link writes after the entries of earlier links. With 4000 entries in the first link
        ''' and arrayIndex 0, the second link starts at index 4000.
        ''' </summary>
        Public Sub CopyTo(ByVal array() As KeyValuePair(Of TKey, TValue), ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of TKey, TValue)).CopyTo
            CType(BucketLength, ICollection(Of KeyValuePair(Of TKey, TValue))).CopyTo(array, arrayIndex)
            If NextBucket Is Nothing = False Then
                NextBucket.CopyTo(array, arrayIndex + BucketLength.Count)
            End If
        End Sub

        Public Sub Add(ByVal item As KeyValuePair(Of TKey, TValue)) Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of TKey, TValue)).Add
            Me.Add(item.Key, item.Value)
        End Sub

        Public Function Contains(ByVal item As KeyValuePair(Of TKey, TValue)) As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of TKey, TValue)).Contains
            ' Matches key and value together, as Remove of a pair does.
            If CType(BucketLength, ICollection(Of KeyValuePair(Of TKey, TValue))).Contains(item) = True Then
                Return True
            Else
                If NextBucket Is Nothing = False Then
                    Return NextBucket.Contains(item)
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Sums the link counts by passing one accumulator ByRef down the chain.
        ''' </summary>
        Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of TKey, TValue)).Count
            Get
                Dim Result As Integer
                CountInto(Result)
                Return Result
            End Get
        End Property

        Private Sub CountInto(ByRef Result As Integer)
            Result += BucketLength.Count
            If NextBucket Is Nothing = False Then
                NextBucket.CountInto(Result)
            End If
        End Sub

        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of KeyValuePair(Of TKey, TValue)).IsReadOnly
            Get
                Return False
            End Get
        End Property
#End Region

#Region " Specific Properties "

        ''' <summary>
        ''' Returns the value of the first entry the enumerator meets, which skips links left empty
        ''' by removals. An empty collection gives the default of TValue.
        ''' </summary>
        Public ReadOnly Property FirstValue() As TValue
            Get
                If Me.Count = 0 Then
                    Return Nothing
                Else
                    Dim Item As System.Collections.Generic.KeyValuePair(Of TKey, TValue)
                    For Each Item In Me
                        Return Item.Value
                    Next
                End If
            End Get
        End Property

        ''' <summary>
        ''' Works like FirstValue but returns the key.
        ''' </summary>
        Public ReadOnly Property FirstKey() As TKey
            Get
                If Me.Count = 0 Then
                    Return Nothing
                Else
                    Dim Item As System.Collections.Generic.KeyValuePair(Of TKey, TValue)
                    For Each Item In Me
                        Return Item.Key
                    Next
                End If
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Caps each link at the size FindMinLargerProd derives from the request (10000 gives
        ''' 3334). It also flags the threshold to be handed to overflow links.
        ''' </summary>
        Public Sub New(ByVal ChainThreshold As Integer)
            ' FindMinLargerProd splits against the field, so it holds the largest link size first.
            Me.ChainThreshold = GetMaxTableSize()
            Me.ChainThreshold = FindMinLargerProd(ChainThreshold)
            BucketLength = New Dictionary(Of TKey, TValue)
            SetThreshold = True
        End Sub

        ''' <summary>
        ''' Uses the 4000 default for this link and for any overflow links created later.
        ''' </summary>
        Public Sub New()
            ChainThreshold = GetMaxTableSize()
            BucketLength = New Dictionary(Of TKey, TValue)
            SetThreshold = False
        End Sub

    End Class

    ''' <summary>
    ''' Walks a ChainedDictionary link by link. It keeps the current link and an enumerator over
    ''' that link's own Dictionary.
    ''' </summary>
    Public Class ChainedDictionaryEnumerator(Of TKey, TValue)
        Implements System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue))

        Private ParentDictionary As ChainedDictionary(Of TKey, TValue)
        Private CurrentDictionary As ChainedDictionary(Of TKey, TValue)
        Private CurrentBucketEnumerator As IEnumerator(Of System.Collections.Generic.KeyValuePair(Of TKey, TValue))

#Region " IEnumerator<T> Interface Support "

        Private disposed As Boolean

        Public ReadOnly Property Current() As System.Collections.Generic.KeyValuePair(Of TKey, TValue) Implements IEnumerator(Of KeyValuePair(Of TKey, TValue)).Current
            Get
                Return CurrentBucketEnumerator.Current
            End Get
        End Property

        Private ReadOnly Property NonGenericCurrent() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

        ''' <summary>
        ''' When the current link is exhausted, it moves to the next link and calls itself again, so
        ''' empty links are skipped. It returns False only after the last link runs out.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            If CurrentBucketEnumerator.MoveNext() = True Then
                Return True
            Else
                If CurrentDictionary.HasOverflow = True Then
                    CurrentDictionary = CurrentDictionary.GetOverflow
                Else
                    Return False
                End If
                CurrentBucketEnumerator = CurrentDictionary.GetPrimaryEnumerator
                Return MoveNext()
            End If
        End Function

        ''' <summary>
        ''' Restarts at the first link with a fresh enumerator over its Dictionary. The constructor
        ''' relies on this to set the starting state.
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            CurrentDictionary = ParentDictionary
            CurrentBucketEnumerator = CurrentDictionary.GetPrimaryEnumerator
        End Sub

        ''' <summary>
        ''' The disposed flag turns repeated calls into no-ops. Releasing the references lets the
        ''' dictionary be collected even while the enumerator is still referenced.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    ParentDictionary = Nothing
                    CurrentDictionary = Nothing
                    CurrentBucketEnumerator = Nothing
                End If
                Me.disposed = True
            End If
        End Sub

        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        Public Sub New(ByVal parent As ChainedDictionary(Of TKey, TValue))
            Me.ParentDictionary = parent
            Reset()
        End Sub
    End Class

End Namespace
