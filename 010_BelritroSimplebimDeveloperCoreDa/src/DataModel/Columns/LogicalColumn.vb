' Column type for true/false cells, one per row, reported under ColumnType.Logical with the type
' string Logical. Although its summary maps its values to 0 and 1, it is not numeric and not a
' reference, and it uses Single aggregation.
Namespace DataModel.Columns

    ''' <summary>
    ''' Intended to hold boolean values (Empty, True, False or 0, 1 respectively)
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class LogicalColumn
        Inherits ColumnBase

        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
        End Sub

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return "Logical"
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return Columns.ColumnType.Logical
            End Get
        End Property

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return Belritro.Simplebim.Developer.Core.DataCube.AggregationType.Single
            End Get
        End Property

        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                ' This stays False, matching BooleanColumn, so callers that branch on this flag
                ' will not treat logical cells like Integer or Double cells.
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
