' Declares the column kind for single mixed values: one value per row, type Mixed, not numeric and
' not a reference column.
Namespace DataModel.Columns
    Public NotInheritable Class MixedColumn
        Inherits ColumnBase

#Region " Properties "

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return DataCube.AggregationType.Single
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return DataModel.Columns.ColumnType.Mixed
            End Get
        End Property

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                ' This is the same text that MixedListColumn returns, so this string alone does
                ' not tell single from list mixed columns; AggregationType does.
                Return "Mixed"
            End Get
        End Property

        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsReferenceColumn As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

    End Class
End Namespace
