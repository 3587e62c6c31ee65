' Declares the column kind for a single reference per row: type Reference, Single aggregation,
' with IsReferenceColumn set and IsNumericColumn cleared.
Namespace DataModel.Columns
    Public NotInheritable Class ReferenceColumn
        Inherits ColumnBase

#Region " Properties "

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return "Reference"
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return DataModel.Columns.ColumnType.Reference
            End Get
        End Property

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return DataCube.AggregationType.Single
            End Get
        End Property

        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsReferenceColumn As Boolean
            Get
                ' ReferenceListColumn and ReferencedByColumn return the same flag, so a test on
                ' IsReferenceColumn groups all three regardless of ColumnType or aggregation.
                Return True
            End Get
        End Property

#End Region

    End Class
End Namespace
