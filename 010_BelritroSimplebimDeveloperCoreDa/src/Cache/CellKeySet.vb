' Stores a set of distinct CellKey values and changes how it holds them as the set grows and
' shrinks, so small sets never allocate a hash set. An enum field picks which of four states is
' live: no keys, one key held in a field, a list of 2 to 20 keys, or a hash set of more than 20.
' Add and Remove move only between neighbouring states, and Count, Contains and enumeration branch
' on that same state, so a field that belongs to another state may hold stale data or Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Global.Cache
Friend Class CellKeySet
    Inherits Object
    Implements IEnumerable(Of CellKey)

    ''' <summary>
    ''' Size limit of the list state: adding a 21st key moves all keys into the hash set, and
    ''' removing down to exactly 20 moves them back into a list.
    ''' </summary>
    Private Const maxCellKeyCollectionCount As Integer = 20
    ''' <summary>
    ''' When a removal leaves the list with this many keys, the set drops back to the single-key
    ''' state.
    ''' </summary>
    Private Const minCellKeyCollectionCount As Integer = 1

    Private Enum CellKeyStorageType
        Empty = 0
        UniqueCellKey = 1
        MultiSmallCellKey = 2
        MultiBigCellKey = 3
    End Enum

    ''' <summary>
    ''' Only the fields of the current state are meaningful; for example, uniqueKey can still hold
    ''' an old key after the set has left the single-key state.
    ''' </summary>
    Private storageType As CellKeyStorageType
    Private uniqueKey As CellKey
    Private smallKeys As List(Of CellKey)
    Private bigKeys As HashSet(Of CellKey)

    Public Sub New()
        MyBase.New()
        storageType = CellKeyStorageType.Empty
    End Sub

    Friend ReadOnly Property Count As Integer
        Get
            Dim result As Integer

            ' In the list state the count runs from 2 to 20, and in the hash-set state it is 21 or
            ' more.
            Select Case storageType
                Case CellKeyStorageType.Empty
                    result = 0

                Case CellKeyStorageType.UniqueCellKey
                    result = 1

                Case CellKeyStorageType.MultiSmallCellKey
                    result = smallKeys.Count

                Case CellKeyStorageType.MultiBigCellKey
                    result = bigKeys.Count

            End Select

            Return result
        End Get
    End Property

    Friend Function Contains(key As CellKey) As Boolean
        Dim result As Boolean
        Dim type As CellKeyStorageType = storageType

        Select Case type
            Case CellKeyStorageType.Empty
                result = False

            Case CellKeyStorageType.UniqueCellKey
                result = (uniqueKey = key)

            Case CellKeyStorageType.MultiSmallCellKey
                result = smallKeys.Contains(key)

            Case CellKeyStorageType.MultiBigCellKey
                result = bigKeys.Contains(key)

        End Select

        Return result
    End Function

    Friend Sub Add(key As CellKey)
        Dim currentKey As CellKey

        ' Duplicates are rejected first, so the list never holds a key twice and the count stays
        ' exact in every state.
        If Contains(key) Then Return

        Dim type As CellKeyStorageType = storageType

        Select Case type
            Case CellKeyStorageType.Empty
                storageType = CellKeyStorageType.UniqueCellKey
                uniqueKey = key

            Case CellKeyStorageType.UniqueCellKey
                ' The second distinct key moves both keys into a new list, with the previously
                ' stored single key first.
                storageType = CellKeyStorageType.MultiSmallCellKey
                smallKeys = New List(Of CellKey)()
                smallKeys.Add(uniqueKey)
                smallKeys.Add(key)

            Case CellKeyStorageType.MultiSmallCellKey
                ' With 19 keys, the new key makes 20 and stays in the list. With 20 keys, the code
                ' falls through and copies all 21 keys into a hash set.
                If smallKeys.Count <> maxCellKeyCollectionCount Then
                    smallKeys.Add(key)
                    Return
                End If

                storageType = CellKeyStorageType.MultiBigCellKey
                bigKeys = New HashSet(Of CellKey)()
                For Each currentKey In smallKeys
                    bigKeys.Add(currentKey)
                Next
                bigKeys.Add(key)
                ' After this, the hash set is the only store for these keys.
                smallKeys = Nothing

            Case CellKeyStorageType.MultiBigCellKey
                bigKeys.Add(key)

        End Select
    End Sub

    Friend Function Remove(key As CellKey) As Boolean
        Dim currentKey As CellKey
        Dim result As Boolean
        Dim type As CellKeyStorageType = storageType

        Select Case type
            Case CellKeyStorageType.Empty
                result = False

            Case CellKeyStorageType.UniqueCellKey
                ' On a match uniqueKey is left unchanged; switching to Empty is enough because
                ' nothing reads uniqueKey in that state.
                result = (uniqueKey = key)

                If result Then
                    storageType = CellKeyStorageType.Empty
                End If

            Case CellKeyStorageType.MultiSmallCellKey
                result = smallKeys.Remove(key)

                If result Then
                    ' Removing a key from a two-key list leaves one key, which becomes the single
                    ' stored key while the list is discarded.
                    If smallKeys.Count = minCellKeyCollectionCount Then
                        storageType = CellKeyStorageType.UniqueCellKey
                        uniqueKey = smallKeys.Item(0)
                        smallKeys = Nothing
                    End If
                Else
                    Return False
                End If

            Case CellKeyStorageType.MultiBigCellKey
                result = bigKeys.Remove(key)

                If result Then
                    ' Removing from 21 keys leaves 20 and rebuilds a list, and adding one more key
                    ' rebuilds the hash set.
                    If bigKeys.Count = maxCellKeyCollectionCount Then
                        storageType = CellKeyStorageType.MultiSmallCellKey
                        ' The list is filled in the hash set's enumeration order, so after a
                        ' demotion the keys are not in insertion order.
                        smallKeys = New List(Of CellKey)(bigKeys.Count)
                        For Each currentKey In bigKeys
                            smallKeys.Add(currentKey)
                        Next
                        bigKeys = Nothing
                    End If
                Else
                    Return False
                End If

        End Select

        Return result
    End Function

    Friend Sub Clear()
        ' Dropping both collection references lets them be collected, and with the state set to
        ' Empty uniqueKey is no longer read.
        storageType = CellKeyStorageType.Empty
        smallKeys = Nothing
        bigKeys = Nothing
    End Sub

#Region " IEnumerable<CellKey> Members "

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CellKey) Implements System.Collections.Generic.IEnumerable(Of CellKey).GetEnumerator
        Dim enumerator As IEnumerator(Of CellKey)
        ' The empty and single-key states return an enumerator over a new list. The list and
        ' hash-set states hand out the enumerator of the live collection, so adding or removing
        ' keys mid-enumeration can invalidate that enumerator.
        Select Case storageType
            Case CellKeyStorageType.Empty
                Dim listOfCellKey As New List(Of CellKey)()
                enumerator = listOfCellKey.GetEnumerator()

            Case CellKeyStorageType.UniqueCellKey
                Dim listOfCellKey As New List(Of CellKey)(1) From {uniqueKey}
                enumerator = listOfCellKey.GetEnumerator()

            Case CellKeyStorageType.MultiSmallCellKey
                enumerator = smallKeys.GetEnumerator()

            Case CellKeyStorageType.MultiBigCellKey
                enumerator = bigKeys.GetEnumerator()

            Case Else
                enumerator = Nothing

        End Select
        Return enumerator
    End Function

    ''' <summary>
    ''' Non-generic enumeration forwards to the typed enumerator, so both yield the same keys.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

#End Region

End Class
End Namespace
