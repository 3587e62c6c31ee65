Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel
' Written for part 010 from its caller (ModelTableCollection.LoadCells): a stored cell whose status is
' not Available comes back with that status and its type name, without a value.
Partial Public MustInherit Class RowCellCollection

    Friend Sub SetStatus(ByVal columnKeyValue As Integer, ByVal status As CellStatus, ByVal typeName As String)
        Dim cell As New Cell(status, Me.Parent, Me.Parent.Table.Columns.ItemByKeyValue(columnKeyValue))
        If Not String.IsNullOrEmpty(typeName) Then cell.SetTypeName(typeName)
        SetCell(cell, False)
    End Sub

End Class
End Namespace
