' Base for undoable commands that write values into one column of a table for a chosen set of
' rows. It holds the table, the identity of the column to set, an explicit row set kept to that
' table, and optional find criteria. Rows returns either that explicit set or, when a find
' operator is given, the rows a model query matches within the explicit set. Derived classes build
' their undo steps in a group made by CreateUndoGroup, and Undo hands back that group.
Namespace Commands

    Public MustInherit Class SetCellValuesBase
        Inherits ModelDataCommandBase

        Private _table As DataModel.Table
        Private _setcolumnidentity As Identification.IdentityBase
        Private _findcolumnidentity As Identification.IdentityBase
        Private _rows As Query.RowCollection
        Private _findoperator As Query.StringOperator
        Private _findcasesensitive As Boolean
        Private _findvalue As String
        Private _findactive As Boolean
        Private _undogroup As ModelCommandGroup

        Friend MustOverride Function pmRow(rowMap As Mapping.RowMap) As Boolean


        ''' <summary>
        ''' Uses the column's table and its SourceIdentity. Rows from other tables or Nothing
        ''' entries are dropped by AddRow. The find fields keep their defaults, so Rows returns the
        ''' explicit set unless the default operator differs from Unknown.
        ''' </summary>
        Public Sub New(column As DataModel.ColumnBase, rows As IEnumerable(Of DataModel.Row))
            _table = column.Table
            _setcolumnidentity = column.SourceIdentity
            _rows = New Query.RowCollection
            SetRows(rows)
            _findactive = True
        End Sub

        Public Sub New(table As DataModel.Table, columnIdentity As Identification.IdentityBase, rows As IEnumerable(Of DataModel.Row))
            _table = table
            _setcolumnidentity = columnIdentity
            _rows = New Query.RowCollection
            SetRows(rows)
            _findactive = True
        End Sub

        ''' <summary>
        ''' Also stores find criteria, which Rows runs as a query against the column with identity
        ''' findColumnIdentity.
        ''' </summary>
        Public Sub New(setcolumn As DataModel.ColumnBase, rows As IEnumerable(Of DataModel.Row), findColumnIdentity As Identification.IdentityBase, findOperator As Query.StringOperator, findCaseSensitive As Boolean, findValue As String)
            _table = setcolumn.Table
            _setcolumnidentity = setcolumn.SourceIdentity
            _findcolumnidentity = findColumnIdentity
            _findoperator = findOperator
            _findcasesensitive = findCaseSensitive
            _findvalue = findValue

            _rows = New Query.RowCollection
            SetRows(rows)
            _findactive = True
        End Sub

        Private Sub SetRows(rows As IEnumerable(Of DataModel.Row))
            For Each row As DataModel.Row In rows
                AddRow(row)
            Next
        End Sub

        ''' <summary>
        ''' Compares against the Table property, so a disposed table is first re-resolved by key
        ''' before the check.
        ''' </summary>
        Private Sub AddRow(row As DataModel.Row)
            ' Only if table is the same (row might be part of other tables that are currently not locked)
            If row IsNot Nothing AndAlso row.Table Is Me.Table Then
                _rows.Add(row)
            End If
        End Sub


        Public Overrides ReadOnly Property Model As DataModel.Model
            Get
                Return _table.Model
            End Get
        End Property

        Public ReadOnly Property Table As DataModel.Table
            Get
                ' A disposed table is replaced by the table with the same key in the model and
                ' cached, so later calls skip the lookup.
                If _table.IsDisposed Then
                    _table = Me.Model.Tables.GetItemByKey(_table.Key)
                End If
                Return _table
            End Get
        End Property

        ''' <summary>
        ''' Replaces the table reference without checking that existing rows belong to it.
        ''' </summary>
        Friend Sub SetTable(table As DataModel.Table)
            _table = table
        End Sub

        Public ReadOnly Property SetColumnIdentity As Identification.IdentityBase
            Get
                Return _setcolumnidentity
            End Get
        End Property

        Public ReadOnly Property FindColumnIdentity As Identification.IdentityBase
            Get
                Return _findcolumnidentity
            End Get
        End Property


        ''' <summary>
        ''' Remaps the explicit rows into targetModel through the base overload and expects a
        ''' RowCollection back. A null collection is left as is.
        ''' </summary>
        Friend Overloads Sub IDMapRows(rowMap As Mapping.RowMap, targetModel As DataModel.Model)
            If _rows IsNot Nothing Then
                _rows = DirectCast(IDMapRows(_rows, rowMap, targetModel), Query.RowCollection)
            End If
        End Sub

        Public ReadOnly Property Rows As Query.RowCollection
            Get
                ' Get rows based on find operator
                If Me.FindOperator <> Query.StringOperator.Unknown Then
                    ' find operator is defined
                    ' Only if table contains rows
                    If Me.Table.Rows.Count <> 0 Then
                        ' The table query item limits the search to this table before the string
                        ' value test is applied.
                        Dim RowQuery As New Query.ModelRowQuery(Me.Table.Model)
                        ' Add table query item (to speed up queries)
                        RowQuery.AddQueryItem(New Query.TableInstanceQueryItem(Me.Table))
                        ' Add string value query item based on find operator
                        RowQuery.AddQueryItem(New Query.StringValueQueryItem(Me.FindColumnIdentity, Me.FindOperator, Me.FindCaseSensitive, Me.FindValue))
                        ' run query
                        Dim FoundRows As Query.RowCollection = DirectCast(Query.Engine.Run(RowQuery), Query.RowCollection)
                        ' Each constructor sets _findactive, so a found row is kept only if it is
                        ' also in the explicit set. For example, an explicit set of A, B and C
                        ' with matches B and D gives B.
                        If _findactive Then
                            ' Intersect _rows with query Result
                            FoundRows = DirectCast(_rows.GetIntersection(FoundRows), Query.RowCollection)
                        End If
                        Return FoundRows
                    Else
                        ' A table without rows yields a new empty collection, and no query is run.
                        Return New Query.RowCollection
                    End If
                Else
                    ' This returns the internal collection itself, not a copy, so changes to it
                    ' change the command's rows.
                    Return _rows
                End If
            End Get
        End Property

        Public ReadOnly Property FindOperator As Query.StringOperator
            Get
                Return _findoperator
            End Get
        End Property

        Public ReadOnly Property FindCaseSensitive As Boolean
            Get
                Return _findcasesensitive
            End Get
        End Property
        Public ReadOnly Property FindValue As String
            Get
                Return _findvalue
            End Get
        End Property
#Region "Command Pattern"

        ''' <summary>
        ''' Every command built on this class reports itself as undoable, whatever the derived class
        ''' sets.
        ''' </summary>
        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property


        ''' <summary>
        ''' Each call replaces any earlier group, so steps already added to the old group are no
        ''' longer reachable through Undo.
        ''' </summary>
        Protected Sub CreateUndoGroup()
            _undogroup = New ModelCommandGroup(Me)
        End Sub

        Protected ReadOnly Property UndoGroup As ModelCommandGroup
            Get
                Return _undogroup
            End Get
        End Property


        ''' <summary>
        ''' Returns Nothing until a derived class has called CreateUndoGroup.
        ''' </summary>
        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _undogroup
            End Get
        End Property

#End Region

    End Class


End Namespace
