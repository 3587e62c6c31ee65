' Tracks which integer keys in the inclusive range minKey..maxKey are present, using one bit per
' key in a BitArray indexed by key - minKey, plus a separate running count. Enumeration passes
' this same BitArray to KeyRangeFilterEnumerator, which yields the set keys in ascending order.
Option Strict On

Namespace Collections
Public Class KeyRangeFilter
    Implements IEnumerable(Of Integer)

    Private list As BitArray
    Private Step_ As Integer
    Private lowKey As Integer
    Private itemCount As Integer

    Public Sub New(minKey As Integer, maxKey As Integer)
        Me.lowKey = minKey
        Me.Step_ = maxKey - minKey + 1
        Me.list = New BitArray(Me.Step_)
    End Sub

    ''' <summary>
    ''' The count changes only when the bit actually flips, so adding a present key twice or
    ''' removing an absent one leaves Count unchanged. Keys outside the range make the BitArray
    ''' index throw.
    ''' </summary>
    Public Sub Add(key As Integer)
        If Not list(key - lowKey) Then
            list(key - lowKey) = True
            Me.itemCount += 1
        End If
    End Sub
    Public Sub Remove(key As Integer)
        If list(key - lowKey) Then
            list(key - lowKey) = False
            Me.itemCount -= 1
        End If
    End Sub
    Default Public ReadOnly Property Contains(key As Integer) As Boolean
        Get
            Return list(key - lowKey)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Me.itemCount
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of Integer) Implements IEnumerable(Of Integer).GetEnumerator
        Return New KeyRangeFilterEnumerator(list, lowKey)
    End Function
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function

    Friend ReadOnly Property StepSize As Integer
        Get
            Return Me.Step_
        End Get
    End Property
    Friend ReadOnly Property MinKey As Integer
        Get
            Return Me.lowKey
        End Get
    End Property
    Friend ReadOnly Property IsSet(index As Integer) As Boolean
        Get
            Return list(index)
        End Get
    End Property
End Class
End Namespace
