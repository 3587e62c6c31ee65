' Written for part 010 from ModelView.AppearanceInfo.vb's use: the filtered-in mother rows of a model view by row key
' value, enumerated as key/row pairs. Nothing in the first commit declares it.
Namespace DataModelView
    Friend NotInheritable Class FilteredInRowCollection
        Inherits Dictionary(Of Integer, RowView)
    End Class
End Namespace
