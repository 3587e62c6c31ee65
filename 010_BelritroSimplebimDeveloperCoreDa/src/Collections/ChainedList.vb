Namespace Collections

    Partial Public Class ChainedList(Of T)
        Implements IList(Of T)
        Implements IEnumerable(Of T)
#Region "Fields"

        ' Internal list
        Private myInternalList As List(Of T)
        ''' <summary>
        ''' Next block in the chain. It stays Nothing until Add finds this block holding 21000
        ''' items. Logical index i is in this block when i &lt; myInternalList.Count; otherwise it
        ''' is at i - myInternalList.Count in the following blocks.
        ''' </summary>
        Private myChainedList As ChainedList(Of T)

#End Region

#Region "Constructor"

        Public Sub New()
            MyBase.New()
            myInternalList = New List(Of T)()
        End Sub

        ''' <summary>
        ''' Reserves room for capacity items in the first block.
        ''' </summary>
        Public Sub New(capacity As Integer)
            MyBase.New()
            myInternalList = New List(Of T)(capacity)
        End Sub

        ''' <summary>
        ''' Performs a bulk addition of items to the list.
        ''' </summary>
        Public Sub New(items As IEnumerable(Of T))

            ' Call base constructor
            MyBase.New()

            ' Create the internal list
            myInternalList = New List(Of T)()

            ' Add them
            Dim ie As IEnumerator(Of T) = Nothing

            ' The Finally disposes the source enumerator even if an Add throws partway through the
            ' load.
            Try
                ie = items.GetEnumerator()
                While ie.MoveNext
                    Me.Add(ie.Current)
                End While
            Finally
                If Not ie Is Nothing Then
                    ie.Dispose()
                End If
            End Try
            ' After a bulk load, spare capacity is released in every block, which mostly affects
            ' the last, partly filled block.
            TrimExcess()
        End Sub

#End Region

#Region "IList(Of T) Implementation"
        ''' <summary>
        ''' Calculates the chain index for the specified index.
        ''' </summary>
        Private Function GetChainIndex(index As Integer) As Integer
            ' Returns the smallest divisor that brings the index below 21000, applied to the
            ' index. Example: 50000 gives 25000 at divisor 2 and 16667 at divisor 3, so 16667. An
            ' index under 21000 comes back unchanged, and 21000 gives 10500.
            Dim chainSize = 1
            While System.Math.Ceiling(CType(index, Double) / chainSize) >= 21000
                chainSize += 1
            End While
            Return System.Math.Ceiling(CType(index, Double) / chainSize)
        End Function
        ''' <summary>
        ''' Copies the elements of the chained list into an array.
        ''' </summary>
        ''' <param name="array">The array to contain the values.</param>
        ''' <param name="arrayIndex">The index at which to start the copying.</param>
        Public Sub CopyTo(array As T(), arrayIndex As Integer) Implements ICollection(Of T).CopyTo
            ' Copy our list
            myInternalList.CopyTo(array, arrayIndex)
            ' Chain to the next
            If Not myChainedList Is Nothing Then
                ' The next block's items follow directly after this block's, so its offset is this
                ' block's count. The array needs room for Count items from arrayIndex.
                myChainedList.CopyTo(array, arrayIndex + myInternalList.Count)
            End If

        End Sub
        ''' <summary>
        ''' Removes the first occurrence of a specific item from the chained list.
        ''' </summary>
        ''' <param name="item">The item to remove.</param>
        Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
            ' Check ourself
            If myInternalList.Remove(item) Then
                ' Only the first match in chain order is removed. Items are not moved between
                ' blocks, so a block can shrink below 21000 while later blocks remain.
                Return True

            Else
                If Not myChainedList Is Nothing Then
                    Return myChainedList.Remove(item)
                Else
                    Return False
                End If

            End If
        End Function
        ''' <summary>
        ''' Clears the chained list.
        ''' </summary>
        Public Sub Clear() Implements ICollection(Of T).Clear
            myInternalList.Clear()
            If Not myChainedList Is Nothing Then
                myChainedList.Clear()
                ' Dropping the reference releases the whole rest of the chain, and the next Add
                ' fills this block again first.
                myChainedList = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Determines if the chained list contains a specific item.
        ''' </summary>
        ''' <param name="item">The item to locate in the chained list.</param>
        Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains

            ' Check ourself
            If myInternalList.Contains(item) Then
                Return True
            Else
                If Not myChainedList Is Nothing Then
                    Return myChainedList.Contains(item)
                Else
                    Return False
                End If
            End If

        End Function

        ''' <summary>
        ''' Gets the number of items contained in the collection.
        ''' </summary>
        Public ReadOnly Property Count() As Integer Implements ICollection(Of T).Count
            Get
                If myChainedList Is Nothing Then
                    Return myInternalList.Count
                Else
                    ' This sums recursively down the chain, so the cost grows with the number of
                    ' blocks.
                    Return myInternalList.Count + myChainedList.Count
                End If
            End Get
        End Property
        ''' <summary>
        ''' Adds an item to the chained list.
        ''' </summary>
        ''' <param name="item">The item to add.</param>
        Public Sub Add(item As T) Implements ICollection(Of T).Add
            ' New items always go to the last block in the chain.
            If myChainedList Is Nothing Then
                If myInternalList.Count < 21000 Then
                    ' Below 10500 slots the list grows by its usual doubling. From there the
                    ' capacity is set to exactly 21000, so a block never allocates more. For
                    ' example, it does not double from 16384 to 32768.
                    If myInternalList.Capacity < 21000 / 2 Then
                        myInternalList.Add(item)
                    Else
                        myInternalList.Capacity = 21000
                        myInternalList.Add(item)
                    End If
                Else
                    ' The 21001st item opens a new block, and a full block gets nothing more
                    ' through Add.
                    myChainedList = New ChainedList(Of T)()
                    myChainedList.Add(item)
                End If
            Else
                myChainedList.Add(item)
            End If
        End Sub
        ''' <summary>
        ''' Gets a value indicating if this collection is read-only.
        ''' </summary>
        Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of T).IsReadOnly
            Get
                ' Never
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Returns the item at the specified location.
        ''' </summary>
        ''' <param name="index">The index to locate.</param>
        Default Public Property Item(index As Integer) As T Implements IList(Of T).Item
            Get
                ' Get from this or next list
                If myChainedList Is Nothing Then
                    ' Return from this list
                    Return myInternalList(index)

                Else
                    ' If it's in this list...
                    If index < myInternalList.Count Then
                        ' The index is compared only with this block's count. A negative index
                        ' stays here and makes the list throw, and an index past the total reaches
                        ' the last block and throws there.
                        Return myInternalList(index)
                    Else
                        ' Next list...
                        Return myChainedList(index - myInternalList.Count)
                    End If

                End If
            End Get
            Set
                ' Set in this or next list
                If myChainedList Is Nothing Then
                    ' Set on this list
                    myInternalList(index) = value

                Else
                    ' If it's in this list...
                    If index < myInternalList.Count Then
                        myInternalList(index) = value
                    Else
                        ' Next list...
                        myChainedList(index - myInternalList.Count) = value
                    End If

                End If
            End Set
        End Property
        ''' <summary>
        ''' Inserts a value at the specified index.
        ''' </summary>
        ''' <param name="index">The index.</param>
        ''' <param name="item">The item to insert.</param>
        Public Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert

            If myChainedList Is Nothing Then
                myInternalList.Insert(index, item)
            Else
                ' An index equal to this block's count goes to the start of the next block.
                If index < myInternalList.Count Then
                    myInternalList.Insert(index, item)
                Else
                    myChainedList.Insert(index - myInternalList.Count, item)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Determines the index of a specific item in the collection.
        ''' </summary>
        ''' <param name="item">The item to find.</param>
        Public Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf
            If myChainedList Is Nothing Then
                Return myInternalList.IndexOf(item)
            Else
                If myInternalList.Contains(item) Then
                    Return myInternalList.IndexOf(item)
                Else
                    Dim chainedIndex As Integer = myChainedList.IndexOf(item)
                    ' Not found is -1 on its own, without this block's offset.
                    If chainedIndex < 0 Then
                        Return -1
                    End If
                    ' Example: with 21000 items in this block and the item at position 5 of the
                    ' next, the result is 21005.
                    Return chainedIndex + myInternalList.Count
                End If
            End If
        End Function
        ''' <summary>
        ''' Removes the item at the specified index.
        ''' </summary>
        ''' <param name="index">The index.</param>
        Public Sub RemoveAt(index As Integer) Implements IList(Of T).RemoveAt

            If myChainedList Is Nothing Then
                myInternalList.RemoveAt(index)
            Else
                If index < myInternalList.Count Then
                    myInternalList.RemoveAt(index)
                Else
                    myChainedList.RemoveAt(index - myInternalList.Count)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns a readonly version of this collection.
        ''' </summary>
        Public Function AsReadOnly() As ChainedReadOnlyCollection(Of T)
            ' Return it
            Return New ChainedReadOnlyCollection(Of T)(Me, Me.Count, Me.First())
        End Function
