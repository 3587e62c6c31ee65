Namespace DataModel.Columns

    ''' <summary>
    '''     Represents a table column, which holds logical data.
    ''' </summary>
    Public NotInheritable Class LogicalColumn
        Inherits ColumnBase

        ''' <summary>
        '''     Column type as string.
        ''' </summary>
        <CLSCompliant(False)>
        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                ' This differs from "LogicalList", even though both classes report
                ' ColumnType.Logical.
                Return "Logical"
            End Get
        End Property

        ''' <summary>
        '''     Indicates this column's simple bim column type as public simplebim.ColumnType.
        ''' </summary>
        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                ' Logical has a ColumnType value separate from Boolean, and LogicalListColumn
                ' shares it.
                Return Columns.ColumnType.Logical
            End Get
        End Property

        ''' <summary>
        '''     Returns this column's data aggregation method.
        ''' </summary>
        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                ' Single separates this class from LogicalListColumn: each cell holds one logical
                ' value.
                Return AggregationType.Single
            End Get
        End Property

        ''' <summary>
        '''     Indicates whether this column returns numeric data.
        ''' </summary>
        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                ' Logical values are not treated as numbers here.
                Return False
            End Get
        End Property

        ''' <summary>
        '''     Indicates whether this column is a ReferenceColumn.
        ''' </summary>
        Public Overrides ReadOnly Property IsReferenceColumn As Boolean
            Get
                ' A plain value column, never a ReferenceColumn.
                Return False
            End Get
        End Property
    End Class
End Namespace
