Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel.Columns

    ''' <summary>
    ''' Provides access to a list of values of mixed types. Only empty values and double values are used by default.
    ''' Several incoming cell values are treated as list values, like PositionsCellValueProperty
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class MixedListColumn
        Inherits ColumnBase

        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
        End Sub

        ''' <summary>
        ''' List aggregation means each row holds a list of values rather than a single value.
        ''' </summary>
        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return Belritro.Simplebim.Developer.Core.DataCube.AggregationType.List
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return Columns.ColumnType.Mixed
            End Get
        End Property

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return "Mixed"
            End Get
        End Property

        ''' <summary>
        ''' Reports non-numeric even though double values may appear in the list, because the list
        ''' can mix kinds.
        ''' </summary>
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

    End Class

End Namespace
