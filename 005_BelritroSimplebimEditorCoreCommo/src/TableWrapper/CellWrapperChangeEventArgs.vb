Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace TableWrapper
    ''' <summary>
    ''' Provides information about a change in a Cell value.
    ''' </summary>
    Public Class CellWrapperChangeEventArgs

        Inherits EventArgs

        ''' <summary>
        ''' Row and Column together locate the changed cell.
        ''' </summary>
        Private _row As Row
        Private _column As Column
        ''' <summary>
        ''' Status and value are kept as separate old/new pairs, so a handler must compare each pair
        ''' to see what changed.
        ''' </summary>
        Private _oldStatus As DataModel.CellStatus
        Private _oldValue As DataModel.CellValueBase
        Private _newStatus As DataModel.CellStatus
        Private _newValue As DataModel.CellValueBase

        Friend Sub New(row As Row, column As Column, oldStatus As DataModel.CellStatus, oldValue As DataModel.CellValueBase, newStatus As DataModel.CellStatus, newValue As DataModel.CellValueBase)
            _row = row
            _column = column
            _oldStatus = oldStatus
            _oldValue = oldValue
            _newStatus = newStatus
            _newValue = newValue
        End Sub


        ''' <summary>
        ''' Gets the Row that contains the cell that changed.
        ''' </summary>
        Public ReadOnly Property Row As Row
            Get
                Return _row
            End Get
        End Property

        ''' <summary>
        ''' Gets the Column that contains the cell that changed.
        ''' </summary>
        Public ReadOnly Property Column As Column
            Get
                Return _column
            End Get
        End Property


        ''' <summary>
        ''' Gets the old CellStatus.
        ''' </summary>
        Public ReadOnly Property OldStatus As DataModel.CellStatus
            Get
                Return _oldStatus
            End Get
        End Property


        ''' <summary>
        ''' Gets the old CellValue.
        ''' </summary>
        Public ReadOnly Property OldValue As DataModel.CellValueBase
            Get
                Return _oldValue
            End Get
        End Property


        ''' <summary>
        ''' Gets the new CellStatus.
        ''' </summary>
        Public ReadOnly Property NewStatus As DataModel.CellStatus
            Get
                Return _newStatus
            End Get
        End Property


        ''' <summary>
        ''' Gets the new CellValue.
        ''' </summary>
        Public ReadOnly Property NewValue As DataModel.CellValueBase
            Get
                Return _newValue
            End Get
        End Property

    End Class
End Namespace
