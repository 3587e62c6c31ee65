' Column type that marks its cells as single double values per row: numeric, not a reference, with
' Single aggregation. All behaviour beyond these type answers comes from ColumnBase.
Namespace DataModel.Columns

    ''' <summary>
    ''' Holds a single double value per row
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class DoubleColumn
        Inherits ColumnBase

        ''' <summary>
        ''' The constructor is Friend, so these columns can only be built from within this assembly.
        ''' </summary>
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
                Return Belritro.Simplebim.Developer.Core.DataCube.AggregationType.Single
            End Get
        End Property

        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                ' The numeric flag is what separates this column from the Boolean and Logical
                ' columns, which share the Single aggregation but return False here.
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
