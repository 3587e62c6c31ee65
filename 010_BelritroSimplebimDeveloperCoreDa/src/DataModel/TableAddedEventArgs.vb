Namespace DataModel
    ''' <summary>
    ''' Defines the <see cref="System.EventArgs" /> required for the TableAdded event.
    ''' </summary>
    Public Class TableAddedEventArgs : Inherits EventArgs
        ''' <summary>
        ''' Instanciates a new event argument instance.
        ''' </summary>
        ''' <param name="item">The <see cref="Table">Table</see> added.</param>
        Friend Sub New(item As Table)
            ' The constructor is Friend, so only this assembly creates this data. The item is
            ' stored without a Nothing check.
            _Table = item
        End Sub

        Private _Table As Table

        ''' <summary>
        ''' The <see cref="Table">Table</see> added.
        ''' </summary>
        Public ReadOnly Property Table As Table
            Get
                Return _Table
            End Get
        End Property
    End Class

End Namespace
