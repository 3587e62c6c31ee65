' Names a read-only collection of ColumnView items, adding no members to its base.
Namespace DataModelView

    Public Class ColumnViewReadOnlyCollection
        Inherits Collections.ChainedReadOnlyCollection(Of ColumnView)

    End Class

End Namespace
