' The base the referenced-by row containers (single, list, set) inherit: written from the members they override.
Namespace DataModel.ReferencedBy

    Friend MustInherit Class ReferencedByRowsContainerBase

        Friend MustOverride Sub Add(ByVal rowKeyValue As Integer)
        Friend MustOverride Function Remove(rowKeyValue As Integer, fromRowKeyValue As Integer) As Boolean
        Friend MustOverride Sub Close()
        Friend MustOverride Sub AppendToRowReferenceList(list As CellValues.ReferenceValueList)
        Friend MustOverride Function Contains(rowKeyValue As Integer, fromRowKeyValue As Integer) As Boolean
        Friend MustOverride ReadOnly Property Count As Integer
        Friend MustOverride Sub Deflate()
        Friend MustOverride Function GetEnumeratorInternal() As Global.System.Collections.Generic.IEnumerator(Of Integer)

    End Class

End Namespace
