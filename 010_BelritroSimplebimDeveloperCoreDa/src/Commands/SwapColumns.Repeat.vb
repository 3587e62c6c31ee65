' Exchanges the cell contents of two columns in one table as an undoable model command, either
' over a chosen set of rows or over every row of the table. Columns are given either directly or
' as identities, which Column1 and Column2 look up in the table on first use. CanSwap checks that
' both columns resolve and are compatible. Execute repeats those checks, swaps each row's cells
' while model events are held back, and then builds the reverse swap as its undo command.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Commands

Partial Public NotInheritable Class SwapColumns
    Inherits ModelDataCommandBase

#Region "Private fields"
    Private _table As Table
    Private _rows As RowCollection
    ''' <summary>
    ''' The identities are read only while the matching column field is still Nothing; the
    ''' constructor that takes columns leaves them unset.
    ''' </summary>
    Private _identity1 As IdentityBase
    Private _identity2 As IdentityBase
    Private _column1 As ColumnBase
    Private _column2 As ColumnBase
    Private _undoCommand As SwapColumns
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Columns are not looked up here, so a column that is missing now can still be found when
    ''' Column1 or Column2 is first read.
    ''' </summary>
    Public Sub New(ByVal table As Table, ByVal rows As IEnumerable(Of DataModel.Row), ByVal columnIdentity1 As IdentityBase, ByVal columnIdentity2 As IdentityBase)
        ' Init
        MyBase.New()
        Me._table = table
        ' The rows must be set after _table, because SetRow drops rows whose table differs from
        ' Me.Table. Passing Nothing for rows throws, since For Each cannot enumerate it.
        Me.SetRows(rows)
        Me._identity1 = columnIdentity1
        Me._identity2 = columnIdentity2
    End Sub
    Public Sub New(ByVal column1 As ColumnBase, ByVal column2 As ColumnBase, ByVal rows As IEnumerable(Of DataModel.Row))
        ' Init
        MyBase.New()
        Me._table = column1.Table
        Me.SetRows(rows)
        Me._column1 = column1
        Me._column2 = column2
    End Sub
#End Region

#Region "Public properties"
    Public ReadOnly Property IsValid As Boolean
        Get
            Return Me.CanSwap
        End Get
    End Property
    Public ReadOnly Property Table As Table
        Get
            Return Me._table
        End Get
    End Property
    Friend Overloads Sub SetTable(ByVal value As Table)
        Me._table = value
    End Sub
    Public ReadOnly Property Column1 As ColumnBase
        Get
            If Me._column1 Is Nothing Then
                ' If the key is not found, the field stays Nothing and the lookup is tried again
                ' on the next access.
                Me.Table.Columns.TryGet(Me._identity1.Key, Me._column1)
            End If
            Return Me._column1
        End Get
    End Property
    Public ReadOnly Property Column2 As ColumnBase
        Get
            If Me._column2 Is Nothing Then
                Me.Table.Columns.TryGet(Me._identity2.Key, Me._column2)
            End If
            Return Me._column2
        End Get
    End Property
    Public ReadOnly Property HasRows As Boolean
        Get
            ' This is true once any non-null row was passed, even if every such row belonged to
            ' another table and was dropped; the swap then touches no rows rather than all rows.
            Return Me._rows IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property ActualRows As RowCollection
        Get
            If Me.HasRows Then
                Return Me._rows
            Else
                ' With no explicit rows, a new collection is built from the table's rows on each
                ' access.
                Return New RowCollection(Me.Table.Rows)
            End If
        End Get
    End Property
#End Region

#Region "Private methods"
    Private Sub SetRows(ByVal rows As IEnumerable(Of DataModel.Row))
        For Each row As DataModel.Row In rows
            Me.SetRow(row)
        Next row
    End Sub
    Private Sub SetRow(ByVal row As DataModel.Row)
        If row IsNot Nothing Then
            If Me._rows Is Nothing Then
                Me._rows = New RowCollection()
            End If
            If row.Table Is Me.Table Then
                Me._rows.Add(row)
            End If
        End If
    End Sub
