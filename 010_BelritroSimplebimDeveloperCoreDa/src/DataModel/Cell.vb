' A Cell holds one value where a Row meets a ColumnBase, with a CellStatus telling whether that
' value can be read. The constructor chosen sets the starting status: InvalidColumn with only a
' row, Unavailable with a row and column, a given status, or Available when a value is passed.
' Many members call InspectIsDisposed and throw once the cell is disposed, but Key keeps working
' by returning a key saved during disposal. Dispose removes the cell from its row's Cells by key
' and then runs InternalDispose, which clears all state without touching the row. Equality
' compares keys, while ValueEquals compares status and value.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel
<DebuggerDisplay("{DebuggerDisplayValue}")>
Partial Public NotInheritable Class Cell
    Implements IDisposable

#Region "Fields"

    ''' <summary>
    ''' For a ReferencedBy column the Value property never returns this field.
    ''' </summary>
    Private _Value As CellValueBase
    Private _Status As CellStatus
    Private _Row As Row
    Private _Column As ColumnBase
    Private _TypeName As String
    ''' <summary>
    ''' Set only by InternalDispose, so Key still answers after the row and column references are
    ''' cleared.
    ''' </summary>
    Private _Key As CellKey
    Private _IsDisposed As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' With no column the status is InvalidColumn, and Key uses 0 as the column part.
    ''' </summary>
    Friend Sub New(ByVal row As Row)
        _Status = CellStatus.InvalidColumn
        _Row = row
    End Sub

    Friend Sub New(ByVal row As Row, ByVal column As ColumnBase)
        _Status = CellStatus.Unavailable
        _Row = row
        _Column = column
    End Sub

    Friend Sub New(ByVal status As CellStatus, ByVal row As Row, ByVal column As ColumnBase)
        _Status = status
        _Value = Nothing
        _Row = row
        _Column = column
    End Sub

    ''' <summary>
    ''' The status is Available even when value is Nothing, so HasValue can be False while Status is
    ''' Available.
    ''' </summary>
    Friend Sub New(ByVal value As CellValueBase, ByVal row As Row, ByVal column As ColumnBase)
        _Value = value
        _Status = CellStatus.Available
        _Row = row
        _Column = column
    End Sub

#End Region

#Region "Base Properties"

    Public ReadOnly Property Key As CellKey
        Get
            ' Before disposal the key is rebuilt on each read. For example, column key 5 and row
            ' key 12 give CellKey(5, 12), and with no column the result is CellKey(0, 12).
            Return If(Me.IsDisposed, _Key, If(Me.Column Is Nothing, New CellKey(0, Me.Row.KeyValue), New CellKey(Me.Column.KeyValue, Me.Row.KeyValue)))
        End Get
    End Property

    Public ReadOnly Property Value As CellValueBase
        Get
            InspectIsDisposed()

            ' Any status other than Available hides the stored value, even one set by the status
            ' constructor.
            If _Status <> CellStatus.Available Then
                Return Nothing
            Else
                ' For a ReferencedBy column the stored _Value is ignored. The list comes from the
                ' row's referenced-by list for that column on each read.
                If Me.Column.ColumnType = ColumnType.ReferencedBy Then
                    Dim referencedByColumn = CType(Me.Column, ReferencedByColumn)
                    Dim referenceValueList = Me.Row.ReferencedBy(referencedByColumn)
                    Return referenceValueList
                Else
                    Return _Value
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Dette kald sætter CellStatus til CellStatus.Availabe
    ''' </summary>
    ''' <param name="value">CellValueBase</param>
    Friend Sub SetValue(ByRef value As CellValueBase)

        InspectIsDisposed()

        Me._Value = value

        'if you assign a value it goes automatically to available
        Me._Status = CellStatus.Available

    End Sub

    Public ReadOnly Property Status As CellStatus
        Get
            InspectIsDisposed()

            Return _Status
        End Get
    End Property

    Public ReadOnly Property [HasValue] As Boolean
        Get
            ' Does not check disposal or status; after disposal _Value is Nothing, so this returns
            ' False.
            Return If(_Value Is Nothing, False, True)
        End Get
    End Property

    Public ReadOnly Property HasNonEmptyValue As Boolean
        Get
            If Me._Value IsNot Nothing Then
                ' A value with a Count of zero counts as empty without asking IsEmpty.
                If Me._Value.Count <> 0 Then
                    Return Not Me._Value.IsEmpty
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property Model As Model
        Get
            InspectIsDisposed()

            ' Without a row, the model comes from the column, and it is Nothing when both are
            ' missing.
            If Me._Row Is Nothing Then
                If Me._Column Is Nothing Then Return Nothing

                Return Me._Column.Model
            End If

            Return Me._Row.Model

        End Get
    End Property

    Public ReadOnly Property Row As Row
        Get
            InspectIsDisposed()
            Return _Row
        End Get
    End Property

    Friend Sub SetRow(ByVal value As Row)
        _Row = value
    End Sub

    Public ReadOnly Property Column As ColumnBase
        Get
            InspectIsDisposed()
            Return _Column
        End Get
    End Property

    Friend Sub SetColumn(ByVal value As ColumnBase)
        Me._Column = value
    End Sub

    Public ReadOnly Property Table As Table
        Get
            InspectIsDisposed()
            ' The row's table takes priority over the column's table.
            If Not Me._Row Is Nothing Then
                Return Me._Row.Table
            ElseIf Not Me._Column Is Nothing Then
                Return Me._Column.Table
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

