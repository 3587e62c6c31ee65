' A cell sits where a row meets a column, holding a value and a status that says whether the value
' can be read. The constructor chosen sets the first status: row only gives InvalidColumn, row and
' column give Unavailable, and a supplied value gives Available. Many members call CheckDisposed
' and throw once the cell is disposed, but Key keeps working by returning a key captured during
' disposal. Dispose removes the cell from its row's collection, then DisposeInternal captures the
' key, detaches a held reference list and clears every field. Equality compares keys, while
' ValueEquals compares status first and then values.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel
<System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
Public NotInheritable Class Cell

    Implements IDisposable, ICell

    Private _value As CellValueBase
    Private _status As CellStatus
    Private _row As Row
    Private _column As ColumnBase
    Private _typename As String
    Private _key As CellKey
    Private _disposed As Boolean

#Region "Constructor"

    ''' <summary>
    ''' Used when no column is known; the value stays Nothing and the status is InvalidColumn.
    ''' </summary>
    Friend Sub New(row As Row)

        Me._row = row
        Me._status = CellStatus.InvalidColumn

    End Sub

    ''' <summary>
    ''' Row and column are known but no value has been loaded yet, so the cell is Unavailable.
    ''' </summary>
    Friend Sub New(row As Row, column As ColumnBase)

        Me._row = row
        Me._column = column
        Me._status = CellStatus.Unavailable

    End Sub

    Friend Sub New(status As CellStatus, row As Row, column As ColumnBase)

        Me._value = Nothing
        Me._status = status
        Me._row = row
        Me._column = column

    End Sub

    Friend Sub New(value As CellValueBase, row As Row, column As ColumnBase)

        Me._value = value
        Me._status = CellStatus.Available
        Me._row = row
        Me._column = column

    End Sub

#End Region

#Region "Module Private"

    ''' <summary>
    ''' Before disposal the key is rebuilt on each call from the column key and the row key; a
    ''' missing column gives a Nothing column part.
    ''' </summary>
    Public ReadOnly Property Key As CellKey Implements ICell.Key
        Get
            ' After disposal _row and _column are Nothing and Row and Column would throw, so the
            ' key captured in DisposeInternal is returned instead.
            If Me.IsDisposed Then Return Me._key

            If Me.Column Is Nothing Then
                Return New CellKey(Nothing, Me.Row.Key)
            Else
                Return New CellKey(Me.Column.Key, Me.Row.Key)
            End If

        End Get
    End Property

    Public ReadOnly Property Value As CellValueBase Implements ICell.Value
        Get
            Me.CheckDisposed()

            ' Any status other than Available yields Nothing, even if _value holds something.
            If Me._status <> CellStatus.Available Then Return Nothing

            ' ReferencedBy columns ignore _value: the list is read from the row through the column
            ' indexer on each call and flagged with SetResortNeeded(True) before it is returned.
            If Me._column.ColumnType = ColumnType.ReferencedBy Then
                Dim RefCol As ReferencedByColumn = Me._column
                Dim Values As ReferenceValueList = Me._row(RefCol)
                Values.SetResortNeeded(True)
                Return Values
            End If

            Return Me._value
        End Get
    End Property

    ''' <summary>
    ''' The value is not reassigned despite ByRef; storing any value, Nothing included, marks the
    ''' cell Available, even one created as InvalidColumn.
    ''' </summary>
    Friend Sub SetValue(ByRef value As CellValueBase)

        Me.CheckDisposed()

        Me._value = value
        Me._status = CellStatus.Available

    End Sub

    ''' <summary>
    ''' Gets the Status of the Cell
    ''' </summary>
    ''' <returns>CellStatus</returns>
    Public ReadOnly Property Status As CellStatus Implements ICell.Status
        Get
            Me.CheckDisposed()
            Return Me._status
        End Get
    End Property

    ''' <summary>
    ''' Gets if the Cell has not a Nothing-Value. Note that there can be a Value set but empty. ( ._value.IsEmpty = True)
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property HasValue As Boolean
        Get
            ' No disposal check; once disposed this is False because _value has been cleared.
            Return Me._value IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets if the Cell has not a Nothing-Value and not an empty Value (._value.IsEmpty = False).
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property HasNonEmptyValue As Boolean
        Get
            ' Both a zero Count and IsEmpty count as empty; a value with Count 0 returns False
            ' without consulting IsEmpty.
            If Me._value Is Nothing Then Return False
            If Me._value.Count = 0 Then Return False
            Return Not Me._value.IsEmpty
        End Get
    End Property

    Public ReadOnly Property Model As Model
        Get
            Me.CheckDisposed()
            ' The row is preferred, and the column is used only when the cell has no row.
            If Me._row IsNot Nothing Then Return Me._row.Model
            If Me._column IsNot Nothing Then Return Me._column.Model
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the Row to which the Cell belongs.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Row As Row Implements ICell.Row
        Get
            Me.CheckDisposed()
            Return Me._row
        End Get
    End Property

    ''' <summary>
    ''' Neither setter checks disposal or changes the status, so a cell built as InvalidColumn keeps
    ''' that status after SetColumn.
    ''' </summary>
    Friend Sub SetRow(row As Row)
        Me._row = row
    End Sub

    Public ReadOnly Property Column As ColumnBase Implements ICell.Column
        Get
            Me.CheckDisposed()
            Return Me._column
        End Get
    End Property

    Friend Sub SetColumn(column As ColumnBase)
        Me._column = column
    End Sub

    ''' <summary>
    ''' Gets the Table to which the Cell belongs.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Table As Table Implements ICell.Table
        Get
            Me.CheckDisposed()
            If Me._row IsNot Nothing Then Return Me._row.Table
            If Me._column IsNot Nothing Then Return Me._column.Table
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property HasTypeName As Boolean
        Get

            Return Not String.IsNullOrEmpty(Me._typename)
        End Get
    End Property
    ''' <summary>
    ''' Gets the TypeName (if there is any)
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property TypeName As String Implements ICell.TypeName
        Get
            Me.CheckDisposed()

            ' A null name is normalised to an empty string so callers never get Nothing;
            ' HasTypeName reads the field directly instead.
            If Me._typename Is Nothing Then Me._typename = String.Empty
            Return Me._typename
        End Get
    End Property

    ''' <summary>
    ''' Sets the TypeName
    ''' </summary>
    ''' <param name="typeName">a TypeName as string</param>
    Friend Sub SetTypeName(typeName As String)
        Me._typename = typeName
    End Sub

    ''' <summary>
    ''' Checks if the Cell has a Row and a Column assossiated
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            ' Only checks that both links exist; Status is not consulted.
            If Me._row Is Nothing OrElse Me._column Is Nothing Then Return False

            Return True
        End Get
    End Property

