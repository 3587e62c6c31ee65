' Exchanges the cell contents of two compatible columns of one table, either on a chosen set of
' rows or on every row. The columns are given either as objects or as identities, which Column1
' and Column2 resolve by key on first read. Execute checks CanSwap and swaps with model events
' suspended. It then stores a reverse SwapColumns over the same rows in mUndo, so Undo is only set
' once Execute has run.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Services
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace Commands
''' <summary>
''' Represents a command that swaps two table columns.
''' </summary>
Partial Public NotInheritable Class SwapColumns
    Inherits ModelDataCommandBase

    Private mTable As Table
    ''' <summary>
    ''' Nothing means the command covers all rows of the table at execute time; see HasRows and
    ''' ActualRows.
    ''' </summary>
    Private mRows As Query.RowCollection
    Private mColumn1Identity As IdentityBase
    Private mColumn2Identity As IdentityBase
    Private mColumn1 As ColumnBase
    Private mColumn2 As ColumnBase
    Private mUndo As SwapColumns

    Public Sub New(table As Table, rows As IEnumerable(Of Row), columnIdentity1 As IdentityBase, columnIdentity2 As IdentityBase)
        MyBase.New()
        mTable = table
        ' AddRows checks each row against Table, so mTable must be assigned before this call.
        AddRows(rows)
        mColumn1Identity = columnIdentity1
        mColumn2Identity = columnIdentity2
    End Sub

    ''' <summary>Swaps the two columns' values in all rows of the table.</summary>
    Public Sub New(table As Table, columnIdentity1 As IdentityBase, columnIdentity2 As IdentityBase)
        ' Enumerates table.Rows into mRows; if the table has no rows, mRows stays Nothing and the
        ' all-rows fallback applies instead.
        Me.New(table, table.Rows, columnIdentity1, columnIdentity2)
    End Sub

    Public Sub New(column1 As ColumnBase, column2 As ColumnBase, rows As IEnumerable(Of Row))
        MyBase.New()
        mTable = column1.Table
        AddRows(rows)
        mColumn1 = column1
        mColumn2 = column2
    End Sub

    ''' <summary>
    ''' Swaps the two columns on every row of the table.
    ''' </summary>
    Public Sub New(column1 As ColumnBase, column2 As ColumnBase)
        ' An empty array leaves mRows as Nothing, so ActualRows falls back to every row of the
        ' table when Execute runs.
        Me.New(column1, column2, New Row() {})
    End Sub

    Public ReadOnly Property IsValid As Boolean
        Get
            Return CanSwap
        End Get
    End Property
    Public ReadOnly Property Table As Table
        Get
            Return mTable
        End Get
    End Property

    Friend Sub SetTable(val As Table)
        mTable = val
    End Sub

    Public ReadOnly Property Column1 As ColumnBase
        Get
            ' The column is resolved from its identity and cached; if the lookup finds nothing,
            ' the next read tries again.
            If mColumn1 Is Nothing Then
                Table.Columns.TryGetItem(mColumn1Identity.Key, mColumn1)
            End If
            Return mColumn1
        End Get
    End Property

    Public ReadOnly Property Column2 As ColumnBase
        Get
            If mColumn2 Is Nothing Then
                Table.Columns.TryGetItem(mColumn2Identity.Key, mColumn2)
            End If
            Return mColumn2
        End Get
    End Property

    Public ReadOnly Property HasRows As Boolean
        Get
            Return mRows IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property ActualRows As Query.RowCollection
        Get
            If Not HasRows Then Return New Query.RowCollection(Table.Rows)
            Return mRows
        End Get
    End Property
    ''' <summary>
    ''' Gets a value indicating whether this command can be undone.
    ''' </summary>
    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Gets the command that when executed undoes this command.
    ''' </summary>
    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return mUndo
        End Get
    End Property

    ''' <summary>
    ''' Retrieves command target model.
    ''' </summary>
    Public Overrides ReadOnly Property Model As Model
        Get
            Return mTable.Model
        End Get
    End Property


    Public ReadOnly Property CanSwap As Boolean
        Get
            ' Refuses columns from different tables, different column or aggregation types, or,
            ' for measure values, different unit types. For example, two measure value columns
            ' that differ only in unit type cannot be swapped.
            If Column1 Is Nothing OrElse Column2 Is Nothing OrElse Column1.Table IsNot Column2.Table Then Return False
            If Column1.ColumnType <> Column2.ColumnType OrElse Column1.AggregationType <> Column2.AggregationType Then Return False
            If Column1.ColumnType = ColumnType.MeasureValue AndAlso CType(Column1, Columns.MeasureValueColumnBase).UnitType <> CType(Column2, Columns.MeasureValueColumnBase).UnitType Then Return False
            Return True
        End Get
    End Property

    Friend Function Execute(rowTracker As RowTracker) As Boolean
        Dim firstColumn As ColumnBase = Column1
        Dim secondColumn As ColumnBase = Column2
        If firstColumn Is Nothing Then Throw New NullReferenceException("Column lost.")
        If secondColumn Is Nothing Then Throw New NullReferenceException("Column lost.")
        If Not CanSwap Then Throw New ArgumentException("Columns are not compatible.")
        Dim eventsSuspended As Boolean
        ' Events are suspended only if they are not already, and resumed below only in that case,
        ' so an outer suspension stays in effect.
        If Table.Model.IsSuspendedEvents Then
            eventsSuspended = True
        Else
            eventsSuspended = False
            Table.Model.SuspendEvents(True)
        End If
        ' Stored rows are refreshed through the row tracker before iterating; the all-rows case
        ' needs no refresh.
        If HasRows Then mRows = rowTracker.GetCurrentRows(mRows, Model)
        For Each r As Row In ActualRows
            ' Both cells are read before either column is written, so the second write uses the
            ' first column's original content.
            Dim oldValue As Cell = r.Cells(firstColumn.Key)
            Dim newValue As Cell = r.Cells(secondColumn.Key)
            ' A non-empty value is copied, otherwise a status other than Unavailable is copied,
            ' otherwise the target cell is removed. For example, if column 1 holds 5 and column 2
            ' is Unavailable, column 1's cell is removed and column 2 gets 5.
            If newValue.HasNonEmptyValue Then
                r.Cells.Add(firstColumn.Key, newValue.Value)
            Else
                If newValue.Status <> CellStatus.Unavailable Then
                    r.Cells.Add(firstColumn.Key, newValue.Status)
                Else
                    r.Cells.Remove(firstColumn.Key)
                End If
            End If
            If oldValue.HasNonEmptyValue Then
                r.Cells.Add(secondColumn.Key, oldValue.Value)
            Else
                If oldValue.Status <> CellStatus.Unavailable Then
                    r.Cells.Add(secondColumn.Key, oldValue.Status)
                Else
                    r.Cells.Remove(secondColumn.Key)
                End If
            End If
        Next
        If Not eventsSuspended Then
            Table.Model.ResumeEvents()
        End If
        ' Swapping is symmetric, so the undo is the same swap with the columns reversed, over all
        ' rows or the refreshed mRows.
        If Not HasRows Then
            mUndo = New SwapColumns(Column2, Column1)
        Else
            mUndo = New SwapColumns(Column2, Column1, mRows)
        End If
        Return True

    End Function
    Private Sub AddRows(rows As IEnumerable(Of Row))
        For Each r As Row In rows
            AddRow(r)
        Next
    End Sub
    Private Sub AddRow(k As Row)
        If k Is Nothing Then Exit Sub
        ' The collection is created before the table check, so any non-null row makes HasRows
        ' true, even one from another table that is then skipped.
        If mRows Is Nothing Then mRows = New Query.RowCollection
        If Not k.Table Is Table Then Exit Sub
        mRows.Add(k)
    End Sub

End Class
End Namespace
