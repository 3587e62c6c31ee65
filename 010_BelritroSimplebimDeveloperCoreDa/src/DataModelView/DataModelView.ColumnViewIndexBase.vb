' Keeps in-memory indexes of record numbers for data model views. RecordIndex is a plain set of
' record indexes, while ValueIndex maps record indexes to values of a structure type and back.
' ValueIndex keeps a forward map from record to value beside two reverse maps, one for values held
' by exactly one record and one for values held by several, plus an optional single value.
' ValueStatus is derived from these, and Remove, Items, IndexesOf, CountOf and ValueCount each
' branch on it. The maps therefore have to stay in step, because each query reads only the map
' that the status points it to.
Namespace DataModelView

    Friend Class RecordIndex

        Private _recordHashSet As HashSet(Of Integer)

        Friend Sub New()
            _recordHashSet = New HashSet(Of Integer)
        End Sub


        ''' <summary>
        ''' A duplicate is never stored; it only produces a debug report, so the set holds each
        ''' record index once.
        ''' </summary>
        Friend Sub Add(ByVal value As Integer)
            If _recordHashSet.Contains(value) Then
                Application.ReportDebug($"Warning. Attempted to add duplicate value ({value}) to the Index.")
            Else
                _recordHashSet.Add(value)
            End If
        End Sub


        Friend Function Remove(value As Integer) As Boolean
            Return _recordHashSet.Remove(value)
        End Function


        Friend ReadOnly Property Count As Integer
            Get
                Return _recordHashSet.Count
            End Get
        End Property

        ''' <summary>
        ''' Hands out the internal set itself, so anything added through it bypasses the duplicate
        ''' check in Add.
        ''' </summary>
        Friend ReadOnly Property Items As HashSet(Of Integer)
            Get
                Return _recordHashSet
            End Get
        End Property

        Friend ReadOnly Property Contains(item As Integer) As Boolean
            Get
                Return _recordHashSet.Contains(item)
            End Get
        End Property

        Friend ReadOnly Property Any As Boolean
            Get
                Return Me.Count > 0
            End Get
        End Property

    End Class


    ''' <summary>
    ''' T is limited to structures so that the [single] field can be a Nullable of T.
    ''' </summary>
    Friend Class ValueIndex(Of T As Structure)

        ''' <summary>
        ''' When this has a value, the status is SingleValue and the queries below answer from it
        ''' and the forward map without reading the reverse maps.
        ''' </summary>
        Private [single] As T?
        Private manyValueIndexRecordHashSet As Dictionary(Of T, HashSet(Of Integer))
        Private uniqueIndexValueIndexRecord As Dictionary(Of T, Integer)
        Private indexUniqueIndexValueRecord As Dictionary(Of Integer, T)

        Friend Sub New()
            MyBase.New()
            manyValueIndexRecordHashSet = New Dictionary(Of T, HashSet(Of Integer))
            uniqueIndexValueIndexRecord = New Dictionary(Of T, Integer)
            indexUniqueIndexValueRecord = New Dictionary(Of Integer, T)
        End Sub


        ''' <summary>
        ''' The checks run in a fixed order: no records, then [single], then whether any value is
        ''' shared. Example: records holding 1, 2 and 2 with [single] unset leave the shared map
        ''' non-empty, so the result is MultipleValues.
        ''' </summary>
        Friend ReadOnly Property ValueStatus As ColumnViewIndexBase.ValueStatus
            Get
                If indexUniqueIndexValueRecord.Count = 0 Then
                    Return ColumnViewIndexBase.ValueStatus.NoValues
                End If
                If Me.[single].HasValue Then
                    Return ColumnViewIndexBase.ValueStatus.SingleValue
                End If
                If manyValueIndexRecordHashSet.Count = 0 Then
                    Return ColumnViewIndexBase.ValueStatus.UniqueValues
                End If
                Return ColumnViewIndexBase.ValueStatus.MultipleValues
            End Get
        End Property


        ''' <summary>
        ''' An index that was never recorded is ignored.
        ''' </summary>
        Friend Sub Remove(index As Integer)
            Dim value As T = Nothing
            If Not indexUniqueIndexValueRecord.TryGetValue(index, value) Then
                Return
            End If

            ' In this state only [single] changes, and only when the last record goes; the reverse
            ' maps are not touched.
            If Me.ValueStatus = ColumnViewIndexBase.ValueStatus.SingleValue Then
                If indexUniqueIndexValueRecord.Count = 1 Then
                    Me.[single] = Nothing
                End If
            ElseIf Not uniqueIndexValueIndexRecord.Remove(value) Then
                Dim hs As HashSet(Of Integer) = New HashSet(Of Integer)
                If manyValueIndexRecordHashSet.TryGetValue(value, hs) Then
                    hs.Remove(index)
                    ' Example: records 4 and 9 share value 2, so the shared map has 2 mapped to
                    ' {4, 9}. Removing 4 leaves {9}, so 2 moves to the unique map as 2 mapped to
                    ' 9.
                    If hs.Count = 1 Then
                        uniqueIndexValueIndexRecord.Add(value, hs.First())
                        manyValueIndexRecordHashSet.Remove(value)
                    End If
                End If
            End If

            ' This runs last so that ValueStatus above is worked out while the record is still
            ' counted.
            indexUniqueIndexValueRecord.Remove(index)
        End Sub


        Friend Function Items() As List(Of T)
            ' Return all recorded unique values. Used, for example, as the srouce for View choices.
            Dim ls As New List(Of T)
            Select Case Me.ValueStatus
                Case ColumnViewIndexBase.ValueStatus.SingleValue
                    ls.Add(Me.[single].Value)
                Case Else
                    ' Shared values come before unique ones, so the list follows neither record
                    ' order nor value order.
                    ls.AddRange(manyValueIndexRecordHashSet.Keys)
                    ls.AddRange(uniqueIndexValueIndexRecord.Keys)
            End Select
            Return ls
        End Function

        Friend Function IndexesOf(value As T) As List(Of Integer)
            ' Return all indexes. 
            ' If there is no value, return an empty list.
            ' If there is a signle value, return all indexes.

            Dim ls As New List(Of Integer)
            Dim hs As HashSet(Of Integer) = Nothing

            ' The value argument is not compared here; every recorded index is returned.
            If Me.ValueStatus = ColumnViewIndexBase.ValueStatus.SingleValue Then
                ls.AddRange(indexUniqueIndexValueRecord.Keys)
            Else
                Dim retIndex As Integer
                If uniqueIndexValueIndexRecord.TryGetValue(value, retIndex) Then
                    ls.Add(retIndex)
                ElseIf manyValueIndexRecordHashSet.TryGetValue(value, hs) Then
                    ' find index record hashset data for multiple value
                    ls.AddRange(hs)
                End If
            End If

            Return ls
        End Function

        ''' <summary>
        ''' Counts the records holding the value and gives 0 when it is absent. In SingleValue state
        ''' it gives the total record count whatever value is passed.
        ''' </summary>
        Friend Function CountOf(value As T) As Integer
            If Me.ValueStatus = ColumnViewIndexBase.ValueStatus.SingleValue Then
                Return indexUniqueIndexValueRecord.Keys.Count
            End If

            Dim retIndex As Integer
            If uniqueIndexValueIndexRecord.TryGetValue(value, retIndex) Then
                Return 1
            End If

            Dim hs As HashSet(Of Integer) = Nothing
            If manyValueIndexRecordHashSet.TryGetValue(value, hs) Then
                Return hs.Count
            End If
            Return 0
        End Function

        ''' <summary>
        ''' This is the number of distinct values, while RecordCount is the number of records.
        ''' </summary>
        Friend ReadOnly Property ValueCount As Integer
            Get
                If Me.ValueStatus = ColumnViewIndexBase.ValueStatus.SingleValue Then
                    Return 1
                End If
                Return uniqueIndexValueIndexRecord.Count + manyValueIndexRecordHashSet.Count
            End Get
        End Property

        Friend ReadOnly Property RecordCount As Integer
            Get
                Return indexUniqueIndexValueRecord.Count
            End Get
        End Property

        Friend ReadOnly Property HasValues As Boolean
            Get
                Return Not (Me.ValueStatus = ColumnViewIndexBase.ValueStatus.NoValues)
            End Get
        End Property

        ''' <summary>
        ''' Gives Nothing when empty, otherwise the value of whichever entry the dictionary
        ''' enumerates first, which need not be the lowest index.
        ''' </summary>
        Friend ReadOnly Property FirstValue As T?
            Get
                Dim result As T? = Nothing
                If indexUniqueIndexValueRecord.Count = 0 Then
                    Return result
                End If
                Return indexUniqueIndexValueRecord.First().Value
            End Get
        End Property

        Friend ReadOnly Property ContainsIndex(index As Integer) As Boolean
            Get
                Return indexUniqueIndexValueRecord.ContainsKey(index)
            End Get
        End Property

        ''' <summary>
        ''' Returns the live forward map, so edits through it are not mirrored in the reverse maps
        ''' or in [single].
        ''' </summary>
        Friend ReadOnly Property IndexValues As Dictionary(Of Integer, T)
            Get
                Return indexUniqueIndexValueRecord
            End Get
        End Property

    End Class

End Namespace
