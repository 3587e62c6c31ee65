' Gathers the cells for one row of a DatabaseTable before they are written. Callers add cells with
' SetCell, and each cell is checked to belong to the same table; Commit then passes the whole
' collection to the table's FillRowCells. SetRow attaches the target row, and CreateCellKey uses
' that row to turn a pending cell into a cell key, so SetRow must come first. The NewCellsOnly
' flag is only stored and exposed here for the consumer.
Namespace DataModel
    Partial Public Class DatabaseTempRowCellCollection
        Implements IEnumerable(Of DatabaseTempCell)
        Private _table As DatabaseTable
        Private _row As DatabaseRow
        Private _cells As List(Of DatabaseTempCell)
        Private _newCellsOnly As Boolean

        Public Sub New(ByVal table As DatabaseTable)
            Me.New(table, False)
        End Sub

        Public Sub New(ByVal row As DatabaseRow)
            Me.New(row, False)
        End Sub

        Public Sub New(ByVal table As DatabaseTable, ByVal newCellsOnly As Boolean)
            _table = table
            ' Pre-sizes the list to the table's column count, which is enough when each column is
            ' set once. Duplicates are not rejected, so the same column can appear twice.
            _cells = New List(Of DatabaseTempCell)(_table.Columns.Count)
            _newCellsOnly = newCellsOnly
        End Sub

        Public Sub Commit()
            ' The table must actually be an SQLiteTable, or CType throws InvalidCastException.
            CType(_table, SQLiteTable).FillRowCells(Me)
        End Sub

        Public ReadOnly Property Table As DatabaseTable
            Get
                Return _table
            End Get
        End Property

        Public ReadOnly Property Row As DatabaseRow
            Get
                Return _row
            End Get
        End Property

        Public Property NewCellsOnly As Boolean
            Get
                Return _newCellsOnly
            End Get
            Set(value As Boolean)
                _newCellsOnly = value
            End Set
        End Property

        Friend Function CreateCellKey(ByVal cell As DatabaseTempCell) As Identification.CellKey
            ' Combines the cell's column key with the attached row's key, and throws
            ' NullReferenceException if SetRow has not been called.
            Dim result As New Identification.CellKey(cell.ColumnKey, _row.Key)
            Return result
        End Function

        Friend Sub SetRow(ByVal row As DatabaseRow)
            _row = row
        End Sub

        Public Sub SetCell(ByVal column As ColumnBase, ByVal status As CellStatus)
            CheckColumn(column)
            _cells.Add(New DatabaseTempCell(column, status))
        End Sub

        Public Sub SetCell(ByVal column As ColumnBase, ByVal value As CellValueBase)
            CheckColumn(column)
            _cells.Add(New DatabaseTempCell(column, value))
        End Sub

        Public Sub SetCell(ByVal column As ColumnBase, ByVal value As CellValueBase, ByVal typeName As String)
            CheckColumn(column)
            _cells.Add(New DatabaseTempCell(column, value, typeName))
        End Sub

        Private Sub CheckColumn(ByVal column As ColumnBase)
            ' Matching is by table Key, not by reference, so a column from another table object
            ' with the same key passes.
            If Not (_table.Key = column.Table.Key) Then
                Throw New System.ArgumentException([String].Format(My.Resources.error5_missingColumnTable, column.Name, _table.Name))
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DatabaseTempCell) Implements IEnumerable(Of DatabaseTempCell).GetEnumerator
            Return _cells.GetEnumerator()
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return [GetEnumerator]()
        End Function

        Public ReadOnly Property CellCount As Int32
            Get
                Return _cells.Count
            End Get
        End Property

    End Class
End Namespace
