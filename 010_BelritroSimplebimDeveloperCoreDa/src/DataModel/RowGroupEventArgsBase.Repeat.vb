Namespace DataModel
    ''' <summary>
    ''' Defines the base for the <see cref="System.EventArgs">event data</see> that concern a
    ''' <see cref="RowGroup">row group</see>.
    ''' </summary>
    Public MustInherit Class RowGroupEventArgsBase : Inherits EventArgs
        ''' <summary>
        ''' Friend plus MustInherit means only derived classes in this assembly can create row-group
        ''' event data. The group is stored without a check.
        ''' </summary>
        Friend Sub New(group As RowGroupBase)
            MyBase.New()
            _Group = group
        End Sub

        Private _Group As RowGroupBase

        ''' <summary>
        ''' The <see cref="RowGroup">row group</see> in question.
        ''' </summary>
        Public ReadOnly Property Group As RowGroupBase
            Get
                Return _Group
            End Get
        End Property
    End Class

End Namespace
