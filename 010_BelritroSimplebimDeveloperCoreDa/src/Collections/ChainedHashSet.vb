Namespace Collections
    Partial Public Class ChainedHashSet(Of T)
        Implements IEnumerable(Of T)

        Private _maxItemsPerHashSet As Integer = 4000

        Private _starterHashSet As HashSet(Of T) = New HashSet(Of T)()
        Private setProperties As Boolean = False

        Private _leftChainingHashSet As ChainedHashSet(Of T)

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Each set in the chain holds at most maxItemsPerHashSet items; the sets it chains on
        ''' get the same limit.
        ''' </summary>
        Public Sub New(ByVal maxItemsPerHashSet As Integer)
            MyBase.New()
            _maxItemsPerHashSet = maxItemsPerHashSet
            setProperties = True
        End Sub

        Public Sub New(ByVal items As IEnumerable(Of T))
            MyBase.New()

            For Each item As T In items
                Me.Add(item)
            Next

            ' After bulk adding, each set in the chain is rebuilt so that no excess capacity is
            ' kept.
            Me.TrimExcess()
        End Sub

        Private Function iBestSize(ByVal maxSize As Integer) As Integer

            Dim chunks As Integer = 2
            Dim bestSize As Integer

            If maxSize > _maxItemsPerHashSet Then
                Do
                    bestSize = CInt(System.Math.Ceiling(maxSize / chunks))
                    If bestSize < _maxItemsPerHashSet Then Exit Do
                    chunks = chunks + 1
                Loop
            Else
                bestSize = maxSize
            End If

            Return bestSize

        End Function

        Public Sub Add(ByVal item As T)
            ' The duplicate test searches this starter set and every chained set.
            If (Me.Contains(item)) Then Throw New ArgumentException("Duplicate values not allowed")
            Me.AddToChain(item)
        End Sub

        Private Sub AddToChain(pItem As T)
            ' Each set fills to _maxItemsPerHashSet before spilling into the next link. With adds
            ' only, 9000 items end up as 4000, 4000 and 1000 across three sets. A slot freed by
            ' Remove in the starter set is refilled before any later link.
            If (_starterHashSet.Count < _maxItemsPerHashSet) Then
                _starterHashSet.Add(pItem)
            Else
                If (_leftChainingHashSet Is Nothing) Then
                    If (setProperties) Then
                        _leftChainingHashSet = New ChainedHashSet(Of T)(_maxItemsPerHashSet)
                    Else
                        _leftChainingHashSet = New ChainedHashSet(Of T)()
                    End If
                End If

                _leftChainingHashSet.AddToChain(pItem)
            End If
        End Sub

        ''' <summary>
        ''' Stops at the first set in the chain that held the item. Later sets are not searched.
        ''' </summary>
        Public Function Remove(ByVal item As T) As Boolean
            'Notice that there is no attempt to compact the ChainedHashSets when items are removed.
            'In the worst case, such as periodically executing an Add() immediately followed by a Remove(),
            '  this chain may grow very long,
            '  in which case performance may degrade since the algorithm is O(n) at worst.
            'I expect it to be a small price to pay for such a *relatively* rare occurence given the improved performance
            '  for the number of times the structure is just searched and/or iterated.
            'Anyway, I *plan* on it being rare.
            If (_starterHashSet.Remove(item)) Then
                Return True
            Else
                If (_leftChainingHashSet Is Nothing) Then
                    Return False
                Else
                    Return _leftChainingHashSet.Remove(item)
                End If
            End If
        End Function

        ''' <summary>
        ''' As the Default property, set(item) reads as a membership test that searches the whole
        ''' chain.
        ''' </summary>
        Default Public ReadOnly Property Contains(ByVal item As T) As Boolean
            Get
                If (_starterHashSet.Contains(item)) Then
                    Return True
                Else
                    If (_leftChainingHashSet Is Nothing) Then
                        Return False
                    Else
                        Return _leftChainingHashSet.Contains(item)
                    End If
                End If
            End Get
        End Property
        Public Sub Clear()
            _starterHashSet.Clear()
            If (_leftChainingHashSet IsNot Nothing) Then
                _leftChainingHashSet.Clear()
            End If
            ' Dropping the link means later adds start a new chain instead of reusing emptied
            ' sets.
            _leftChainingHashSet = Nothing
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Dim iCount As Integer
                ' iCount starts at zero and collects the counts along the whole chain, so each
                ' read walks every link.
                Me.CountItems(iCount)
                Return iCount
            End Get
        End Property

        ''' <summary>
        ''' Adds the amount of items of this set and of every chained set to r_iCount.
        ''' Passing the integer value Count by reference avoids having to declare a local integer in every level.
        ''' </summary>
        Private Sub CountItems(ByRef r_iCount As Integer)

            r_iCount += _starterHashSet.Count

            If (_leftChainingHashSet IsNot Nothing) Then
                _leftChainingHashSet.CountItems(r_iCount)
            End If

        End Sub


        Public ReadOnly Property First() As T
            Get
                ' An empty chain returns Nothing, which is the default value of T, so for value
                ' types this cannot be told apart from a stored default.
                If (Me.Count = 0) Then
                    Return Nothing
                Else
                    For Each item As T In Me
                        Return item
                    Next

                End If
            End Get
        End Property

        ''' <summary>
        ''' Rebuild every HashSet of the chain so that it keeps no excess capacity
        ''' </summary>
        Public Sub TrimExcess()

            Dim _newStarterHashSet As New HashSet(Of T)
            Dim item As T

            ' Copying into a fresh HashSet leaves it sized for the items it holds, which drops
            ' capacity left over from removals.
            For Each item In Me._starterHashSet
                _newStarterHashSet.Add(item)
            Next

            Me._starterHashSet = _newStarterHashSet

            If (_leftChainingHashSet IsNot Nothing) Then
                Me._leftChainingHashSet.TrimExcess()
            End If

        End Sub

        Public Function Clone() As ChainedHashSet(Of T)
            ' Enumerates this chain in order and adds each item, then trims, so the clone has its
            ' own sets.
            Return New ChainedHashSet(Of T)(Me)
        End Function

