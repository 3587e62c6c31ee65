Namespace DataModel.Columns

    ''' <summary>
    '''     Represents a table column, which holds lists of logical data.
    ''' </summary>
    Public Class LogicalListColumn
        Inherits ColumnBase

        ''' <summary>
        '''     Column type as string.
        ''' </summary>
        <CLSCompliant(False)>
        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                ' Only this name and AggregationType tell the list form apart from LogicalColumn.
                Return "LogicalList"
            End Get
        End Property

        ''' <summary>
        '''     Indicates this column's simple bim column type as public simplebim.ColumnType.
        ''' </summary>
        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                ' ColumnType.Logical is shared with LogicalColumn. The element type is reported,
                ' not the list form.
                Return Columns.ColumnType.Logical
            End Get
        End Property

        ''' <summary>
        '''     Returns this column's data aggregation method.
        ''' </summary>
        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                ' List means each cell holds several logical values.
                Return AggregationType.List
            End Get
        End Property

        ''' <summary>
        '''     Indicates whether this column returns numeric data.
        ''' </summary>
        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                ' Lists of logical values are not treated as numeric.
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
