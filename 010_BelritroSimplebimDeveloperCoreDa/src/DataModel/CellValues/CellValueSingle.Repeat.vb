' Base for cell values holding exactly one item: aggregation is fixed to Single and Count to 1, so
' subclasses supply only value-specific members.
Namespace DataModel.CellValues
    Public MustInherit Class CellValueSingle
        Inherits CellValueBase

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return AggregationType.Single
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return 1
            End Get
        End Property
    End Class
End Namespace
