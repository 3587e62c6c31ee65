' Event data holding only the affected row view group, which the shared base class stores.
Namespace DataModelView
    Public Class RowViewGroupCollectRowsFromChildGroupsChangedEventArgs
        Inherits RowViewGroupEventArgsBase

        Friend Sub New(group As RowViewGroup)
            MyBase.New(group)
        End Sub

    End Class
End Namespace
