' Shared base for row view group event data: derived arguments pass their group in, and IsDisposed
' reads that group's state on each call instead of storing it.
Namespace DataModelView
    Public MustInherit Class RowViewGroupEventArgsBase
        Inherits EventArgs

        Friend Sub New(group As RowViewGroup)
            Me.Group = group
        End Sub

        Public ReadOnly Property Group As RowViewGroup
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.Group.IsDisposed
            End Get
        End Property

    End Class
End Namespace
