' The base constructor passes the new command to OnCreated. Subclasses must state whether they can
' be undone, supply their undo command and give their level.
Namespace Commands
Partial Public MustInherit Class CommandBase

#Region "Constructor"
    Protected Sub New()
        MyBase.New
        OnCreated(Me)
    End Sub
#End Region

#Region "Properties"
    Public MustOverride ReadOnly Property IsUndoable As Boolean

    Public MustOverride ReadOnly Property Undo As CommandBase

    Public MustOverride ReadOnly Property Level As CommandLevel
#End Region

End Class
End Namespace
