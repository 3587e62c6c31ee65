Imports System.Linq

Namespace Collections
    ''' <summary>
    ''' Performance dictionary for (integer) lookup table with little memory overhead. It isn't generally usable, it expects usege of <see cref="KeyRangeFilter"/> in the way that keys are distinct with similar range.
    ''' </summary>
    ''' <typeparam name="TValue">Values, keyed by index, type.</typeparam>
    Public Class KeyRangeDictionary(Of TValue)
        Private Const DEFAULT_SPLIT_COLLECTION As Integer = 4000
        Private Const MAX_ARRAY_SIZE As Integer = 21000


        ''' <summary>
        ''' Only one store is in use, chosen by _bArray: per-block dictionaries keyed by the
        ''' original key, or per-block TValue arrays indexed by the offset within the block.
        ''' </summary>
        Private _oDict As List(Of Dictionary(Of Integer, TValue))
        Private _aArray() As Object
        Private _iBlockSize As Integer
        Private _iSize As Integer
        Private _iMinKey As Integer
        Private _bArray As Boolean


        ''' <summary>
        ''' Releases every block and then the store itself, so the instance cannot be used again
        ''' afterwards.
        ''' </summary>
        Public Sub Close()
            If _bArray Then
                For i = 0 To _iSize - 1
                    _aArray(i) = Nothing
                Next
                _aArray = Nothing
            Else
                For i = 0 To _iSize - 1
                    _oDict(i) = Nothing
                Next
                _oDict = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Adds new value object under given key.
        ''' </summary>
        ''' <param name="key">Numerical array index.</param>
        ''' <param name="value">Data object.</param>
        Public Sub Add(ByVal key As Integer, ByVal value As TValue)
            ' Keys are made relative to the minimum key; a key below it gives a negative block, so
            ' Add expects keys at or above the minimum.
            Dim field = key - _iMinKey
            ' For a non-negative offset this equals integer division, e.g. minimum 100, block size
            ' 4000, key 8150: offset 8050, block 2, index 50.
            Dim block As Integer = Math.Floor(field / _iBlockSize)

            If _bArray Then
                Dim index As Integer = field Mod _iBlockSize
                ' Array mode overwrites an existing value, while the dictionary Add below throws
                ' on a duplicate key.
                CType(_aArray(block), TValue())(index) = value
            Else
                _oDict(block).Add(key, value)
            End If
        End Sub

        ''' <summary>
        ''' Checks for existence of data object under given key.
        ''' </summary>
        ''' <param name="key">Numerical array index.</param>
        Public Function ContainsKey(ByVal key As Integer) As Boolean
            If key < _iMinKey Then Return False
            Dim field = key - _iMinKey
            Dim block As Integer = Math.Floor(field / _iBlockSize)

            If _bArray Then
                Dim index As Integer = field Mod _iBlockSize
                ' In array mode an empty slot is one holding Nothing, so a stored Nothing reads
                ' back as absent.
                Return Not (CType(_aArray(block), TValue())(index) Is Nothing)
            Else
                Return _oDict(block).ContainsKey(key)
            End If
        End Function

        ''' <summary>
        ''' Gets data value keyed by given index from internal array.
        ''' </summary>
        ''' <param name="key">Index in internal array of data objects.</param>
        ''' <value>Data object.</value>
        Default Public ReadOnly Property Item(ByVal key As Integer) As TValue
            Get
                Dim iValue As TValue
                Dim field As Integer
                Dim block As Integer

                ' Keys below the minimum give the default value rather than a negative block
                ' index.
                If key < _iMinKey Then Return Nothing
                field = key - _iMinKey
                block = Math.Floor(field / _iBlockSize)

                If Not _bArray Then
                    If _oDict(block).TryGetValue(key, iValue) Then
                        Return iValue
                    Else
                        Return Nothing
                    End If
                End If

                Dim index As Integer = field Mod _iBlockSize
                Return CType(_aArray(block), TValue())(index)

            End Get
        End Property

        ''' <summary>
        ''' Gets data object registered under given key.
        ''' </summary>
        ''' <param name="key">Numerical array index.</param>
        ''' <param name="value">Data object.</param>
        ''' <returns>When data object is found, function returns TRUE.</returns>
        Public Function TryGetValue(ByVal key As Integer, ByRef value As TValue) As Boolean
            Dim iValue As TValue
            Dim field As Integer
            Dim block As Integer

            If key < _iMinKey Then Return False
            field = key - _iMinKey
            block = Math.Floor(field / _iBlockSize)
            ' Unlike Add, ContainsKey and Item, this member checks the upper block bound,
            ' returning False for keys past the last block.
            If block >= _iSize Then Return False

            If _bArray Then
                Dim index As Integer = field Mod _iBlockSize
                iValue = CType(_aArray(block), TValue())(index)
                If Not iValue Is Nothing Then
                    value = iValue
                    Return True
                Else
                    Return False
                End If
            Else
                If _oDict(block).TryGetValue(key, iValue) Then
                    value = iValue
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

    End Class
End Namespace