#End Region

#Region "Overridable properties - redefine them in derived classes"
    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return Me._undoCommand
        End Get
    End Property
    Public Overrides ReadOnly Property Model As DataModel.Model
        Get
            Return CType(Me._table.Model, DataModel.Model)
        End Get
    End Property
#End Region

#Region "Commands"
    Public ReadOnly Property CanSwap() As Boolean
        Get
            Dim firstColumn As DataModel.ColumnBase = Me.Column1
            Dim secondColumn As DataModel.ColumnBase = CType(Me.Column2, DataModel.ColumnBase)
            If ((firstColumn Is Nothing) Or (secondColumn Is Nothing)) Then
                Return False
            End If
            If (firstColumn.Table IsNot secondColumn.Table) Then
                Return False
            End If
            ' Both columns must agree on ColumnType and on AggregationType.
            If (firstColumn.ColumnType <> secondColumn.ColumnType) Or firstColumn.AggregationType <> secondColumn.AggregationType Then
                Return False
            End If
            ' Measure value columns must also share a unit type, so that values keep their meaning
            ' after the swap.
            If firstColumn.ColumnType = DataModel.Columns.ColumnType.MeasureValue Then
                If (CType(firstColumn, DataModel.Columns.MeasureValueColumnBase).UnitType <> CType(secondColumn, DataModel.Columns.MeasureValueColumnBase).UnitType) Then
                    Return False
                End If
            End If
            Return True
        End Get
    End Property
    Friend Function Execute(ByVal executeProperties As ExecuteProperties) As Boolean
        ' Initialize at execution
        Dim first As ColumnBase = Me.Column1
        Dim second As ColumnBase = Me.Column2

        ' Guard
        If first Is Nothing Then Throw New ArgumentNullException("Column1", "The first column was not found.")
        If second Is Nothing Then Throw New ArgumentNullException("Column2", "The second column was not found.")

        ' Check if command is valid, whether it may be executed
        If (Not Me.CanSwap) Then
            Throw New ArgumentException("The columns cannot be swapped.")
        End If

        ' Suspend model events
        Dim eventsWereSuspended As Boolean
        ' This records whether a caller had already suspended events, so that only a suspension
        ' started here is resumed below.
        If Me.Model.IsSuspendedEvents Then
            eventsWereSuspended = True
        Else
            eventsWereSuspended = False
            Me.Model.SuspendEvents(True)
        End If

        If Me.HasRows Then
            ' The stored rows are replaced by what executeProperties returns for this model, and
            ' that result is also what the undo command receives.
            Me._rows = executeProperties.GetRows(Me._rows, Me.Model)
        End If

        ' Swap the cells of each row
        For Each row As DataModel.Row In Me.ActualRows
            Dim cell1 As Cell = row.Cells(first.Key)
            Dim cell2 As Cell = row.Cells(second.Key)
            ' A cell without a value passes on its status instead. For example, if first holds 5
            ' and second holds only a status, first receives that status and second receives 5.
            If cell2.HasValue Then
                row.Cells.Add(first.Key, cell2.Value)
            Else
                row.Cells.Add(first.Key, cell2.Status)
            End If
            If cell1.HasValue Then
                row.Cells.Add(second.Key, cell1.Value)
            Else
                row.Cells.Add(second.Key, cell1.Status)
            End If
        Next row

        ' Events are resumed only if this call suspended them, so a caller's own suspension stays
        ' in place.
        If Not eventsWereSuspended Then
            Me.Model.ResumeEvents()
        End If

        ' Create undo command
        If Me.HasRows Then
            ' Swapping the same columns again restores the cells, so the undo is a swap with the
            ' columns reversed over the same rows. Without explicit rows, it covers the whole
            ' table.
            Me._undoCommand = New SwapColumns(Me.Column2, Me.Column1, Me._rows)
        Else
            Me._undoCommand = New SwapColumns(Me.Column2, Me.Column1)
        End If
        Return True
    End Function
#End Region

End Class

End Namespace