#Region "Type Name"

    Public ReadOnly Property HasTypeName As Boolean
        Get
            Return Not String.IsNullOrEmpty(_TypeName)
        End Get
    End Property

    Public ReadOnly Property TypeName As String
        Get
            InspectIsDisposed()
            ' Nothing is replaced by an empty string and stored. HasTypeName reads the field
            ' directly and is False in both cases.
            If _TypeName Is Nothing Then
                _TypeName = String.Empty
            End If
            Return _TypeName
        End Get
    End Property

    Friend Sub SetTypeName(ByVal value As String)
        _TypeName = value
    End Sub

#End Region

#Region " IsValid "

    Public ReadOnly Property IsValid As Boolean
        Get
            ' Only checks that a row and a column are present, not the status. Disposal clears
            ' both, so a disposed cell is not valid.
            Return Me._Row IsNot Nothing AndAlso Me._Column IsNot Nothing
        End Get
    End Property

#End Region

#Region " Equality Operators "

    Public Shared Operator =(ByVal left As Cell, ByVal right As Cell) As Boolean
        ' Two Nothing operands are equal. A Nothing left operand never reaches Equals, but a
        ' disposed left operand makes Equals throw.
        If left Is Nothing Then Return right Is Nothing

        Return left.Equals(right)
    End Operator

    Public Shared Operator <>(ByVal left As Cell, ByVal right As Cell) As Boolean
        Return Not (left = right)
    End Operator

#End Region

#Region "Equals Methods"

    Public Overrides Function Equals(ByVal other As Object) As Boolean
        InspectIsDisposed()
        If other Is Nothing Then Return False
        If Not (TypeOf other Is Cell) Then Return False

        Return Equals(CType(other, Cell))
    End Function

    Public Overloads Function Equals(ByVal other As Cell) As Boolean
        InspectIsDisposed()
        If other Is Nothing Then Return False

        ' a cell is equal to another if they have the same key
        Return Me.Key = other.Key
    End Function

    Public Function ValueEquals(ByVal other As Cell) As Boolean
        InspectIsDisposed()
        If other Is Nothing Then Return False

        ' Two cells with the same status that is not Available are equal whatever they store.
        ' Available cells compare Value, which for ReferencedBy columns is the row's current list.
        If (Me.Status = other.Status) Then
            If Me.Status = CellStatus.Available Then
                Return Me.Value = other.Value
            Else
                Return True
            End If
        End If
        Return False
    End Function


#End Region

End Class

#Region "IDisposable"
Partial Public NotInheritable Class Cell

    ''' <summary>
    ''' Returns a debug display value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue As String
        Get
            Try
                ' A missing table, column or row raises an exception here, and its message is
                ' shown in the debugger instead.
                Return String.Format("Table: {0}, Column: {1}, Row: {2}", Me.Table.Name, Me.Column.Name, Me.Row.KeyValue)
            Catch ex As Exception
                Return ex.Message
            End Try
        End Get
    End Property

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _IsDisposed
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Calling Dispose again does nothing, so the row removal happens only once.
        If Me.IsDisposed Then Return

        'Remove from row
        Me.Row.Cells.Remove(Me.Key)
        'end remove from row

        'do the dirty work
        Me.InternalDispose()
    End Sub

    Friend Sub InternalDispose()
        ' The key must be saved first, because the Key getter reads the row and column that are
        ' cleared below.
        _Key = Me.Key
        ' The list object itself is emptied, not just released by this cell.
        If _Value IsNot Nothing AndAlso TypeOf _Value Is ReferenceValueList Then
            CType(_Value, ReferenceValueList).Clear()
        End If
        _Value = Nothing
        _Status = CellStatus.Unknown
        _Row = Nothing
        _Column = Nothing
        _TypeName = Nothing

        'mark as disposed
        _IsDisposed = True
    End Sub

    Private Sub InspectIsDisposed()
        ' The exception names the runtime type, for example the full name of Cell.
        If IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
    End Sub
End Class

#End Region


End Namespace
