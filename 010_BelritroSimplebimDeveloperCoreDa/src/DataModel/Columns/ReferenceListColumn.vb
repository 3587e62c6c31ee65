' Column type for cells that hold a list of outgoing references per row: List aggregation,
' IsReferenceColumn True, and not numeric. It adds no state, so the reference data itself lives
' outside this class.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel.Columns

    ''' <summary>
    ''' Provides access to a list of reference values.
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class ReferenceListColumn
        Inherits ColumnBase

        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
        End Sub

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                ' The type string ReferenceList differs from the ColumnType returned below, which
                ' is the plain Reference value; code keyed on the string and code keyed on the
                ' enum therefore see different names for the same column.
                Return "ReferenceList"
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return Columns.ColumnType.Reference
            End Get
        End Property

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return Belritro.Simplebim.Developer.Core.DataCube.AggregationType.List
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

    End Class

End Namespace
