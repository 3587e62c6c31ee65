Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace DataModel
    ''' <summary>
    ''' The <see cref="System.EventArgs">event data</see> for the
    ''' <see cref="RowGroup.RowsCleared">LocalRowsCleared</see> event.
    ''' </summary>
    Public Class RowGroupRowsClearedEventArgs : Inherits RowGroupRowsChangedEventArgsBase
        ''' <summary>
        ''' Creates a new instance of <see cref="RowGroupRowsClearedEventArgs">RowGroupLocalRowsClearedEventArgs</see>.
        ''' </summary>
        ''' <param name="group">The <see cref="RowGroup">group</see>.</param>
        ''' <param name="localRows">The <see cref="RowCollection">local rows</see> before they were cleared.</param>
        Friend Sub New(group As RowGroupBase, localRows As RowCollection)
            ' Pass the local rows as captured before the clear. HasRows and Rows report this
            ' collection, not the group's current rows.
            MyBase.New(group, localRows)
        End Sub
    End Class

End Namespace
