' The abstract base for cell values that hold exactly one entry, reporting Single aggregation and
' a fixed count of one.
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