#End Region

        Public Sub AddRange(items As IEnumerable(Of T))
            ' Add them
            Dim ie As IEnumerator(Of T) = Nothing

            ' Same loop as the constructor, but without TrimExcess, so the last block keeps its
            ' spare capacity.
            Try
                ie = items.GetEnumerator()
                While ie.MoveNext
                    Me.Add(ie.Current)
                End While
            Finally
                If Not ie Is Nothing Then
                    ie.Dispose()
                End If
            End Try
        End Sub

        Public ReadOnly Property First As T
            Get
                If Count = 0 Then
                    ' An empty list gives the default of T: Nothing for reference types, zero for
                    ' value types.
                    Return Nothing
                End If

                Return Item(0)
            End Get
        End Property

        Public Sub TrimExcess()
            ' List.TrimExcess leaves a list alone when it is over about 90% full, so a full
            ' 21000-item block is unchanged.
            myInternalList.TrimExcess()
            If (Not myChainedList Is Nothing) Then
                myChainedList.TrimExcess()
            End If
        End Sub

#Region "IEnumerable(Of T) Implementation"

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator

            ' Create a new chained list enumerator object
            Return New ChainedListEnumerator(Of T)(Me)

        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#End Region

        ''' <summary>
        ''' Yields only this block's items. ChainedListEnumerator moves to the overflow block
        ''' itself.
        ''' </summary>
        Friend Function GetPrimaryEnumerator() As IEnumerator(Of T)
            Return myInternalList.GetEnumerator()
        End Function

        Friend ReadOnly Property HasOverflow As Boolean
            Get
                If myChainedList Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        Friend ReadOnly Property GetOverflow As ChainedList(Of T)
            Get
                Return myChainedList
            End Get
        End Property
    End Class
End Namespace
