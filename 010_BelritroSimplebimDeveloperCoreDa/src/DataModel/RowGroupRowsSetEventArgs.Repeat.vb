Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace DataModel
    ''' <summary>
    ''' The <see cref="System.EventArgs">event data</see> for the 
    ''' <see cref="RowGroup.RowsSet">LocalRowsSet</see> event.
    ''' </summary>
    Public Class RowGroupRowsSetEventArgs : Inherits RowGroupRowsChangedEventArgsBase
        ''' <summary>
        ''' Creates a new instance of <see cref="RowGroupRowsSetEventArgs">RowGroupLocalRowsSetEventArgs</see>.
        ''' </summary>
        ''' <param name="group">The <see cref="RowGroup">group</see>.</param>
        Friend Sub New(group As RowGroupBase)
            ' No rows are passed here. The overrides below read them from Group instead.
            MyBase.New(group)
        End Sub

        ''' <summary>
        ''' A value indicating whether there are any <see cref="Rows">rows</see>  affected.
        ''' </summary>
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                ' The rows are read from Group when accessed. A listener therefore sees the
                ' group's local rows as they are when asked, not a snapshot from when the event
                ' was raised.
                Return Group.HasLocalRows
            End Get
        End Property

        ''' <summary>
        ''' The <see cref="RowReadOnlyCollection">rows</see>  affected.
        ''' </summary>
        Public Overrides ReadOnly Property Rows As RowReadOnlyCollection
            Get
                Return Group.LocalRows
            End Get
        End Property
    End Class

End Namespace
