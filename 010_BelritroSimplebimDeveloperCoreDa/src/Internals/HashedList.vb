Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace Global.Internals

    ''' <summary>
    ''' Class, containing a sorted list of unique keys and their leading values.
    ''' </summary>
    Friend Class HashedList
        Implements IEnumerable(Of Row)

#Region " Construction "
        ''' <summary>
        ''' Rows must be added in strictly rising key order. Starting _lastKey at -1 means the first
        ''' key must be zero or more.
        ''' </summary>
        Friend Sub New(tableId As Integer)

            MyBase.New()

            _tableId = tableId
            _lastKey = -1
            _items = New List(Of Row)()

        End Sub

        Friend Sub New(tableId As Integer, capacity As Integer)

            MyBase.New()

            _tableId = tableId
            _lastKey = -1
            _items = New List(Of Row)(capacity)

        End Sub
#End Region

#Region " Public Methods "
        Friend Sub Trim()
            _items.TrimExcess()
        End Sub

        Friend Sub AddRow(row As Row)

            Dim key As Integer

            If row Is Nothing Then Throw New ArgumentNullException("dataRow", "Value cannot be null.")
            If row.Table.KeyValue <> _tableId Then Throw New ArgumentException("Argument row belongs to table {0} instead of table {1}")

            key = row.KeyValue

            ' Keys must strictly rise, so a duplicate or lower key throws. The searches below
            ' depend on this order.
            If key > _lastKey Then

                _items.Add(row)

                ' Removing or clearing rows never lowers _lastKey, so later keys must still be
                ' above the highest key ever added.
                _lastKey = key

            Else

                Throw New ArgumentException(String.Format("The data has changed by an other way. Please link the inserted row.", row.Table.Name, key, _lastKey))

            End If

        End Sub

        Friend Function GetChainedView() As ChainedReadOnlyCollection(Of Row)
            ' First() throws on an empty list, so a view can only be made once a row has been
            ' added.
            Return New ChainedReadOnlyCollection(Of Row)(Me, Count, _items.First())
        End Function

        ''' <summary>
        ''' Remove the element, that belongs to the given key
        ''' </summary>
        ''' <param name="key">Key value to remove</param>
        ''' <returns>True, when element was removed, otherwise false</returns>
        Friend Function RemoveAt(key As Integer) As Boolean
            ' The argument is a key, not a list index. Removing a row keeps the remaining rows in
            ' rising key order, so the searches still hold.
            Dim index = GetExactKeyPosition(key)

            If index = -1 Then Return False

            ' Remove the item
            _items.RemoveAt(index)

            Return True
        End Function

        Friend Sub Clear()
            _items.Clear()
        End Sub

        ''' <summary>
        ''' Get the element that belongs to a given key
        ''' </summary>
        ''' <param name="key">Key value to find</param>
        ''' <param name="item">The element, if found</param>
        ''' <returns>True, if the item was found, otherwise false</returns>
        Friend Function TryGetItem(key As Integer, ByRef item As Row) As Boolean

            ' When the key is missing, item is left unchanged.
            Dim row As Row = GetItemAtKeyInternal(key)

            If row Is Nothing Then Return False

            item = row

            Return True

        End Function

        Friend Sub Compact()
            _items.TrimExcess()
        End Sub
#End Region

#Region " Private Methods "
        Private Function GetItemAtKeyInternal(key As Integer) As Row
            Dim index = GetExactKeyPosition(key)

            ' Not found
            If index = -1 Then Return Nothing

            ' Found
            Return _items(index)
        End Function

        ''' <summary>
        ''' Get the position of an element with a given key in the list
        ''' </summary>
        ''' <param name="key">KeyValue</param>
        ''' <returns>KeyValue's position, if found. If not found -1</returns>
        Private Function GetExactKeyPosition(key As Integer) As Integer
            Dim count As Integer
            Dim min As Integer
            Dim max As Integer
            Dim mid As Integer

            Dim left As Integer
            Dim right As Integer
            Dim currIndex As Integer
            Dim current As Row

            count = _items.Count

            ' Checked first so that reading index 0 and count - 1 below never runs on an empty
            ' list.
            If count = 0 Then Return -1

            ' Get the first and the last key
            left = GetRowKeyAtIndex(0)
            right = _items(count - 1).KeyValue

            ' Keys are unique and rising, so when the span of keys equals the count there are no
            ' gaps and the position is the key's offset from the first key. Example: keys 5, 6, 7
            ' give 7 - 5 + 1 = 3, and key 6 is at index 1.
            If right - left + 1 = count Then

                ' The keys are contiguous, the position can be calculated
                If key < left Then Return -1

                If key <= right Then Return key - left

                Return -1

            End If

            min = 0
            max = count - 1

            Do While (min <= max)

                ' Middle of the range rounded down, e.g. min 0 and max 5 give 2.
                mid = CInt(Math.Floor((max + min) / 2))

                current = _items(mid)
                currIndex = current.KeyValue

                If key = currIndex Then

                    ' Equal, found it
                    Return mid

                ElseIf key >= currIndex Then
                    ' The key lies above mid, so the upper half is searched next.
                    min = mid + 1

                Else
                    max = mid - 1

                End If

            Loop

            ' Was not found
            Return -1

        End Function

        Private Function GetRowKeyAtIndex(index As Integer) As Integer
            Return _items(index).KeyValue
        End Function

#End Region

#Region " Private Properties "

        Private _tableId As Integer
        Private _items As List(Of Row)
        Private _lastKey As Integer

#End Region

#Region " Public Properties "
        Friend ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Friend ReadOnly Property Item(key As Integer) As Row
            Get
                Return GetItemAtKeyInternal(key)
            End Get
        End Property

        ''' <summary>
        ''' Throws when there are no rows.
        ''' </summary>
        Friend ReadOnly Property First() As Row
            Get
                Return _items.First()
            End Get
        End Property

        ''' <summary>
        ''' Check, if the given key exists
        ''' </summary>
        ''' <param name="key">Key value to find</param>
        ''' <returns>True, when the specified key is within the list. Otherwise false</returns>
        Friend ReadOnly Property IsKeyInRange(key As Integer) As Boolean
            Get
                ' Checks that this exact key is stored, not that it lies between the first and
                ' last keys. After a removal, a key inside that span can be missing.
                Return (Me(key) IsNot Nothing)
            End Get
        End Property
#End Region

#Region " IEnumerable(Of T) "
        Public Function GetEnumerator() As IEnumerator(Of Row) Implements IEnumerable(Of Row).GetEnumerator
            ' Rows are returned in rising key order.
            Return _items.GetEnumerator()
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
#End Region

    End Class

End Namespace
