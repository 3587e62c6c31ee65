' Event data carrying only the row view group whose rule changed.
Namespace DataModelView
    Public Class RowViewGroupRuleChangedEventArgs
        Inherits RowViewGroupEventArgsBase

        Friend Sub New(group As RowViewGroup)
            MyBase.New(group)
        End Sub

    End Class
End Namespace
