' Base for cell values holding several items: aggregation is fixed to List, and subclasses must
' provide Deflate to shrink storage.
Namespace DataModel.CellValues
    Public MustInherit Class CellValueList
        Inherits CellValueBase

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return AggregationType.List
            End Get
        End Property

        Friend MustOverride Sub Deflate()

    End Class
End Namespace
