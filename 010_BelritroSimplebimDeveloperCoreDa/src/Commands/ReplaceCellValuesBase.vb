Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
''' <summary>
''' Base implementation for a model dataset command that replaces the text of a specific property for a set of rows of rows.
''' </summary>
Partial Public MustInherit Class ReplaceCellValuesBase
    Inherits ModelDataCommandBase
#Region " Construcion "
    ''' <summary>
    ''' Initialize a replace cell values command base.
    ''' </summary>
    ''' <param name="rowQueryColumnIdentity">This column is used to identify individual rows.</param>
    Public Sub New(table As DataModel.Table, rowQueryColumnIdentity As IdentityBase)
        ' With no explicit replace column, the row query column is also the column whose values
        ' are replaced.
        Me.New(table, rowQueryColumnIdentity, rowQueryColumnIdentity)
    End Sub
    ''' <summary>
    ''' Initialize a replace cell values command base.
    ''' </summary>
    ''' <param name="rows">The set of affected rows.</param>
    ''' <param name="rowQueryColumnIdentity">This column is used to identify individual rows.</param>
    Public Sub New(table As DataModel.Table, rows As IEnumerable(Of Row), rowQueryColumnIdentity As IdentityBase)
        ' The replace column defaults to the row query column.
        Me.New(table, rows, rowQueryColumnIdentity, rowQueryColumnIdentity)
    End Sub
    ''' <summary>
    ''' Initialize a replace cell values command base.
    ''' </summary>
    ''' <param name="rows">The set of affected rows.</param>
    ''' <param name="rowQueryColumnIdentity">This column is used to identify individual rows.</param>
    ''' <param name="cellReplaceColumnIdentity">The values of this column will be replated.</param>
    Public Sub New(table As DataModel.Table, rows As IEnumerable(Of Row), rowQueryColumnIdentity As IdentityBase, cellReplaceColumnIdentity As IdentityBase)
        ' The model is kept so that a disposed table can be looked up again by its key later.
        _model = table.Model
        _table = table
        _rowQueryColumnIdentity = rowQueryColumnIdentity
        _cellReplaceColumnIdentity = cellReplaceColumnIdentity
        ' Initialize the query rows list:
        _queryRows = New RowCollection
        ' Rows from any other table are dropped without notice, so the collection can end up
        ' empty. A Nothing rows argument throws in this loop.
        For Each queryRow As Row In rows
            If queryRow.Table Is _table Then
                _queryRows.Add(queryRow)
            End If
        Next
    End Sub
#End Region
#Region " Properties "
    Private ReadOnly _model As DataModel.Model
    ''' <summary>
    ''' This field is not ReadOnly because Table and SetTable replace it.
    ''' </summary>
    Private _table As DataModel.Table
    Private ReadOnly _queryRows As RowCollection
    Private ReadOnly _rowQueryColumnIdentity As IdentityBase
    Private ReadOnly _cellReplaceColumnIdentity As IdentityBase

    ''' <summary>
    ''' The model.
    ''' </summary>
    Public Overrides ReadOnly Property Model As DataModel.Model
        Get
            Return _table.Model
        End Get
    End Property
    ''' <summary>
    ''' The affected table, defined by the row query.
    ''' </summary>
    Public ReadOnly Property Table As DataModel.Table
        Get
            ' A disposed table is replaced by the table with the same key in the model stored at
            ' construction. The replacement is cached, so the lookup runs only once per disposal.
            If _table.IsDisposed Then
                _table = _model.Tables(_table.KeyValue)
            End If
            Return _table
        End Get
    End Property
    ''' <summary>
    ''' Does the command have initial rows? If false, all rows will be considered at executing time.
    ''' </summary>
    Public ReadOnly Property HasRows As Boolean
        Get
            Return _queryRows IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' The initial collection of affected rows, defined by the row query (if it was applied). This is a readonly collection.
    ''' </summary>
    Public ReadOnly Property Rows As RowCollection
        Get
            Return _queryRows
        End Get
    End Property
    ''' <summary>
    ''' The actual collection of rows to be affected. If the command initially did not define a set of rows, all rows of the table are returned.
    ''' </summary>
    Public ReadOnly Property ActualRows As RowCollection
        Get
            ' Without initial rows, a new collection is built from the table's current rows on
            ' every call. This means it reflects the rows at the time of execution.
            If Not HasRows Then
                Return New RowCollection(_table.Rows)
            Else
                Return _queryRows
            End If
        End Get
    End Property

    ''' <summary>
    ''' The column that was used to define affected rows.
    ''' </summary>
    Public ReadOnly Property RowQueryColumnIdentity As IdentityBase
        Get
            Return _rowQueryColumnIdentity
        End Get
    End Property
    ''' <summary>
    ''' The column that was used for replacing values.
    ''' </summary>
    Public ReadOnly Property CellReplaceColumnIdentity As IdentityBase
        Get
            Return _cellReplaceColumnIdentity
        End Get
    End Property
#End Region
#Region " Overrides "
    ''' <inheritdoc/>
    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            ' Replacing cell values is not undoable at this level, and Undo returns Nothing to
            ' match.
            Return False
        End Get
    End Property
    ''' <inheritdoc/>
    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return Nothing
        End Get
    End Property
#End Region
#Region " Friend "
    ''' <summary>
    ''' Set the affected table.
    ''' </summary>
    ''' <param name="table">The new affected table.</param>
    Friend Sub SetTable(table As DataModel.Table)
        ' Only the table reference changes. The stored query rows are not filtered again against
        ' the new table.
        _table = table
    End Sub
#End Region
End Class
End Namespace