#Region "I_Enumerable "

        Friend Function GetDefaultCapacity() As Integer
            Return 4000
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return New ChainedHashSetEnumerator(Of T)(Me)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator

        End Function

        Friend Function GetOwnEnumerator() As IEnumerator(Of T)
            Return _starterHashSet.GetEnumerator
        End Function

        Friend Function HasOverflow() As Boolean
            Return _leftChainingHashSet IsNot Nothing
        End Function

        Friend Function GetOverflow() As ChainedHashSet(Of T)
            Return _leftChainingHashSet
        End Function

#End Region

    End Class

    Public Class ChainedHashSetEnumerator(Of T)
        Implements IEnumerator(Of T)

        Private _parent As ChainedHashSet(Of T)
        Private _currentHashSet As ChainedHashSet(Of T)
        Private _currentHashSetEnumerator As IEnumerator(Of T)
        Private disposed As Boolean

        Public Sub New(parent As ChainedHashSet(Of T))
            MyBase.New()
            _parent = parent
            Reset()
        End Sub

        Public ReadOnly Property Current As T Implements IEnumerator(Of T).Current
            Get
                Return _currentHashSetEnumerator.Current

            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Me.Current()
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext

            If (_currentHashSetEnumerator.MoveNext()) Then
                Return True
            Else
                If (_currentHashSet.HasOverflow) Then
                    _currentHashSet = _currentHashSet.GetOverflow
                    _currentHashSetEnumerator = _currentHashSet.GetOwnEnumerator
                    ' Chained sets can be empty after removals, so this recursion keeps walking
                    ' until a set yields an item or the chain ends. Its depth grows with the chain
                    ' length.
                    Return MoveNext()
                Else
                    Return False
                End If

            End If

        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            ' Enumeration always restarts at the parent's own set and goes through the overflow
            ' sets in chain order.
            _currentHashSet = _parent
            _currentHashSetEnumerator = _currentHashSet.GetOwnEnumerator
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second Dispose call changes nothing. The references are cleared only when
            ' disposing is True.
            If Not Me.disposed Then
                If disposing Then
                    _parent = Nothing
                    _currentHashSet = Nothing
                    _currentHashSetEnumerator = Nothing
                End If
            End If
            Me.disposed = True
        End Sub

        ''' <summary>
        ''' Implement IDisposable.
        ''' Do not make this method virtual.
        ''' A derived class should not be allowed
        ''' to override this method.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose of the managed and unmanaged resources.
            Dispose(True)
            ' Tell the System that the GC should not bother calling the
            ' objects finalize method.
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
