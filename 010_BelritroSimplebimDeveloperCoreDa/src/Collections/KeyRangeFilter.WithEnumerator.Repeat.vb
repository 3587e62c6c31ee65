Imports System.Linq

Namespace Collections
    ''' <summary>
    ''' Memory efficient numeric indexes filter.
    ''' Instead of <see cref="System.Collections.Generic.List">List</see> or <see cref="System.Collections.Generic.Dictionary">Dictionary</see> it is recommended when bulk of data is stored in structured array or any kind of clustered storage. It uses <see cref="System.Collections.BitArray">BitArray</see> internally.
    ''' </summary>
    Public Class KeyRangeFilter
        Implements IEnumerable(Of Integer)

        ''' <summary>
        ''' One bit per key in the range, stored at the offset key minus _iMinKey.
        ''' </summary>
        Private _bBits As BitArray
        Private _iSize As Integer
        Private _iMinKey As Integer
        ''' <summary>
        ''' Kept in step by Add and Remove, so Count needs no scan of the bits.
        ''' </summary>
        Private _iCount As Integer


        ''' <summary>
        ''' Creates a filter allocating memory for given range of numerical indexes, minimum and maximum.
        ''' </summary>
        ''' <param name="minKey">Minimum expected numerical index.</param>
        ''' <param name="maxKey">Maximum expected numerical index.</param>
        Public Sub New(minKey As Integer, maxKey As Integer)
            _iMinKey = minKey
            ' The range is inclusive: minimum 10 and maximum 19 give 10 bits.
            _iSize = maxKey - minKey + 1
            _bBits = New BitArray(_iSize)
        End Sub

        ''' <summary>
        ''' Adds numerical index to filter.
        ''' </summary>
        ''' <param name="key">Numerical index.</param>
        Public Sub Add(ByVal key As Integer)
            ' Only a bit that was clear is counted, so adding a key twice leaves Count unchanged.
            ' Keys outside the range make the BitArray index throw.
            If Not _bBits(key - _iMinKey) Then
                _bBits(key - _iMinKey) = True
                _iCount += 1
            End If
        End Sub

        ''' <summary>
        ''' Removes numerical index from filter.
        ''' </summary>
        ''' <param name="key">Numerical index.</param>
        Public Sub Remove(ByVal key As Integer)
            ' Count drops only when the bit was set, so removing an absent key changes nothing.
            If _bBits(key - _iMinKey) Then
                _iCount -= 1
                _bBits(key - _iMinKey) = False
            End If
        End Sub

        ''' <summary>
        ''' Gets a value whether numerical index was added to filter or not.
        ''' </summary>
        ''' <param name="key">Tested numerical index.</param>
        ''' <value>True, if index was added to filter. False, if not.</value>
        Default Public ReadOnly Property Contains(ByVal key As Integer) As Boolean
            Get
                Return _bBits(key - _iMinKey)
            End Get
        End Property

        ''' <summary>
        ''' Gets number of indexes added to filter.
        ''' </summary>
        ''' <value>Count of indexes.</value>
        Public ReadOnly Property Count() As Integer
            Get
                Return _iCount
            End Get
        End Property

        Friend ReadOnly Property Size() As Integer
            Get
                Return _iSize
            End Get
        End Property

        Friend ReadOnly Property MinKey() As Integer
            Get
                Return _iMinKey
            End Get
        End Property

        ''' <summary>
        ''' Takes a raw bit offset starting at zero, not a key.
        ''' </summary>
        Friend ReadOnly Property Bit(ByVal index As Integer) As Boolean
            Get
                Return _bBits(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Integer) Implements IEnumerable(Of Integer).GetEnumerator
            ' The enumerator shares this BitArray, so keys added or removed during enumeration are
            ' seen by it.
            Return New KeyRangeFilterEnumerator(_bBits, _iMinKey)
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator
        End Function

    End Class


    Public Class KeyRangeFilterEnumerator
        Implements IEnumerator(Of Integer)

        Private _cList As BitArray
        Private _iSelection As Integer
        Private _iSize As Integer
        Private _iMinKey As Integer
        Private _bDisposed As Boolean


        ''' <summary>
        ''' Starts before the first bit; Current is meaningful only after MoveNext returns True.
        ''' </summary>
        Friend Sub New(ByVal list As BitArray, minKey As Integer)
            _cList = list
            _iSize = _cList.Length
            _iMinKey = minKey
            _iSelection = -1
        End Sub

        Public ReadOnly Property Current() As Integer Implements IEnumerator(Of Integer).Current
            Get
                ' Converts the bit offset back to a key, so keys come out in ascending order.
                Return _iSelection + _iMinKey
            End Get
        End Property

        Private ReadOnly Property Current1() As Object Implements IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            While True
                ' Checked before advancing, so an empty range ends at once and a finished
                ' enumeration stays on the last bit.
                If _iSelection = _iSize - 1 Then Return False
                _iSelection += 1
                If _cList(_iSelection) Then
                    Return True
                End If
            End While
            Return False
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _iSelection = -1
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me._bDisposed Then
                If disposing Then
                    ' Drops only this reference to the shared BitArray; the filter itself keeps
                    ' its bits.
                    _cList = Nothing
                End If
            End If
            Me._bDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class
End Namespace
