' Stores a set of distinct CellKey values in one of four forms chosen by size: nothing, one inline
' key, a List of up to 20 keys, or a HashSet above that. Add and Remove switch between these forms
' as the count moves between 0, 1, 2, 20 and 21. Count, Contains and GetEnumerator each dispatch
' on the current form, so only that form's fields are meaningful at any time.
Namespace Identification

    Friend Class CollectionCellKeyEnum : Implements IEnumerable(Of CellKey)
        ''' <summary>
        ''' This is the largest size the List form holds: the 21st distinct key moves storage into a
        ''' HashSet, and dropping back to 20 keys moves it back to a List.
        ''' </summary>
        Private Const InlineListMaxLength As Integer = 20
        Private Enum EnumeratorType
            Empty
            InlineId
            InlineGeneric
            Generic
        End Enum
        ''' <summary>
        ''' Every member switches on this value, and fields that belong to other forms may be
        ''' Nothing or stale.
        ''' </summary>
        Private myEumeratorType As EnumeratorType
        Private myInlineId As CellKey
        Private myInlineGeneric As List(Of CellKey)
        Private myGeneric As HashSet(Of CellKey)
        Public Sub New()
            myEumeratorType = EnumeratorType.Empty
        End Sub

        Friend ReadOnly Property Count As Integer
            Get
                Select Case myEumeratorType
                    Case (EnumeratorType.Empty) : Return 0I
                    Case (EnumeratorType.InlineId) : Return 1I
                    Case (EnumeratorType.InlineGeneric) : Return myInlineGeneric.Count
                    Case (EnumeratorType.Generic) : Return myGeneric.Count
                End Select
            End Get
        End Property

        ''' <summary>
        ''' In the List form this is a linear scan of at most 20 entries, and in the HashSet form it
        ''' is a hash lookup.
        ''' </summary>
        Friend Function Contains(ByVal cellKey As CellKey) As Boolean
            Select Case myEumeratorType
                Case (EnumeratorType.Empty) : Return False
                Case (EnumeratorType.InlineId) : Return (myInlineId = cellKey)
                Case (EnumeratorType.InlineGeneric) : Return myInlineGeneric.Contains(cellKey)
                Case (EnumeratorType.Generic) : Return myGeneric.Contains(cellKey)
            End Select
        End Function

        Friend Sub Add(ByVal cellKey As CellKey)
            ' Rejecting duplicates here is what keeps the List form free of repeats, because
            ' List.Add does not check for them.
            If Contains(cellKey) Then
                Return
            End If
            Select Case myEumeratorType
                Case (EnumeratorType.Empty)
                    myEumeratorType = EnumeratorType.InlineId
                    myInlineId = cellKey
                Case (EnumeratorType.InlineId)
                    myEumeratorType = EnumeratorType.InlineGeneric
                    myInlineGeneric = New List(Of CellKey)
                    myInlineGeneric.Add(myInlineId)
                    myInlineGeneric.Add(cellKey)
                Case (EnumeratorType.InlineGeneric)
                    ' For example, with 20 keys already listed, a new key copies all 20 into a
                    ' HashSet and adds itself, giving 21, and then the list is dropped.
                    If (myInlineGeneric.Count <> InlineListMaxLength) Then
                        myInlineGeneric.Add(cellKey)
                    Else
                        myEumeratorType = EnumeratorType.Generic
                        myGeneric = New HashSet(Of CellKey)
                        For Each _innerKey In myInlineGeneric
                            myGeneric.Add(_innerKey)
                        Next
                        myGeneric.Add(cellKey)
                        myInlineGeneric = Nothing
                    End If
                Case (EnumeratorType.Generic)
                    myGeneric.Add(cellKey)
            End Select
        End Sub

        Friend Function Remove(ByVal cellKey As CellKey) As Boolean
            Dim returnValue As Boolean
            Select Case myEumeratorType
                Case (EnumeratorType.Empty) : Return False
                Case (EnumeratorType.InlineId)
                    ' Only the form changes, so myInlineId keeps the old key. This is harmless
                    ' because the field is read only in the InlineId form, and Add overwrites it
                    ' before entering that form.
                    returnValue = (myInlineId = cellKey)
                    If returnValue Then
                        myEumeratorType = EnumeratorType.Empty
                    End If
                    Return returnValue
                Case (EnumeratorType.InlineGeneric)
                    returnValue = myInlineGeneric.Remove(cellKey)
                    If returnValue Then
                        ' Falling to one key collapses the list back into the inline field: for
                        ' example, removing one of two keys leaves the survivor at index 0.
                        If (myInlineGeneric.Count = 1I) Then
                            myEumeratorType = EnumeratorType.InlineId
                            myInlineId = myInlineGeneric(0I)
                            myInlineGeneric = Nothing
                        End If
                    End If
                Case (EnumeratorType.Generic)
                    returnValue = myGeneric.Remove(cellKey)
                    If returnValue Then
                        ' Demotion happens at exactly 20, so a 21-key set that loses one key
                        ' becomes a 20-entry list in the HashSet's enumeration order.
                        If (myGeneric.Count = InlineListMaxLength) Then
                            myEumeratorType = EnumeratorType.InlineGeneric
                            myInlineGeneric = New List(Of CellKey)(myGeneric.Count)
                            For Each _innerKey In myGeneric
                                myInlineGeneric.Add(_innerKey)
                            Next
                            myGeneric = Nothing
                        End If
                    End If
            End Select
            Return returnValue
        End Function

        Friend Sub Clear()
            myEumeratorType = EnumeratorType.Empty
            myInlineGeneric = Nothing
            myGeneric = Nothing
        End Sub

        ''' <summary>
        ''' The Empty and InlineId forms enumerate fresh temporary lists. The other two forms return
        ''' the live collection's enumerator, so changing that collection during iteration makes the
        ''' enumerator throw.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of CellKey) Implements IEnumerable(Of CellKey).GetEnumerator
            Select Case myEumeratorType
                Case (EnumeratorType.Empty)
                    Dim emptyList As New List(Of CellKey)
                    Return emptyList.GetEnumerator
                Case (EnumeratorType.InlineId)
                    Dim singleList As New List(Of CellKey)(1I)
                    singleList.Add(myInlineId)
                    Return singleList.GetEnumerator
                Case (EnumeratorType.InlineGeneric)
                    Return myInlineGeneric.GetEnumerator
                Case (EnumeratorType.Generic)
                    Return myGeneric.GetEnumerator
            End Select
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

End Namespace
