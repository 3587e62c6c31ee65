' Column type for numeric cells that hold a list of doubles per row rather than one value. Its
' type string and ColumnType are the same as DoubleColumn's, so List aggregation is the only
' answer that tells the two apart.
Namespace DataModel.Columns

    Public NotInheritable Class DoubleListColumn
        Inherits ColumnBase

        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
        End Sub

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return "Double"
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return Columns.ColumnType.Double
            End Get
        End Property

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                ' List aggregation marks each row as holding several values, matching the other
                ' list columns in this namespace.
                Return Belritro.Simplebim.Developer.Core.DataCube.AggregationType.List
            End Get
        End Property

        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property IsReferenceColumn As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

End Namespace
