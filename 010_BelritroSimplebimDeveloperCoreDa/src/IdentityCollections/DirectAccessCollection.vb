Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace Global.IdentityCollections
    ''' <summary>
    ''' Items must be added in strictly ascending key order. Every lookup below depends on that
    ''' order.
    ''' </summary>
    Friend Class DirectAccessCollection
        Implements IEnumerable(Of IdentityBase)

        Private _rows As ChainedList(Of IdentityBase)
        Private _lastKeyValue As Int32

#Region " Constructors "

        Friend Sub New()
            _rows = New ChainedList(Of IdentityBase)()
            ' Starting at -1 lets 0 be the first key. A first key of -1 or lower is rejected.
            _lastKeyValue = -1
        End Sub

        Friend Sub New(capacity As Int32)
            _rows = New ChainedList(Of IdentityBase)(capacity)
            _lastKeyValue = -1
        End Sub

#End Region

#Region " Methods "

        Friend Sub TrimExcess()
            _rows.TrimExcess()
        End Sub

        Friend Sub Add(item As IdentityBase)

            Dim rowKeyValue As Int32

            ' An item of Nothing throws here, before the list changes, so the list never holds
            ' Nothing.
            rowKeyValue = item.KeyValue

            ' Strictly greater, so a duplicate key throws as well as a lower one.
            If rowKeyValue > _lastKeyValue Then
                _rows.Add(item)
            Else
                Throw New ArgumentException(Global.Belritro.Simplebim.Developer.Core.DataCube.My.Resources.DirectAccessCollection_NotIncrement)
            End If

            ' Only reached after a successful add, so a rejected item never changes the threshold.
            _lastKeyValue = rowKeyValue

        End Sub

#End Region

#Region " Properties "

        Friend ReadOnly Property Count() As Int32
            Get
                Return _rows.Count
            End Get
        End Property

        Friend Function AsReadOnly() As ChainedReadOnlyCollection(Of IdentityBase)
            Return _rows.AsReadOnly()
        End Function

#Region " DirectAccess access "

        ''' <summary>
        ''' Returns Nothing for an absent key instead of throwing.
        ''' </summary>
        Default Friend ReadOnly Property Item(rowKeyValue As Int32) As IdentityBase
            Get
                Return GetRow(rowKeyValue)
            End Get
        End Property

        Friend ReadOnly Property ContainsKey(rowKeyValue As Int32) As Boolean
            Get
                Return GetRow(rowKeyValue) IsNot Nothing
            End Get
        End Property

        Friend Function Remove(rowKeyValue As Int32) As Boolean

            Dim index As Int32

            ' false if nothing to remove
            index = GetRowIndex(rowKeyValue)
            If index = -1 Then Return False

            ' _lastKeyValue is not lowered, so a removed key cannot be added back. The remaining
            ' keys can also stop being contiguous.
            _rows.RemoveAt(index)
            Return True

        End Function

        Friend Sub Clear()
            ' _lastKeyValue is kept, so later adds must still exceed the highest key ever added.
            _rows.Clear()
        End Sub

        '''<summary>
        ''' Attempts to find the <see cref="IdentityBase"/> that matches the specified RowKey,
        ''' and returns <em>True</em> if the search was successful.
        ''' </summary>
        '''<param name="item">The reference to an IdentityBase object that's to receive the matching object.</param>
        Friend Function TryGetRow(rowKeyValue As Int32, ByRef item As IdentityBase) As Boolean

            Dim row As IdentityBase

            row = GetRow(rowKeyValue)
            If row Is Nothing Then Return False

            item = row
            Return True

        End Function

        ' index search that only works
        ' if rows are inserted in ascending order
        Private Function GetRow(rowKeyValue As Int32) As IdentityBase

            Dim rowIndex As Int32

            rowIndex = GetRowIndex(rowKeyValue)
            If rowIndex = -1 Then Return Nothing
            Return _rows(rowIndex)

        End Function

        ''' <summary>
        ''' Returns the list index of the key, or -1 when it is absent.
        ''' </summary>
        Private Function GetRowIndex(rowKeyValue As Int32) As Int32

            Dim lowIndex As Int32     ' our lowest possible target index
            Dim highIndex As Int32    ' our highest possible target index
            Dim searchIndex As Int32  ' the index of the row we're comparing

            Dim searchRow As IdentityBase  ' the row we're comparing

            Dim searchKey As IdentityKey  ' the key of the row we're comparing
            Dim searchKeyValue As Int32       ' the key's value
            Dim minKeyValue As Int32          ' the minimum key value in the list
            Dim maxKeyValue As Int32          ' the maximum key value in the list

            ' return if there is not a single element in the collection
            If Me.Count = 0 Then Return -1

            ' get the highest and lowest values in the collection for a fast lookup
            searchKey = _rows(0).Key
            ' Because keys ascend, the first item holds the minimum and the last holds the
            ' maximum.
            minKeyValue = searchKey.Value

            searchKey = _rows(_rows.Count - 1).Key
            ' Distinct ascending keys are contiguous exactly when max - min + 1 = Count. Example:
            ' keys 5 to 9 give 9 - 5 + 1 = 5 = Count, so key 7 sits at index 7 - 5 = 2 without a
            ' search.
            maxKeyValue = searchKey.Value

            ' return nothing if bigger than max or smaller than min
            If rowKeyValue < minKeyValue OrElse rowKeyValue > maxKeyValue Then Return -1

            ' if the keys are contiguous, the index follows directly from the key
            If maxKeyValue - minKeyValue + 1 = _rows.Count Then Return rowKeyValue - minKeyValue

            ' initialize boundaries for binary search for the target row key
            lowIndex = 0
            ' The binary search is only reached when the keys have gaps, for example after a
            ' Remove.
            highIndex = _rows.Count - 1

            ' continue while rows remain to search
            Do While lowIndex <= highIndex

                ' divide the total remaining collection into two 
                searchIndex = CInt(Math.Floor((lowIndex + highIndex) / 2))
                ' The midpoint rounds down. Example: low 0 and high 3 give index 1.
                searchRow = _rows(searchIndex)
                searchKey = searchRow.Key
                searchKeyValue = searchKey.Value

                ' return if found the matching row
                If searchKeyValue = rowKeyValue Then

                    Return searchIndex

                    ' calculate boundaries for the next binary search loop
                    ' if the row key is smaller than the current row...
                Else

                    ' Each step discards half the range. The loop ends with -1 once low passes
                    ' high.
                    If rowKeyValue < searchKeyValue Then

                        ' the next cycle searches from the lowest row to the next lowest than the current guess
                        highIndex = searchIndex - 1

                        ' if the row key is larger than the current row...
                    Else

                        ' the next cycle searches from the next highest to the highest index
                        lowIndex = searchIndex + 1
                    End If
                End If

            Loop

            ' not found: we only get here if no rows remain to search
            Return -1

        End Function

#End Region

#Region " IEnumerable "

        Public Function GetEnumerator() As IEnumerator(Of IdentityBase) _
            Implements IEnumerable(Of IdentityBase).GetEnumerator
            Return _rows.GetEnumerator()
        End Function

        ''' <summary>
        ''' Non-generic enumeration uses the same enumerator as the generic one.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#End Region

#End Region

    End Class
End Namespace
