' Declares the column kind for a list of references per row: List aggregation, reference flag set,
' numeric flag cleared.
Namespace DataModel.Columns
    Public NotInheritable Class ReferenceListColumn
        Inherits ColumnBase

#Region " Properties "

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                ' Unlike the Mixed pair, this text differs from ReferenceColumn's "Reference" even
                ' though ColumnType below is the same Reference value, so this string separates
                ' single from list reference columns.
                Return "ReferenceList"
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return DataModel.Columns.ColumnType.Reference
            End Get
        End Property

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return DataCube.AggregationType.List
            End Get
        End Property

        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsReferenceColumn As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

    End Class
End Namespace
