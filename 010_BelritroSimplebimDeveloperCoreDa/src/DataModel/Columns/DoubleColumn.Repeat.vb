Namespace DataModel.Columns

    ''' <summary>
    '''     Represents a table column, which holds Double data.
    ''' </summary>
    Public NotInheritable Class DoubleColumn
        Inherits ColumnBase

        ''' <summary>
        '''     Column type as string.
        ''' </summary>
        <CLSCompliant(False)>
        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                ' This differs from "DoubleList", even though both classes report
                ' ColumnType.Double.
                Return "Double"
            End Get
        End Property

        ''' <summary>
        '''     Indicates this column's simple bim column type as public simplebim.ColumnType.
        ''' </summary>
        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                ' The same ColumnType is returned by DoubleListColumn.
                Return Columns.ColumnType.Double
            End Get
        End Property

        ''' <summary>
        '''     Returns this column's data aggregation method.
        ''' </summary>
        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                ' Single separates this class from DoubleListColumn: each cell holds one Double.
                Return AggregationType.Single
            End Get
        End Property

        ''' <summary>
        '''     Indicates whether this column returns numeric data.
        ''' </summary>
        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                ' True marks this column's data as numeric, unlike the Binary, Boolean and Logical
                ' columns.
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
