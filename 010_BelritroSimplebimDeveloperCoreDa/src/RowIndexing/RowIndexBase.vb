Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace Global.RowIndexing
    ''' <summary>
    ''' The row ids of one table (ACID) and group (AGID), written from the members RowIndexList
    ''' overrides and reads (it was defined nowhere).
    ''' </summary>
    Friend MustInherit Class RowIndexBase

        Protected ACID As Integer
        Protected AGID As Integer

        Friend MustOverride ReadOnly Property Count() As Integer
        Friend MustOverride Sub Add(objectId As Integer)
        Friend MustOverride Function Remove(groupId As Integer, objectId As Integer, removeAll As Boolean) As Boolean
        Friend MustOverride Function Contains(groupId As Integer, objectId As Integer) As Boolean
        Friend MustOverride Sub Close()
        Friend MustOverride Sub Deflate()
        Friend MustOverride Sub AppendToRowReferenceList(rvl As ReferenceValueList)
        Friend MustOverride Function GetEnumeratorInternal() As IEnumerator(Of Integer)

    End Class
End Namespace
