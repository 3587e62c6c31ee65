Namespace DataModel.Columns

    ''' <summary>
    '''     Represents a table column, which holds binary data.
    ''' </summary>
    Public NotInheritable Class BinaryColumn
        Inherits ColumnBase

        ''' <summary>
        '''     Column type as string.
        ''' </summary>
        <CLSCompliant(False)>
        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                ' This internal type name is unique per column class. It separates single and list
                ' variants, which ColumnType does not.
                Return "Binary"
            End Get
        End Property

        ''' <summary>
        '''     Indicates this column's simple bim column type as public simplebim.ColumnType.
        ''' </summary>
        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                ' Binary data has a ColumnType value of its own.
                Return Columns.ColumnType.Binary
            End Get
        End Property

        ''' <summary>
        '''     Returns this column's data aggregation method.
        ''' </summary>
        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                ' Single means each cell holds one value, not a list.
                Return AggregationType.Single
            End Get
        End Property

        ''' <summary>
        '''     Indicates whether this column returns numeric data.
        ''' </summary>
        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                ' Binary values are never reported as numeric, so this column is always treated as
                ' non-numeric.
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
