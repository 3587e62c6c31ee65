Namespace DataModel
    ''' <summary>
    ''' The <see cref="System.EventArgs">event data</see> for the
    ''' <see cref="RowGroup.CollectRowsFromChildGroupsChanged">ColectRowsFromChildGroupsChanged</see> event.
    ''' </summary>
    Public Class RowGroupCollectRowsFromChildGroupsChangedEventArgs : Inherits RowGroupEventArgsBase

        ''' <summary>
        ''' Creates a new instance of <see cref="RowGroupCollectRowsFromChildGroupsChangedEventArgs">RowGroupCollectRowsFromChildGroupsChangedEventArgs</see>.
        ''' </summary>
        ''' <param name="group">The <see cref="RowGroupBase">group</see>.</param>
        Friend Sub New(group As RowGroupBase)
            ' Carries only the group. No previous value of the setting is stored in this event
            ' data.
            MyBase.New(group)
        End Sub
    End Class

End Namespace
