' Column type for whole-number cells, one value per row, reported as numeric and not a reference,
' with the type string Integer. The class holds no values and performs no checks itself; it only
' answers the type queries declared by ColumnBase.
Namespace DataModel.Columns

    ''' <summary>
    ''' Holds a number of whole positives or negative values. Fractional values are rejected.
    ''' Recommended for element ids. 
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class IntegerColumn
        Inherits ColumnBase

        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
        End Sub

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                ' This internal type name is kept separate from the public ColumnType enum value
                ' returned below.
                Return "Integer"
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return Columns.ColumnType.Integer
            End Get
        End Property

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                ' Single aggregation, the same as for the Double, Boolean and Logical columns.
                Return Belritro.Simplebim.Developer.Core.DataCube.AggregationType.Single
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
