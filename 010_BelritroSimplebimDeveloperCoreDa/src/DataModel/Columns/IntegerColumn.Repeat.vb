Namespace DataModel.Columns

    ''' <summary>
    '''     Represents a table column, which holds Integer data.
    ''' </summary>
    Public NotInheritable Class IntegerColumn
        Inherits ColumnBase

        ''' <summary>
        ''' This class keeps the name as a constant, while the other column classes return a
        ''' literal.
        ''' </summary>
        Private Const c_columnTypeAsString As String = "Integer"

        ''' <summary>
        '''     Column type as string.
        ''' </summary>
        <CLSCompliant(False)>
        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return c_columnTypeAsString
            End Get
        End Property

        ''' <summary>
        '''     Indicates this column's simple bim column type as public simplebim.ColumnType.
        ''' </summary>
        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                ' The same ColumnType is returned by IntegerListColumn.
                Return Columns.ColumnType.Integer
            End Get
        End Property

        ''' <summary>
        '''     Returns this column's data aggregation method.
        ''' </summary>
        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                ' Single separates this class from IntegerListColumn: each cell holds one Integer.
                Return AggregationType.Single
            End Get
        End Property

        ''' <summary>
        '''     Indicates whether this column returns numeric data.
        ''' </summary>
        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                ' True marks this column's data as numeric, as DoubleColumn does.
                Return True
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
