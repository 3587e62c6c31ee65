' Carries event data for one cell going from an old status and value to a new one, storing the
' table, row and column as plain integers together with the column type and aggregation type. The
' constructors fill these fields from Cell objects, from explicit keys when a cell is removed, or
' from explicit keys and both states. A protected copy constructor lets derived classes clone it.
' The typed key properties build new key objects from the stored integers on every read, while the
' Friend getters return the integers directly.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace DataModel
Public Class CellValueChangeEventArgs
    Inherits EventArgs


    ''' <summary>
    ''' Either cell may be Nothing, but not both, since oldCell's Column is read when newCell is
    ''' Nothing. Without a new cell the table, row and column keys come from the old cell.
    ''' </summary>
    Friend Sub New(ByVal oldCell As Cell, ByVal newCell As Cell)

        ' When a new cell exists, all keys and column details come from it, and the old cell only
        ' supplies the old status and value further down.
        If newCell IsNot Nothing Then

            ' Table Key
            Me.myTableKey = newCell.Row.TableKeyValue

            ' Row Key
            Me.myRowKey = newCell.Row.KeyValue

            ' Column Key
            Me.myColumnKey = newCell.Column.KeyValue

            ' New Status
            Me.myNewStatus = newCell.Status

            ' New Value
            Me.myNewValue = newCell.Value

            ' ColumnType
            Me.myColumnType = newCell.Column.ColumnType

            ' AggregationType
            Me.myAggregationType = newCell.Column.AggregationType

        Else

            ' Table, Row and Column Key
            Me.myTableKey = oldCell.Row.TableKeyValue
            ' In this branch myNewValue is never assigned, so NewValue stays Nothing while
            ' NewStatus is Unavailable.
            Me.myRowKey = oldCell.Row.KeyValue
            Me.myColumnKey = oldCell.Column.KeyValue

            ' New Status
            Me.myNewStatus = CellStatus.Unavailable

            ' ColumnType
            Me.myColumnType = oldCell.Column.ColumnType

            ' AggregationType
            Me.myAggregationType = oldCell.Column.AggregationType

        End If

        ' Old Status and Old Value
        If oldCell Is Nothing Then
            ' A missing old cell means the cell has just appeared: for example, (Nothing, X)
            ' yields OldStatus Unavailable, OldValue Nothing, NewStatus X.Status.
            Me.myOldStatus = CellStatus.Unavailable
            Me.myOldValue = Nothing
        Else
            Me.myOldStatus = oldCell.Status
            Me.myOldValue = oldCell.Value
        End If

    End Sub

    ''' <summary>
    ''' Describes a cell that goes away when no Cell object is available, so the keys and column
    ''' details are passed in as values.
    ''' </summary>
    Friend Sub New(ByVal tableKeyValue As Integer,
                   ByVal rowKeyValue As Integer,
                   ByVal columnKeyValue As Integer,
                   ByVal columnTypeValue As ColumnType,
                   ByVal aggregationTypeValue As AggregationType,
                   ByVal oldValue As CellValueBase)

        ' Key-Values
        Me.myTableKey = tableKeyValue
        Me.myRowKey = rowKeyValue
        Me.myColumnKey = columnKeyValue

        ' ColumnType
        Me.myColumnType = columnTypeValue

        ' AggregationType
        Me.myAggregationType = aggregationTypeValue

        ' Status: Not available (no cell)
        Me.myNewStatus = CellStatus.Unavailable
        ' The old status is set to Available whatever oldValue holds, including Nothing.
        Me.myOldStatus = CellStatus.Available

        ' OldValue
        Me.myOldValue = oldValue

        ' NewValue: Nothing
        Me.myNewValue = Nothing


    End Sub

    ' Constructor

    Friend Sub New(ByVal tableKeyValue As Integer,
                   ByVal rowKeyValue As Integer,
                   ByVal columnKeyValue As Integer,
                   ByVal oldStatus As CellStatus,
                   ByVal newStatus As CellStatus,
                   ByVal oldValue As CellValueBase,
                   ByVal newValue As CellValueBase)

        ' Key-Values
        Me.myTableKey = tableKeyValue
        ' This constructor ignores the column's real settings and always reports ColumnType
        ' Reference and AggregationType List, while both statuses and values are taken exactly as
        ' passed.
        Me.myRowKey = rowKeyValue
        Me.myColumnKey = columnKeyValue

        ' ColumnType
        Me.myColumnType = ColumnType.Reference

        ' AggregationType
        Me.myAggregationType = AggregationType.List


        ' Status
        Me.myNewStatus = newStatus
        Me.myOldStatus = oldStatus

        ' Value
        Me.myOldValue = oldValue
        Me.myNewValue = newValue

    End Sub

    ' Copy-Constructor

    Protected Sub New(ByVal other As CellValueChangeEventArgs)

        ' Keys
        Me.myTableKey = other.myTableKey
        ' Copies every field one by one, so a derived instance reports the same keys, types,
        ' statuses and values as the source.
        Me.myRowKey = other.myRowKey
        Me.myColumnKey = other.myColumnKey

        ' ColumnType
        Me.myColumnType = other.myColumnType

        ' AggregationType
        Me.myAggregationType = other.myAggregationType

        ' Status
        Me.myOldStatus = other.myOldStatus
        Me.myNewStatus = other.myNewStatus

        ' Value
        Me.myOldValue = other.myOldValue
        Me.myNewValue = other.myNewValue

    End Sub

    Private myTableKey As Integer

    ''' <summary>
    ''' The Friend getters hand out the raw integers without creating a new key object on each call.
    ''' </summary>
    Friend Function GetTableKeyValue() As Integer

        Return myTableKey
    End Function

    Private myRowKey As Integer

    Friend Function GetRowKeyValue() As Integer

        Return myRowKey

    End Function

    Private myColumnKey As Integer

    Friend Function GetColumnKeyValue() As Integer

        Return myColumnKey
    End Function

    Private myColumnType As ColumnType

    Public ReadOnly Property ColumnType As ColumnType
        Get
            Return myColumnType
        End Get
    End Property

    Private myAggregationType As AggregationType

    Public ReadOnly Property AggregationType As AggregationType
        Get
            Return myAggregationType
        End Get
    End Property

    Public ReadOnly Property TableKey As TableKey
        Get
            ' Each read builds a new TableKey from the stored integer, and the same holds for
            ' RowKey, ColumnKey, CellKey and RowReference below.
            Return New TableKey(myTableKey)
        End Get
    End Property

    Public ReadOnly Property RowKey As RowKey
        Get
            Return New RowKey(myRowKey)
        End Get
    End Property

    Public ReadOnly Property ColumnKey As ColumnKey
        Get
            Return New ColumnKey(myColumnKey)
        End Get
    End Property

    Public ReadOnly Property CellKey As CellKey
        Get
            ' CellKey takes the column key first and then the row key.
            Return New CellKey(myColumnKey, myRowKey)
        End Get
    End Property

    Public ReadOnly Property RowReference As ReferenceValue
        Get
            ' Combines the table key and row key into a reference value that points at the changed
            ' row.
            Return New ReferenceValue(myTableKey, myRowKey)
        End Get
    End Property

    ' Old Status

    Private myOldStatus As CellStatus

    Public ReadOnly Property OldStatus As CellStatus
        Get
            Return Me.myOldStatus
        End Get
    End Property

    Private myOldValue As CellValueBase

    Public ReadOnly Property OldValue As CellValueBase
        Get
            Return Me.myOldValue
        End Get
    End Property


    ' New Status

    Private myNewStatus As CellStatus

    Public ReadOnly Property NewStatus As CellStatus
        Get
            Return Me.myNewStatus
        End Get
    End Property

    Private myNewValue As CellValueBase

    Public ReadOnly Property NewValue As CellValueBase
        Get
            Return Me.myNewValue
        End Get
    End Property


End Class
End Namespace
