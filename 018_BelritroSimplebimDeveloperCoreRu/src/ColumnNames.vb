' Written for part 018: the column key holder Octree.HasReferenceGeometry reads and the first commit
' lacks. The key is a plain identity source key (RowHelper.TryGetReferenceValueList(String, …)), in
' the form part 017 uses for its own DC columns ("ReferencedBy", "CoordinateIndex").
Friend NotInheritable Class ColumnNames
    Public Const ParentRowIdList As String = "ParentRowIdList"

    Private Sub New()
    End Sub
End Class
