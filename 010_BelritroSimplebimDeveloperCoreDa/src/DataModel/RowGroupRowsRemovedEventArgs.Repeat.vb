Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace DataModel
    ''' <summary>
    ''' Stellt den Event-Parameter für das <see cref="RowGroup.RowsRemoved">RowsRemoved</see> Ereignis zur Verfügung.
    ''' </summary>
    Public Class RowGroupRowsRemovedEventArgs : Inherits RowGroupRowsChangedEventArgsBase
        ''' <summary>
        ''' Creates a new instance of <see cref="RowGroupRowsRemovedEventArgs">RowGroupRowsRemovedEventArgs</see>.
        ''' </summary>
        ''' <param name="group">The <see cref="RowGroup">group</see>.</param>
        ''' <param name="rows">The <see cref="RowCollection">rows</see> that were removed.</param>
        Friend Sub New(group As RowGroupBase, rows As RowCollection)
            ' The rows should hold only the removed rows. HasRows and Rows report this collection
            ' rather than the group's current contents.
            MyBase.New(group, rows)
        End Sub
    End Class
End Namespace
