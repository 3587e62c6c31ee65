' Keeps a bounded undo and redo history of RewindItem changes in a circular array and replays them
' on each item's Bucket3D. Call add after a change has been applied. rewind reverses the latest
' applied item, and forward applies the next one again. Live items sit in the slots after _start
' up to _end. A Nothing slot after _end marks the end of the redo history.
Namespace Geometry3D
<CLSCompliant(False)> _
Public Class Rewinder

    ''' <summary>
    ''' Holds capacity+1 slots. The slot at _start never holds a live item, so at most capacity
    ''' changes are kept.
    ''' </summary>
    Private _store() As RewindItem

    ''' <summary>
    ''' _end is the slot of the most recently applied item. When _start equals _end, there is
    ''' nothing to rewind.
    ''' </summary>
    Private _start As Integer
    Private _end As Integer

    Private _capacity As Integer

    Public Sub New()
        Me.New(10)
    End Sub

    Public Sub New(ByVal size As Integer)
        ' ReDim takes the upper bound, so a size of 10 gives indices 0 to 10, which is eleven
        ' slots.
        ReDim _store(size)
        _start = 0
        _end = 0
        _capacity = size
    End Sub

    Public Sub [add](ByVal rewinder As RewindItem)
        ' Items whose two collections are both empty are ignored. When the ring is full, increase
        ' drops the oldest item.
        If rewinder.ObjectHandles.Count > 0 Or rewinder.Handles2.Count > 0 Then
            increase()
            _store(_end) = rewinder
            ' Entries past the new end belong to an abandoned history.
            _store(Increase1(_end)) = Nothing
        End If

    End Sub

    'returns false if it is start
    Public Function rewind() As Boolean
        If Not decreace() Then
            Return False
        End If

        ' decreace has already moved _end back, so the item being undone is in the slot just after
        ' it.
        Dim item As RewindItem = _store(Increase1(_end))

        ' For set-type changes, undoing removes Handles2 and restores ObjectHandles. Add and
        ' remove types perform the inverse operation on ObjectHandles.
        Select Case item.RewindType1
            Case VisualizationType.setSelection
                item.Bucket.RemoveFromSelectionList(item.Handles2, False)
                item.Bucket.AddToSelection(item.ObjectHandles(), False)

            Case VisualizationType.addToIsolation
                item.Bucket.RemoveFromFilterList(item.ObjectHandles(), False)


            Case VisualizationType.removeFromIsolation
                item.Bucket.AddtoFilter(item.ObjectHandles(), False)


            Case VisualizationType.setIsolation
                item.Bucket.RemoveFromFilterList(item.Handles2, False)
                item.Bucket.AddtoFilter(item.ObjectHandles(), False)

            Case VisualizationType.addToSelection
                item.Bucket.RemoveFromSelectionList(item.ObjectHandles, False)

            Case VisualizationType.removeFromSelection
                item.Bucket.AddToSelection(item.ObjectHandles, False)

            Case VisualizationType.doNothing


            Case Else
        End Select

        Return True
    End Function

    Public Function forward() As Boolean
        Dim item As RewindItem
        Dim bucket As Bucket3D = Nothing

        Dim rewinderType As VisualizationType

        ' Redo stops when the next slot is the reserved _start slot or was cleared by add.
        If Increase1(_end) = _start Or (_store(Increase1(_end)) Is Nothing) Then
            Return False
        End If

        increase()

        item = _store(_end)

        bucket = item.Bucket

        rewinderType = item.RewindType1

        Select Case rewinderType

            Case VisualizationType.setSelection
                bucket.RemoveFromSelectionList(item.ObjectHandles, False)
                bucket.AddToSelection(item.Handles2, False)

            Case VisualizationType.addToSelection
                bucket.AddToSelection(item.ObjectHandles(), False)

            Case VisualizationType.removeFromSelection
                bucket.RemoveFromSelectionList(item.ObjectHandles, False)

            Case VisualizationType.setIsolation
                bucket.RemoveFromFilterList(item.ObjectHandles, False)
                bucket.AddtoFilter(item.Handles2, False)

            Case VisualizationType.addToIsolation
                bucket.AddtoFilter(item.ObjectHandles, False)

            Case VisualizationType.removeFromIsolation
                bucket.RemoveFromFilterList(item.ObjectHandles, False)

            Case VisualizationType.doNothing


            Case Else
        End Select

        Return True

    End Function

    Public Function forwardAvailable() As Boolean
        Dim ret As Boolean = False

        If Increase1(_end) = _start Or (_store(Increase1(_end)) Is Nothing) Then
            ret = False
        Else
            ret = True
        End If

        Return ret
    End Function

    Public Function rewindAvailable() As Boolean
        Dim ret As Boolean = False

        If _end = _start Then
            ret = False
        Else
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Returns the most recently applied item. When nothing can be rewound, this is the _start
    ''' slot, which holds no live item.
    ''' </summary>
    Public Function getCurrent() As RewindItem
        Return _store(_end)
    End Function

    Private Function increase() As Boolean
        ' Moving _end onto _start would make the ring look empty, so _start advances first and the
        ' oldest item is dropped. For example, with capacity 10, _start 0 and _end 10 become
        ' _start 1 and _end 0.
        If Increase1(_end) = _start Then
            _start = Increase1(_start)
        End If

        _end = Increase1(_end)

        Return True
    End Function

    Private Function decreace() As Boolean
        If _end = _start Then
            Return False
        End If

        _end = Decrease1(_end)

        Return True

    End Function

    Private Function Increase1(ByVal a As Integer) As Integer
        ' Wraps from capacity to 0. capacity is the highest index, not the number of slots.
        If a + 1 <= _capacity Then
            Increase1 = a + 1
        Else
            Increase1 = 0
        End If
    End Function

    Private Function Decrease1(ByVal a As Integer) As Integer
        ' Wraps from 0 back to the highest index.
        If a - 1 >= 0 Then
            Decrease1 = a - 1
        Else
            Decrease1 = _capacity
        End If
    End Function

End Class
End Namespace
