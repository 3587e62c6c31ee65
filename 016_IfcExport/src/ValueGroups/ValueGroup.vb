' Collects cell sort keys under a name, and compares groups by name and by their keys regardless
' of the order they were added in. GetHashCode returns a cached value that only Refresh updates,
' so Refresh must run after the last AddItem and before the group is used as a hash key.
Imports System.Collections.ObjectModel
Imports CellSorting


Namespace ValueGroups
<DebuggerDisplay("Name = {Name}, Count = {ValueCount}")> _
Friend Class ValueGroup
    Private nameValue As String
    Private propertyvalues As List(Of CellSortKey)
    Private hashValue As Integer
    Private calculatedHash As Integer

    Friend Sub New(ByVal name As String)
        Me.nameValue = name
        Me.propertyvalues = New List(Of CellSortKey)()
    End Sub

    Friend ReadOnly Property Name As String
        Get
            Return Me.nameValue
        End Get
    End Property

    Friend ReadOnly Property Items As ReadOnlyCollection(Of CellSortKey)
        Get
            Return Me.propertyvalues.AsReadOnly
        End Get
    End Property

    Friend ReadOnly Property ValueCount As Integer
        Get
            Return Me.propertyvalues.Count
        End Get
    End Property

    Friend Sub AddItem(ByVal value As CellSortKey)
        Me.propertyvalues.Add(value)
        ' Marks the cached hash as stale, so the next calcHash sorts the list again and recomputes
        ' the hash.
        Me.isCalculated = False
    End Sub

    Friend ReadOnly Property HasItems As Boolean
        Get
            Return Me.ValueCount > 0
        End Get
    End Property

    Public Overrides Function GetHashCode() As Integer
        Return Me.hashValue
    End Function

    Private isCalculated As Boolean

    Public Sub Refresh()
        Me.calcHash()

        Me.hashValue = Me.calculatedHash
    End Sub

    Private Sub calcHash()
        If Me.isCalculated Then Return
        ' Sorting gives equal sets of keys the same order, so that Equals can compare them by
        ' position; for example, [b, a] and [a, b] both become [a, b].
        Me.propertyvalues.Sort()
        Me.calculatedHash = 0
        For Each item In Me.propertyvalues
            Me.calculatedHash = Me.calculatedHash Xor item.GetHashCode
        Next
        Me.isCalculated = True
    End Sub

    Public Overrides Function Equals(ByVal o As Object) As Boolean
        If o Is Nothing OrElse Not TypeOf o Is ValueGroup Then Return False
        Dim va As ValueGroup = DirectCast(o, ValueGroup)

        If Not va.Name = Me.Name Then Return False
        If Not va.ValueCount = Me.ValueCount Then Return False
        ' Equals needs these calls because they also sort both lists before the positional loop
        ' below.
        Me.calcHash()
        va.calcHash()
        ' This is only a quick rejection. XOR hashes can collide, so [x, x] and [y, y] both give
        ' 0, and the loop below still has to compare each key.
        If Not Me.calculatedHash = va.calculatedHash Then Return False


        For i As Integer = 0 To Me.ValueCount - 1
            Dim v As CellSortKey = Me.propertyvalues.Item(i)
            Dim vax As CellSortKey = va.Items.Item(i)
            If Not v.Equals(vax) Then Return False
        Next

        Return True
End Function

End Class

End Namespace
