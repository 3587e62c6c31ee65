Option Strict On
' Added for part 016's IFC exporter (its instance ids by row key): KeyRangeDictionary declares no constructor, so
' step_ stayed 0 and the storage Nothing, and every lookup failed.
Namespace Collections
Partial Public Class KeyRangeDictionary(Of TValue)

    ''' <summary>
    ''' A dictionary for the keys minKey through maxKey, in blocks of 4000 keys (the block size KeyRangeDictionary.Repeat.vb
    ''' names), each block a dictionary keyed by the full key.
    ''' </summary>
    Public Sub New(minKey As Integer, maxKey As Integer)
        Me.minKey = minKey
        Me.step_ = 4000
        Me.maxLimit = CInt((CLng(maxKey) - minKey) \ Me.step_) + 1
        Me.groups = New List(Of Dictionary(Of Integer, TValue))(Me.maxLimit)
        For i As Integer = 1 To Me.maxLimit
            Me.groups.Add(New Dictionary(Of Integer, TValue))
        Next
    End Sub

End Class
End Namespace
