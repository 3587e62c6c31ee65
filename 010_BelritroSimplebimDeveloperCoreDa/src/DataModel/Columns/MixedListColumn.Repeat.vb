' Declares the column kind for mixed values held as a list per row; it matches MixedColumn in
' every property but AggregationType, which here is List.
Namespace DataModel.Columns
    Public NotInheritable Class MixedListColumn
        Inherits ColumnBase

#Region " Properties "

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return DataCube.AggregationType.List
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                ' Because this shares ColumnType Mixed with MixedColumn, code that branches on
                ' ColumnType treats both alike and has to read AggregationType to handle lists.
                Return DataModel.Columns.ColumnType.Mixed
            End Get
        End Property

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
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
