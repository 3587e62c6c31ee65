Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace DataModel
    ''' <summary>
    ''' Stellt den Event-Parameter für das <see cref="RowGroup.RowsAdded">RowsAdded</see> Ereignis zur Verfügung.
    ''' </summary>
    Public Class RowGroupRowsAddedEventArgs : Inherits RowGroupRowsChangedEventArgsBase
        ''' <summary>
        ''' Creates a new instance of <see cref="RowGroupRowsAddedEventArgs">RowGroupLocalRowsAddedEventArgs</see>.
        ''' </summary>
        ''' <param name="group">The <see cref="RowGroup">group</see>.</param>
        ''' <param name="rows">The <see cref="RowCollection">rows</see> that were added.</param>
        Friend Sub New(group As RowGroupBase, rows As RowCollection)
            ' The rows should hold only the added rows. HasRows and Rows report this collection
            ' rather than the group's full row set.
            MyBase.New(group, rows)
        End Sub

    End Class

End Namespace
