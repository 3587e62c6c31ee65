' Holds the shared state of abstract commands that write values into one column of a table: the
' target table, the target column (given directly or looked up by identity key in the table's
' columns), an optional set of rows, two copy flags and a list of regular-expression strings.
' Constructors fill this state and then pass incoming rows through AddRow, which keeps only rows
' belonging to the target table. Before execution, PrepareExecute swaps the stored rows for those
' returned by a RowTracker for the current model. Derived classes must call CreateUndo before
' AddUndoCommand to build the undo group that Undo returns.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

    ''' ----------------------------------------------------------------------------------
    ''' <summary>
    ''' This is a base class for commands that copy values across the table.
    ''' </summary>
    ''' ----------------------------------------------------------------------------------
    Partial Public MustInherit Class CopyValuesBase
        Inherits ModelDataCommandBase

        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' Table to interact with.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Dim _Table As Table

        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' Column to write to.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Dim _ColumnTo As ColumnBase

        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' Identity object to identify the column to write to.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Dim _ColumnIdentityTo As IdentityBase

        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' List of rows.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Dim _Rows As RowCollection


        ''' <summary>
        ''' Copy flags exposed read-only through CopyEmptyValues and OverwriteNonEmptyValues; they
        ''' are stored here and never read within this class.
        ''' </summary>
        Dim _CopyEmptyValues As Boolean
        Dim _OverwriteNonEmptyValues As Boolean

        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' List of regular expressions to be used for searching rows to copy.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Dim _RegularExpressions As List(Of String)

        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' Instance of a group of commands to undo this command.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Dim _Undo As ModelCommandGroup

        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' Creates CopyValuesToTableCommand for writing all rows due to a change in the table.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Protected Sub New(
                         ByVal toTable As Table,
                         ByVal toRows As IEnumerable(Of Row),
                         ByVal toColumnIdentity As IdentityBase)
            ' Chains to the identity-based constructor with both flags set to True and an empty
            ' expression list, so HasRegularExpressions is False; rows are added only after the
            ' chained call has set _Table, which AddRow needs for its table check.
            Me.New(toTable, toColumnIdentity, True, True, New List(Of String))
            AddRows(toRows)
        End Sub

        Protected Sub New(
                         ByVal toColumn As ColumnBase,
                         ByVal toRows As IEnumerable(Of Row),
                         ByVal copyEmptyValues As Boolean,
                         ByVal overwriteNonEmptyValues As Boolean,
                         ByVal regularExpressions As List(Of String)
                         )
            MyBase.New()
            ' The table is taken from the column, and _Table must be set before AddRows below
            ' because AddRow compares each row's table with it; _ColumnIdentityTo stays Nothing
            ' here, so ColumnTo relies on _ColumnTo alone.
            _Table = toColumn.Table
            _ColumnTo = toColumn
            _CopyEmptyValues = copyEmptyValues
            _OverwriteNonEmptyValues = overwriteNonEmptyValues
            _RegularExpressions = regularExpressions

            AddRows(toRows)
        End Sub
        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' Creates CopyValuesToTableCommand for writing all rows due to a change in the table.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Protected Sub New(
                         ByVal toTable As Table,
                         ByVal toColumnIdentity As IdentityBase,
                         ByVal copyEmptyValues As Boolean,
                         ByVal overwriteNonEmptyValues As Boolean,
                         ByVal regularExpressions As List(Of String)
                         )
            MyBase.New()
            _Table = toTable
            ' Only the identity is stored; the actual column is resolved later by ColumnTo against
            ' whatever table is current at that time.
            _ColumnIdentityTo = toColumnIdentity
            _CopyEmptyValues = copyEmptyValues
            _OverwriteNonEmptyValues = overwriteNonEmptyValues
            _RegularExpressions = regularExpressions
        End Sub


        ''' -----------------------------------------------------------------------------------
        ''' <summary>
        ''' Creates CopyValuesToTableCommand for writing rows changed in another model.
        ''' </summary>
        ''' -----------------------------------------------------------------------------------
        Public Sub New(
                         ByVal toTable As Table,
                         ByVal toRows As IEnumerable(Of Row),
                         ByVal toColumnIdentity As IdentityBase, ByVal copyEmptyValues As Boolean, ByVal overwriteNonEmptyValues As Boolean
                         )
            ' An empty expression list is passed, so HasRegularExpressions reports False for
            ' commands built this way.
            Me.New(toTable, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, New List(Of String))
            AddRows(toRows)
        End Sub

        Public Sub New(
                         ByVal toTable As Table,
                         ByVal toRows As IEnumerable(Of Row),
                         ByVal toColumnIdentity As IdentityBase, ByVal copyEmptyValues As Boolean, ByVal overwriteNonEmptyValues As Boolean, ByVal regularExpression As String
                         )
            ' Wraps the single expression in a one-item list, so HasRegularExpressions is True
            ' even if the string itself is empty.
            Me.New(toTable, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, New List(Of String) From {regularExpression})
            AddRows(toRows)

        End Sub

        Private Sub AddRows(ByVal items As IEnumerable(Of Row))
            For Each item In items
                Me.AddRow(item)
            Next
        End Sub

        ''' <summary>
        ''' Nothing items are skipped without creating the collection, so an empty input or an input
        ''' of only Nothing leaves HasRows False and ActualRows falls back to every row of the
        ''' table.
        ''' </summary>
        Private Sub AddRow(ByVal item As Row)
            If item IsNot Nothing Then
                ' The collection is created before the table check, so a non-null row from another
                ' table still makes HasRows True while adding nothing; ActualRows then yields an
                ' empty collection rather than the whole table.
                If _Rows Is Nothing Then _Rows = New RowCollection
                ' Uses reference identity with the current Table, so a row is kept only if its
                ' Table is the same object.
                If item.Table Is Table Then _Rows.Add(item)
            End If
        End Sub

        Public Sub New(
                         ByVal toTable As Table,
                         ByVal toRows As IEnumerable(Of Row),
                         ByVal toColumnIdentity As IdentityBase, ByVal copyEmptyValues As Boolean, ByVal overwriteNonEmptyValues As Boolean, ByVal regularExpressions As List(Of String)
                         )
            ' The caller's list is stored as given rather than copied, so later changes to it show
            ' through RegularExpressions.
            Me.New(toTable, toColumnIdentity, copyEmptyValues, overwriteNonEmptyValues, regularExpressions)
            AddRows(toRows)

        End Sub


        Public ReadOnly Property IsValid As Boolean
            Get
                IsValid = False

                If Table Is Nothing Then Return False
                If ColumnTo Is Nothing Then Return False

                Return True
            End Get
        End Property


        ''' <summary>
        ''' Can be replaced after construction through SetTable, which changes Model, ActualRows and
        ''' the column lookup in ColumnTo.
        ''' </summary>
        Public ReadOnly Property Table As Table
            Get
                Return _Table
            End Get
        End Property
        Public Overrides ReadOnly Property Model As DataModel.Model
            Get
                ' Requires _Table to be set; a Nothing table makes this property throw instead of
                ' returning Nothing.
                Return _Table.Model
            End Get
        End Property

        Public ReadOnly Property HasRows As Boolean
            Get
                Return _Rows IsNot Nothing
            End Get
        End Property

        Friend Sub PrepareExecute(ByVal rowTracker As RowTracker)
            ' The stored rows are passed with the command's model to the tracker and replaced by
            ' its result; with no stored rows there is nothing to remap, so ActualRows keeps
            ' reading the live table.
            If HasRows Then _Rows = rowTracker.GetCurrentRows(_Rows, Me.Model)
        End Sub

        Public ReadOnly Property ActualRows As RowCollection
            Get
                If HasRows Then Return _Rows
                ' Without an explicit row set, a new collection is built over all rows of the
                ' current table on each call, for example every row of a table when the command
                ' was created with only the table and column identity.
                Return New RowCollection(_Table.Rows)
            End Get
        End Property

        Friend Sub SetTable(ByVal toTable As Table)
            ' Only the reference is swapped; rows already stored are not filtered again against
            ' the new table.
            _Table = toTable
        End Sub

        Public ReadOnly Property ColumnTo As ColumnBase
            Get
                ' When no column object was supplied, the column is looked up by the identity's
                ' key on every call and not cached, so the result follows the current table and
                ' its columns.
                If _ColumnTo Is Nothing Then
                    Dim column As ColumnBase = Nothing
                    If Table.Columns.TryGetItem(_ColumnIdentityTo.Key, column) Then
                        Return column
                    End If
                    Return _ColumnTo
                End If
                Return _ColumnTo
            End Get
        End Property

        Public ReadOnly Property ColumnIdentityTo As IdentityBase
            Get
                Return _ColumnIdentityTo
            End Get
        End Property

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _Undo
            End Get
        End Property

        Public ReadOnly Property CopyEmptyValues As Boolean
            Get
                Return _CopyEmptyValues
            End Get
        End Property
        Public ReadOnly Property OverwriteNonEmptyValues As Boolean
            Get
                Return _OverwriteNonEmptyValues
            End Get
        End Property


        Public ReadOnly Property RegularExpressions As List(Of String)
            Get
                Return _RegularExpressions
            End Get
        End Property

        Public ReadOnly Property HasRegularExpressions As Boolean
            Get
                ' True when the list holds at least one string; a list given as Nothing makes this
                ' throw.
                Return _RegularExpressions.Count > 0
            End Get
        End Property

        Protected Sub CreateUndo()
            ' Passes this command into the group; must run before any AddUndoCommand, and Undo
            ' returns Nothing until it has run.
            _Undo = New ModelCommandGroup(Me)
        End Sub

        Protected Sub AddUndoCommand(ByVal item As CommandBase)
            ' Commands are appended in call order to the group created by CreateUndo.
            _Undo.Commands.Add(item)
        End Sub


    End Class

End Namespace
