' Gives the list-valued text column its fixed identity answers: the same String column type as the
' single-value text column, but List aggregation, its own type string, and no numeric or reference
' status.
Namespace DataModel.Columns
    Public NotInheritable Class StringListColumn
        Inherits ColumnBase

#Region "Properties"
        ''' <summary>
        ''' StringColumn reports Single for the same String ColumnType, so List aggregation is what
        ''' separates the two.
        ''' </summary>
        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return AggregationType.List
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return ColumnType.String
            End Get
        End Property

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return Constants.DataCube_Core_ColumnTypeAsString_StringListColumn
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
