' Holds one pending cell for a database row: the column it belongs to, whether a value is present,
' and optionally the value and a type name. Instances are created by
' DatabaseTempRowCellCollection.SetCell and read back through its enumerator, and nothing changes
' their fields after construction.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel
    Public Class DatabaseTempCell
        Private _column As ColumnBase
        Private _status As CellStatus
        Private _value As CellValueBase
        Private _typeName As String

        ''' <summary>
        ''' In this status-only form, Value and TypeName stay Nothing, so readers must check Status
        ''' before using Value.
        ''' </summary>
        Friend Sub New(ByVal column As ColumnBase, ByVal status As CellStatus)
            _column = column
            _status = status
        End Sub

        ''' <summary>
        ''' Any supplied value marks the cell Available, and TypeName stays Nothing here.
        ''' </summary>
        Friend Sub New(ByVal column As ColumnBase, ByVal value As CellValueBase)
            _column = column
            _status = CellStatus.Available
            _value = value
        End Sub

        Friend Sub New(ByVal column As ColumnBase, ByVal value As CellValueBase, ByVal typeName As String)
            _column = column
            _status = CellStatus.Available
            _value = value
            _typeName = typeName
        End Sub

        Public ReadOnly Property ColumnKey As Identification.ColumnKey
            Get
                Return _column.Key
            End Get
        End Property

        ''' <summary>
        ''' Compares the column's type against Mixed on every call instead of caching it.
        ''' </summary>
        Public ReadOnly Property ColumnIsMixed As Boolean
            Get
                Return _column.ColumnType = ColumnType.Mixed
            End Get
        End Property

        Public ReadOnly Property Status As CellStatus
            Get
                Return _status
            End Get
        End Property

        Public ReadOnly Property Value As CellValueBase
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property TypeName As String
            Get
                Return _typeName
            End Get
        End Property
    End Class
End Namespace
