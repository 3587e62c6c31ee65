' Event data for a changed row view group property: the old value is stored at construction, while
' the type information and the new value are read from the property on each access.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView
    Public Class RowViewGroupPropertyValueChangeEventArgs
        Inherits RowViewGroupEventArgsBase

        Friend Sub New(group As RowViewGroup, [property] As RowGroupProperty, oldValue As CellValueBase)
            MyBase.New(group)
            Me.[Property] = [property]
            Me.OldValue = oldValue
        End Sub

        Public ReadOnly Property [Property] As RowGroupProperty

        Public ReadOnly Property DataType As Columns.ColumnType
            Get
                Return Me.[Property].Definition.DataType
            End Get
        End Property

        Public ReadOnly Property AggregationType As AggregationType
            Get
                Return Me.[Property].Definition.AggregationType
            End Get
        End Property

        Public ReadOnly Property OldValue As CellValueBase

        ''' <summary>
        ''' Because it is resolved on each call, this gives the property's value at read time, which
        ''' may differ from its value when the event was raised.
        ''' </summary>
        Public ReadOnly Property NewValue As CellValueBase
            Get
                Return Me.[Property].ResolvedValue
            End Get
        End Property

    End Class
End Namespace
