' Column type that reports itself as Boolean, with one value per row, and neither numeric nor a
' reference column. It adds no storage or behaviour of its own and only answers the type queries
' that ColumnBase declares as overridable.
Namespace DataModel.Columns

    ''' <summary>
    ''' Deprecated. Use a Logical column instead.
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class BooleanColumn
        Inherits ColumnBase

        ''' <summary>
        ''' Only code in the same assembly can create it; the identity, owning collection and key
        ''' value pass unchanged to ColumnBase.
        ''' </summary>
        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
        End Sub

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return "Boolean"
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return Columns.ColumnType.Boolean
            End Get
        End Property

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return Belritro.Simplebim.Developer.Core.DataCube.AggregationType.Single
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

    End Class

End Namespace
