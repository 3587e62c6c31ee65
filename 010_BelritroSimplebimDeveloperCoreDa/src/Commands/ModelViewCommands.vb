' Two undoable model-view commands: one adds a classification to column views, the other adds row
' view groups to a model view's filtered-in set. Each Execute returns False when nothing changes.
' Otherwise it builds an inverse command from only the items actually changed and exposes it
' through Undo. On a new instance, Undo stays Nothing until Execute succeeds, so callers must run
' Execute before reading it.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace Commands


    ''' <summary>
    ''' Targets one of three inputs, fixed by the constructor used: a single column, every in-scope
    ''' column of a table, or an explicit column collection.
    ''' </summary>
    Public Class AddColumnViewClassification
        Inherits ModelViewCommandBase

        Private _tv As TableView
        Private _allColumns As Boolean

        Private _cvs As ColumnViewCollection
        Private _cv As ColumnView
        Private _classification As ClassificationBase

        Private _undo As RemoveColumnViewClassification

        ''' <summary>
        ''' The checks run in constructor-priority order. An empty explicit collection yields
        ''' Nothing, which makes Execute stop before it touches any table.
        ''' </summary>
        Public Overrides ReadOnly Property ModelView() As ModelView
            Get
                If Me.SingleColumn Then Return Column.Table.ModelView
                If Me.AllColumns Then Return Table.ModelView
                If Me.Columns.Count = 0 Then Return Nothing
                Return Columns.First.Table.ModelView
            End Get
        End Property
        ''' <summary>
        ''' Only this constructor sets _allColumns. The columns are read from InScopeColumns when
        ''' Execute runs, not here.
        ''' </summary>
        Public Sub New(ByVal table As TableView, ByVal classification As ClassificationBase)
            _tv = table
            _allColumns = True
            _classification = classification
        End Sub

        ''' <summary>
        ''' The collection may hold columns from several tables. Execute splits it per table.
        ''' </summary>
        Public Sub New(ByVal columns As ColumnViewCollection, ByVal classification As ClassificationBase)
            _cvs = columns
            _classification = classification
        End Sub

        Public Sub New(ByVal column As ColumnView, ByVal classification As ClassificationBase)
            _cv = column
            _classification = classification
        End Sub

        Public ReadOnly Property Table() As TableView
            Get
                Return _tv
            End Get
        End Property
        Public ReadOnly Property AllColumns() As Boolean
            Get
                Return _allColumns
            End Get
        End Property
        Public ReadOnly Property SingleColumn() As Boolean
            Get
                Return Not (_cv Is Nothing)
            End Get
        End Property
        Public ReadOnly Property Columns() As ColumnViewCollection
            Get
                Return _cvs
            End Get
        End Property
        Public ReadOnly Property Column() As ColumnView
            Get
                Return _cv
            End Get
        End Property
        Public ReadOnly Property Classification() As ClassificationBase
            Get
                Return _classification
            End Get
        End Property

        Public Overrides ReadOnly Property IsUndoable() As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property Undo() As CommandBase
            Get
                Return _undo
            End Get
        End Property

        Friend Function Execute() As Boolean
            Dim tableCvs As ColumnViewCollection = Nothing
            Dim cvs As ColumnViewCollection
            Dim allClassifications As Boolean
            Dim currentClassifications As Dictionary(Of TableView, ColumnViewCollection) = Nothing
            Dim currentCvs As ColumnViewCollection
            Dim tv As TableView = Nothing
            Dim currentClassificationsPair As KeyValuePair(Of TableView, ColumnViewCollection)

            If ModelView Is Nothing Then
                _undo = Nothing
                Return False
            End If

            ' Single-column and whole-table targets always belong to one table, so they take the
            ' single AddWithResult path.
            If SingleColumn Then
                cvs = New ColumnViewCollection(Column)
                allClassifications = True
                tv = Column.Table
            ElseIf AllColumns Then
                cvs = New ColumnViewCollection(Table.InScopeColumns)
                allClassifications = True
                tv = Table
            Else
                cvs = Columns
                ' Groups columns by owning table. For example, columns A and B from T1 plus C from
                ' T2 give two entries, so allClassifications becomes False and each table is
                ' classified separately.
                currentClassifications = New Dictionary(Of TableView, ColumnViewCollection)
                For Each cv As ColumnView In cvs
                    If Not currentClassifications.TryGetValue(cv.Table, tableCvs) Then
                        tableCvs = New ColumnViewCollection
                        currentClassifications.Add(cv.Table, tableCvs)
                    End If
                    tableCvs.Add(cv)
                Next
                ' First cannot fail on an empty dictionary here, because an empty Columns
                ' collection already returned through the Nothing ModelView check.
                allClassifications = currentClassifications.Count < 2
                If allClassifications Then tv = currentClassifications.First.Key
            End If

            If cvs.Count = 0 Then Return False

            If allClassifications Then
                ' The returned collection is treated as the columns that actually received the
                ' classification. Undo removes only those columns, not ones that were already
                ' classified.
                currentCvs = tv.ColumnClassifications.AddWithResult(Classification, cvs)
            Else
                currentCvs = New ColumnViewCollection
                For Each currentClassificationsPair In currentClassifications
                    ' Merge gathers each table's actually-classified columns into one set, so a
                    ' single undo command covers every table.
                    currentCvs.Merge(currentClassificationsPair.Key.ColumnClassifications.AddWithResult(Classification, currentClassificationsPair.Value))
                Next
            End If

            ' If no column gained the classification, no undo is recorded and the command reports
            ' no change.
            If currentCvs.Count <= 0 Then Return False

            _undo = New RemoveColumnViewClassification(currentCvs, Classification)
            Return True
        End Function
    End Class

    Public Class AddFilteredInRowViewGroups
        Inherits ModelViewCommandBase

        Private _groups As RowViewGroupCollection
        Private _mView As ModelView

        ''' <summary>
        ''' Copies the groups into a private collection, so later changes to the caller's sequence
        ''' do not affect this command.
        ''' </summary>
        Public Sub New(ByVal groups As IEnumerable(Of RowViewGroup), ByVal modelView As ModelView)
            _groups = New RowViewGroupCollection
            For Each group As RowViewGroup In groups
                _groups.Add(group)
            Next
            _mView = modelView
        End Sub

        Public ReadOnly Property Groups() As RowViewGroupReadOnlyCollection
            Get
                Return _groups.AsReadOnly
            End Get
        End Property
        Public Overrides ReadOnly Property ModelView() As ModelView
            Get
                Return _mView
            End Get
        End Property

        Friend Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean
            Dim groups As RowViewGroupCollection
            Dim group As RowViewGroup

            If _groups.Count = 0 Then Return False

            ' The stored groups are replaced with the tracker's current equivalents for this model
            ' view. A later Execute therefore starts from the mapped groups.
            _groups = rowGroupTracker.GetCurrentGroups(_groups, ModelView)
            groups = New RowViewGroupCollection
            For Each group In _groups
                ' A group is recorded only when Add returns True. Undo then leaves alone any
                ' groups that were already filtered in.
                If ModelView.FilteredInGroups.Add(group) Then
                    groups.Add(group)
                End If
            Next

            ' If no group was newly added, Undo is not reassigned and the command reports no
            ' change.
            If groups.Count = 0 Then Return False
            _undo = New RemoveFilteredInRowViewGroups(groups, Me.ModelView)
            Return True
        End Function


        Public Overrides ReadOnly Property IsUndoable() As Boolean
            Get
                Return True
            End Get
        End Property

        Private _undo As RemoveFilteredInRowViewGroups
        Public Overrides ReadOnly Property Undo() As CommandBase
            Get
                Return _undo
            End Get
        End Property
    End Class


End Namespace
