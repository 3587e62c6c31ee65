Namespace DataModel
    ''' <summary>
    ''' The <see cref="System.EventArgs">event data</see> for the <see cref="RowGroup.Replaced"></see> event.
    ''' </summary>
    Public Class RowGroupReplacedEventArgs : Inherits RowGroupEventArgsBase

        ''' <summary>
        ''' Creates a new instance of <see cref="RowGroupReplacedEventArgs">RowGroupReplacedEventArgs</see>.
        ''' </summary>
        ''' <param name="group">The <see cref="RowGroupBase">group</see> that was replaced by <see cref="RowGroup.Relocate">Relocation</see>.</param>
        Friend Sub New(group As RowGroupBase)
            ' Only the replaced group is carried. This class adds no data beyond what the base
            ' stores.
            MyBase.New(group)
        End Sub
    End Class

End Namespace