#End Region

#Region "PartialDataModels"


#End Region

#Region "Operatoren"

    Public Overloads Shared Operator =(left As Cell, right As Cell) As Boolean
        ' Two Nothing operands are equal, and Nothing is never equal to an actual cell.
        If left Is Nothing Then Return right Is Nothing
        Return left.Equals(right)
    End Operator

    Public Overloads Shared Operator <>(left As Cell, right As Cell) As Boolean
        Return Not left = right
    End Operator

    Public Overloads Overrides Function Equals(other As Object) As Boolean Implements ICell.Equals

        Me.CheckDisposed()

        If other Is Nothing Then Return False
        If TypeOf other Is Cell = False Then Return False

        Return Me.Equals(DirectCast(other, Cell))

    End Function

    Public Overloads Function Equals(other As Cell) As Boolean Implements ICell.Equals

        Me.CheckDisposed()

        If other Is Nothing Then Return False

        ' Identity is by position: two separate Cell instances with the same column key and row
        ' key are equal.
        Return Me.Key = other.Key

    End Function

#End Region

#Region "Function"

    ''' <summary>
    ''' Compares the values of two cells
    ''' </summary>
    ''' <param name="other">other cell</param>
    ''' <returns>Boolean value is in result True value</returns>
    Public Function ValueEquals(other As Cell) As Boolean

        Me.CheckDisposed()

        If other Is Nothing Then Return False

        ' Differing statuses are never value-equal; two cells with the same non-Available status,
        ' such as both Unavailable, count as equal without comparing values.
        If Me.Status <> other.Status Then Return False
        If Me.Status <> CellStatus.Available Then Return True

        ' Relies on the equality operator defined for CellValueBase.
        Return Me.Value = other.Value

    End Function
#End Region

#Region "IDispose"

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue As String
        Get
            Try
                ' An exception message is returned so the debugger display never throws, for
                ' example when the cell is disposed or has no column.
                Return String.Format(Strings.Application.Common.Cell.CellDebuggerDisplayFormat, Me.Table.Name, Me.Column.Name, Me.Row.KeyValue)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Get
    End Property

    Public ReadOnly Property IsDisposed As Boolean Implements ICell.IsDisposed
        Get
            Return Me._disposed
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose

        If Me.IsDisposed Then Return

        ' Removal from the row's collection must happen before DisposeInternal clears _row;
        ' DisposeInternal alone does only the field teardown.
        Me._row.Cells.RemoveCell(Me)

        Me.DisposeInternal()

    End Sub

    Friend Sub DisposeInternal()

        ' This must come first: Key reads Row and Column, which throw once _disposed is set, and
        ' afterwards it returns this stored key.
        Me._key = Me.Key

        If Me._value IsNot Nothing Then

            If TypeOf Me._value Is ReferenceValueList Then

                Dim Value As ReferenceValueList = DirectCast(Me._value, ReferenceValueList)
                ' A ReferenceValueList held directly in _value is detached before the reference is
                ' dropped.
                Value.Detach()

            End If

        End If

        Me._value = Nothing
        Me._status = CellStatus.Unknown
        Me._row = Nothing
        Me._column = Nothing
        Me._typename = Nothing
        ' Set last so the Key read at the start of this method still rebuilds the key from the row
        ' and column.
        Me._disposed = True

    End Sub

    Private Sub CheckDisposed()

        ' The message carries the runtime type's full name.
        If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)

    End Sub


#End Region

End Class
End Namespace
