Namespace DataModelView
    Public Class RowViewGroupNameChangedEventArgs
        Inherits RowViewGroupEventArgsBase

        ''' <summary>
        ''' Holds the group's name before the change.
        ''' </summary>
        Public ReadOnly Property OldName As String
    End Class
End Namespace
