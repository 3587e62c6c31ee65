' The base the referenced-by row containers (single, list, set) inherit: written from the members they override,
' and from ReferenceRowList, which keeps one container per referencing column: ParentColumnIndex is the referencing
' table (the containers list their rows as references into it), ParentRowIndex the referencing column.
Namespace DataModel.ReferencedBy

    Friend MustInherit Class ReferencedByRowsContainerBase
        Implements IEnumerable(Of Integer)

        Private ReadOnly mParentColumnIndex As Integer
        Private ReadOnly mParentRowIndex As Integer

        Protected Sub New(ByVal parentColumnIndex As Integer, ByVal parentRowIndex As Integer)
            mParentColumnIndex = parentColumnIndex
            mParentRowIndex = parentRowIndex
        End Sub

        Friend ReadOnly Property ParentColumnIndex As Integer
            Get
                Return mParentColumnIndex
            End Get
        End Property

        Friend ReadOnly Property ParentRowIndex As Integer
            Get
                Return mParentRowIndex
            End Get
        End Property

        Friend MustOverride Sub Add(ByVal rowKeyValue As Integer)
        Friend MustOverride Function Remove(rowKeyValue As Integer, fromRowKeyValue As Integer) As Boolean
        Friend MustOverride Sub Close()
        Friend MustOverride Sub AppendToRowReferenceList(list As CellValues.ReferenceValueList)
        Friend MustOverride Function Contains(rowKeyValue As Integer, fromRowKeyValue As Integer) As Boolean
        Friend MustOverride ReadOnly Property Count As Integer
        Friend MustOverride Sub Deflate()
        Friend MustOverride Function GetEnumeratorInternal() As Global.System.Collections.Generic.IEnumerator(Of Integer)

        Public Function GetEnumerator() As Global.System.Collections.Generic.IEnumerator(Of Integer) Implements Global.System.Collections.Generic.IEnumerable(Of Integer).GetEnumerator
            Return Me.GetEnumeratorInternal()
        End Function

        Private Function GetEnumerator1() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumeratorInternal()
        End Function

    End Class

End Namespace
