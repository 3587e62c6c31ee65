Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Commands


    ''' <summary>
    ''' Base for undoable commands that set a cell value in one column on a chosen set of rows. The
    ''' rows can also be narrowed, each time they are read, by a text search on another column.
    ''' </summary>
    Public MustInherit Class SetCellValuesBase
        Inherits ModelDataCommandBase

        ''' <summary>
        ''' This may refer to a disposed table after a rebuild, so read it through Table, which
        ''' recovers it.
        ''' </summary>
        Private _table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table

        Private _setColumnIdentity As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase


        Private _findColumnIdentity As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityBase

        Private _rows As Belritro.Simplebim.Developer.Core.DataCube.Query.RowCollection
        Private _findOperator As Belritro.Simplebim.Developer.Core.DataCube.Query.StringOperator
        Private _findCaseSensitive As Boolean
        Private _findValue As String

        ''' <summary>
        ''' Every constructor sets this to True, so a find searches only within the stored rows.
        ''' </summary>
        Private _ignoreFindRowOptions As Boolean

        Private _undoGroup As ModelCommandGroup

        Friend MustOverride Function Execute(rowTracker As RowTracker) As Boolean

        Public Sub New(ByVal column As DataModel.ColumnBase, ByVal rows As IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row))
            MyBase.New()
            ' The table must be set before AddRows, because AddRow compares each row's table with
            ' it.
            _table = column.Table
            _setColumnIdentity = column.SourceIdentity
            _rows = New Belritro.Simplebim.Developer.Core.DataCube.Query.RowCollection
            AddRows(rows)
            _ignoreFindRowOptions = True
        End Sub


        ''' <summary>
        '''
        ''' </summary>
        ''' <param name="table"> the table where all the changes are going on</param>
        ''' <param name="columnIdentity">the columnIdentity where the changes are stored at the rows</param>
        Public Sub New(ByVal table As DataModel.Table, columnIdentity As IdentityBase, ByVal rows As IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row))
            MyBase.New()
            _table = table
            _setColumnIdentity = columnIdentity

            _rows = New Belritro.Simplebim.Developer.Core.DataCube.Query.RowCollection
            AddRows(rows)
            _ignoreFindRowOptions = True
        End Sub

        ''' <summary>
        ''' Find rows pivot by the column
        ''' </summary>
        Public Sub New(ByVal setcolumn As DataModel.ColumnBase, ByVal rows As IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row), ByVal findColumnIdentity As IdentityBase, ByVal findOperator As Belritro.Simplebim.Developer.Core.DataCube.Query.StringOperator, findCaseSensitive As Boolean, ByVal findValue As String)
            MyBase.New()
            _table = setcolumn.Table
            _setColumnIdentity = setcolumn.SourceIdentity
            _findColumnIdentity = findColumnIdentity
            _findOperator = findOperator
            _findCaseSensitive = findCaseSensitive
            _findValue = findValue

            _rows = New Belritro.Simplebim.Developer.Core.DataCube.Query.RowCollection
            AddRows(rows)
            _ignoreFindRowOptions = True
        End Sub

        Public Sub New(ByVal column As DataModel.ColumnBase, ByVal row As DataModel.Row)
            Me.New(column, {row})
        End Sub

        Public Sub New(ByVal table As DataModel.Table, columnIdentity As IdentityBase, ByVal row As DataModel.Row)
            Me.New(table, columnIdentity, {row})
        End Sub

        ''' <summary>
        ''' Without given rows the find searches the whole table on every read of Rows.
        ''' </summary>
        Public Sub New(ByVal table As DataModel.Table, setColumnIdentity As IdentityBase, ByVal findColumnIdentity As IdentityBase, ByVal findOperator As Belritro.Simplebim.Developer.Core.DataCube.Query.StringOperator, findCaseSensitive As Boolean, ByVal findValue As String)
            MyBase.New()
            _table = table
            _setColumnIdentity = setColumnIdentity
            _findColumnIdentity = findColumnIdentity
            _findOperator = findOperator
            _findCaseSensitive = findCaseSensitive
            _findValue = findValue
        End Sub

        Private Sub AddRows(rows As IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row))
            For Each row In rows
                AddRow(row)
            Next
        End Sub

        Private Sub AddRow(row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            ' Rows that are Nothing or belong to another table are dropped without error, so _rows
            ' may end up smaller than the input, or empty.
            If row IsNot Nothing AndAlso row.Table Is Me.Table Then
                _rows.Add(row)
            End If
        End Sub

        ''' <summary>
        ''' Get the model that contains this command
        ''' </summary>
        Public Overrides ReadOnly Property Model As DataModel.Model
            Get
                Return _table.Model
            End Get
        End Property

        ''' <summary>
        ''' Returns the owner table
        ''' </summary>
        ''' <remarks> In case the table is disposed the returned table is workaround
        '''           by recovering the table object getting the table from the Model</remarks>
        Public ReadOnly Property Table As DataModel.Table
            Get
                ' A rebuild disposes the table object. The live table is looked up by the same key
                ' value and cached in place of the old reference.
                If _table.IsDisposed Then
                    Model.Tables.TryGetTable(_table.KeyValue, _table)
                End If
                Return _table
            End Get
        End Property

        ''' <summary>
        ''' Set the table
        ''' </summary>
        Friend Sub SetTable(table As DataModel.Table)
            ' The stored rows are not checked again against the new table.
            _table = table
        End Sub

        Public ReadOnly Property SetColumnIdentity As IdentityBase
            Get
                Return Me._setColumnIdentity
            End Get
        End Property

        Public ReadOnly Property FindColumnIdentity As IdentityBase
            Get
                Return _findColumnIdentity
            End Get
        End Property

        ''' <summary>
        ''' Update this command when some model items are renamed or removed:
        ''' It updates the row references using the given map
        ''' </summary>
        ''' <param name="rowSelectorMap"></param>
        ''' <param name="sourceModel"></param>
        Friend Sub UpdateItemReferences(ByVal rowTracker As RowTracker, sourceModel As DataModel.Model)
            If (Not _rows Is Nothing) Then
                ' The remapped collection replaces the old one; rows are not mapped in place.
                _rows = rowTracker.GetCurrentRows(_rows, sourceModel)
            End If
        End Sub

        ''' <summary>
        ''' Get a collection of rows where the Value will be applied
        ''' </summary>
        ''' <remarks>
        ''' In case the command has a find operator then the rows will be searched at request.
        ''' Otherwise, just the initial collection used when it is constructed, will be returned.
        ''' </remarks>
        Public ReadOnly Property Rows As Belritro.Simplebim.Developer.Core.DataCube.Query.RowCollection
            Get
                ' With no find operator, the stored rows are used as they are. Otherwise the
                ' search runs again on every read, so the result follows the current cell values.
                If FindOperator = Belritro.Simplebim.Developer.Core.DataCube.Query.StringOperator.None Then
                    Return _rows
                Else
                    If (Not _ignoreFindRowOptions) Then
                        ' Nothing is passed instead of the stored rows, so the search is not
                        ' limited to them.
                        Return CommandEngine.FindRows(Table, Nothing, FindColumnIdentity, FindOperator, FindCaseSensitive, FindValue)
                    Else
                        Return CommandEngine.FindRows(Table, _rows, FindColumnIdentity, FindOperator, FindCaseSensitive, FindValue)
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property FindOperator As Belritro.Simplebim.Developer.Core.DataCube.Query.StringOperator
            Get
                Return _findOperator
            End Get
        End Property

        Public ReadOnly Property FindCaseSensitive As Boolean
            Get
                Return _findCaseSensitive
            End Get
        End Property

        Public ReadOnly Property FindValue As String
            Get
                Return _findValue
            End Get
        End Property

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Derived commands must call this before filling the group. Until then Undo returns
        ''' Nothing, even though IsUndoable is True.
        ''' </summary>
        Protected Sub CreateUndoGroup()
            _undoGroup = New ModelCommandGroup(Me)
        End Sub

        Protected ReadOnly Property UndoGroup As ModelCommandGroup
            Get
                Return _undoGroup
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _undoGroup
            End Get
        End Property

    End Class


End Namespace
