' Wraps a data-model cell value change for the view layer, adding whether the affected row is
' filtered in.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView

    Public Class CellValueChangeEventArgs
        Inherits DataModel.CellValueChangeEventArgs

        ''' <summary>
        ''' The base copy constructor carries over all data of the original change.
        ''' </summary>
        Friend Sub New(other As DataModel.CellValueChangeEventArgs, isRowFilteredIn As Boolean)
            MyBase.New(other)
            Me.IsRowFilteredIn = isRowFilteredIn
        End Sub

        ''' <summary>
        '''     Gets whether the <see cref="Cell.Row">Cell.Row</see> is filtered
        '''     in.
        ''' </summary>
        Public ReadOnly Property IsRowFilteredIn As Boolean

    End Class

End Namespace
