Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel
    ''' <summary>
    ''' Provides the data for the <see cref="TableBase.RowRemoved"></see> event.
    ''' </summary>
    Public Class RowRemovedEventArgs : Inherits EventArgs
        ''' <summary>
        ''' Initializes a new instance of the <see cref="RowRemovedEventArgs"/> class.
        ''' </summary>
        ''' <param name="rowRef">A <see cref="ReferenceValue">ReferenceValue</see> representing the row that was removed.</param>
        Friend Sub New(rowRef As ReferenceValue)
            MyBase.New()
            ' The removed row is known only through this ReferenceValue. No Row object is held,
            ' and the value is not checked for Nothing.
            _RowReference = rowRef
        End Sub

        Private _RowReference As ReferenceValue

        ''' <summary>
        ''' A <see cref="ReferenceValue">ReferenceValue</see> representing the row that was removed.
        ''' </summary>
        Public ReadOnly Property RowReference As ReferenceValue
            Get
                Return _RowReference
            End Get
        End Property
    End Class

End Namespace
