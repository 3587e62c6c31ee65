Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel.Columns

    ''' <summary>
    ''' Provides access to a list of string-transformable values. E.g. single text values and labels. 
    ''' Several incoming cell values are treated as list values, like PositionsCellValueProperty
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class StringListColumn
        Inherits ColumnBase

        Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
            MyBase.New(identity, parent, keyValue)
            Me.SetAggregateType(ColumnType.String)
        End Sub

        Public Overrides ReadOnly Property AggregationType As AggregationType
            Get
                Return Belritro.Simplebim.Developer.Core.DataCube.AggregationType.List
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType As ColumnType
            Get
                Return Columns.ColumnType.String
            End Get
        End Property

        ''' <summary>
        ''' The value kind of the list elements, set only through SetAggregateType.
        ''' </summary>
        Private _columnType As ColumnType

        ''' <summary>
        ''' Sets the type of the list values. One of
        ''' </summary>
        ''' <param name="type"></param>
        ''' <remarks>
        ''' String | TimeOfDay | Date | DateTime
        ''' </remarks>
        Friend Sub SetAggregateType(ByVal type As ColumnType)
            ' Only String, Date, DateTime and TimeOfDay are accepted. Any other kind throws
            ' ArgumentException and keeps the previously stored kind.
            Select Case type
                Case Columns.ColumnType.String
                    _columnType = Columns.ColumnType.String
                Case Columns.ColumnType.Date
                    _columnType = Columns.ColumnType.Date
                Case Columns.ColumnType.DateTime
                    _columnType = Columns.ColumnType.DateTime
                Case Columns.ColumnType.TimeOfDay
                    _columnType = Columns.ColumnType.TimeOfDay
                Case Else
                    Throw New ArgumentException("Unsupported column type: " & type.ToString(), "type")
            End Select
        End Sub

        Friend Overrides ReadOnly Property ColumnTypeAsString As String
            Get
                Return "StringList"
            End Get
        End Property

        ''' <summary>
        ''' Reports non-numeric even when the elements are dates or times.
        ''' </summary>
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
