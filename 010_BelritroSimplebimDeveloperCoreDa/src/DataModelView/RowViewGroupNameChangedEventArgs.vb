' Event data for a renamed row view group, keeping the previous name alongside the group held by
' the base.
Namespace DataModelView
    Public Class RowViewGroupNameChangedEventArgs
        Inherits RowViewGroupEventArgsBase

        Friend Sub New(oldName As String, group As RowViewGroup)
            MyBase.New(group)
            Me.OldName = oldName
        End Sub

        Public ReadOnly Property OldName As String
    End Class
End Namespace
