Namespace DataModel
    ''' <summary>
    ''' Eventargs of RowGroup.ValueChanged-Event
    ''' </summary>
    ''' <remarks>20190422, introduced due to SD-6600</remarks>
    Public Class RowGroupPropertyValueChangeEventArgs
        Inherits RowGroupEventArgsBase

        ''' <summary>
        ''' The property and old value are stored here, while the new value is read from the
        ''' property on demand.
        ''' </summary>
        Private _property As RowGroupProperty
        Private _oldValue As CellValueBase

        Friend Sub New(ByVal group As RowGroupBase, ByVal [property] As RowGroupProperty, ByVal oldValue As CellValueBase)
            MyBase.New(group)
            Me._property = [property]
            Me._oldValue = oldValue
        End Sub

        ''' <summary>
        ''' Get the changed property
        ''' </summary>
        ''' <value>The changed property.</value>
        Public ReadOnly Property [Property] As RowGroupProperty
            Get
                Return Me._property
            End Get
        End Property

        ''' <summary>
        ''' Get the changed property's data type
        ''' </summary>
        ''' <value>The changed property's data type.</value>
        Public ReadOnly Property DataType As Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType
            Get
                ' Read from the property's definition at access time, not captured when the event
                ' is raised.
                Return Me.Property.Definition.DataType
            End Get
        End Property

        ''' <summary>
        ''' Get the changed property's aggregation type
        ''' </summary>
        ''' <value>The changed property's aggregation type.</value>
        Public ReadOnly Property AggregationType As AggregationType
            Get
                Return Me.Property.Definition.AggregationType
            End Get
        End Property

        ''' <summary>
        ''' Get the old value
        ''' </summary>
        ''' <value>The old value.</value>
        Public ReadOnly Property OldValue As CellValueBase
            Get
                Return Me._oldValue
            End Get
        End Property

        ''' <summary>
        ''' Get the new value
        ''' </summary>
        ''' <value>The new value.</value>
        Public ReadOnly Property NewValue As CellValueBase
            Get
                ' Reflects the property's resolved value at the moment of reading. CType fails
                ' with InvalidCastException if that value is not a CellValueBase.
                Return Me.Property.ResolvedValue
            End Get
        End Property

    End Class
End Namespace
