Namespace DataModel.Columns

    ''' <summary>
    '''     Represents a table column, which holds lists of Integer data.
    ''' </summary>
    Public NotInheritable Class IntegerListColumn
        Inherits ColumnBase

        ''' <summary>
        '''     Column type as string.
        ''' </summary>
        <CLSCompliant(False)>
        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                ' Only this name and AggregationType tell the list form apart from IntegerColumn.
                Return "IntegerList"
            End Get
        End Property

        ''' <summary>
        '''     Indicates this column's simple bim column type as public simplebim.ColumnType.
        ''' </summary>
        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                ' ColumnType.Integer is shared with IntegerColumn. The element type is reported,
                ' not the list form.
                Return Columns.ColumnType.Integer
            End Get
        End Property

        ''' <summary>
        '''     Returns this column's data aggregation method.
        ''' </summary>
        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                ' List means each cell holds several Integer values.
                Return AggregationType.List
            End Get
        End Property

        ''' <summary>
        '''     Indicates whether this column returns numeric data.
        ''' </summary>
        Public Overrides ReadOnly Property IsNumericColumn As Boolean
            Get
                ' This is numeric like IntegerColumn, even though cells hold lists rather than
                ' single values.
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
