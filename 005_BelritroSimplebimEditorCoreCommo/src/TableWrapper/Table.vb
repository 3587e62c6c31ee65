' Wraps one of four sources behind a single set of columns and rows: the rows of one table, ad hoc
' rows that may span several tables, the groups of a classification category, or any collection of
' groups. Each constructor builds the columns and rows from its source and calls SetModelView.
' SetModelView creates a validation engine whose ModelViewChanged batches are turned into cell
' changes and row additions or removals, then raised as one WrapperChanged event. Reload and
' Refresh rebind the wrapper after the model view changes, swapping disposed tables, groups and
' rows for live ones found by key. TryAddRows and TryRemoveRows edit the row set directly and
' raise RowsAdded or RowsRemoved; most public properties call CheckDisposed, so Dispose must come
' last.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Editor.Core.Common.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace TableWrapper
''' <summary>
''' The debugger shows DebuggerDisplayValue, which catches its own exceptions so that a disposed or
''' half-built wrapper still shows some text.
''' </summary>
<DebuggerDisplay("{DebuggerDisplayValue}")>
Public Class Table
    Implements IDisposable
    ''' <summary>
    ''' The model view that every lookup goes through; SetModelView replaces it on construction and
    ''' on every Reload.
    ''' </summary>
    Private _modelView As DataModelView.ModelView
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new engine in SetModelView moves the
    ''' ModelViewChanged handler to that engine, and assigning Nothing in Dispose detaches it.
    ''' </summary>
    Private WithEvents _validationEngine As ModelViewValidationEngine

    ''' <summary>
    ''' Set only when all rows belong to one table; it is Nothing for multi-table ad hoc rows and
    ''' for group collections, and HasTable and HasName both test it.
    ''' </summary>
    Private _table As TableView
    ''' <summary>
    ''' Holds the rows when they span several tables or there are none; while it is set, HasGroup
    ''' and Group hide _group.
    ''' </summary>
    Private _adhocTableRows As RowViewCollection = Nothing
    ''' <summary>
    ''' Non-null in both group modes; HasGroupCollection and the Reload branches test it.
    ''' </summary>
    Private _groupCollection As RowViewGroupCollection
    ''' <summary>
    ''' The ad hoc group built over the rows by InitializeFromRows or TryAddRows; Reload rebuilds
    ''' the wrapper from its rows once it is no longer connected.
    ''' </summary>
    Private _group As RowViewGroup

    ''' <summary>
    ''' Set only by the group-category constructor; Reload uses it to query the groups again, and
    ''' its presence separates category mode from an arbitrary group collection.
    ''' </summary>
    Private _groupCategoryClassification As ClassificationBase
    ''' <summary>
    ''' Keys of columns to leave out, holding both special-column tokens and property SourceKeys;
    ''' only the group constructors set it, and InitializeFromGroupCollection calls Contains on it
    ''' without a null check.
    ''' </summary>
    Private _columnFilterHide As List(Of String)

    ''' <summary>
    ''' The table key, the classification SourceKey or the caller's key; it stays empty for
    ''' multi-table ad hoc rows, so HasKey is then False.
    ''' </summary>
    Private _key As String = String.Empty

    Private _columns As ColumnCollection
    Private _rows As RowCollection


    ''' <summary>
    ''' Wraps one table; passing Nothing for rows takes every filtered-in row of the table, and
    ''' otherwise only the given rows are wrapped.
    ''' </summary>
    Public Sub New(table As TableView, rows As IEnumerable(Of RowView))
        InitializeFromTableRows(table, rows)
    End Sub

    ''' <summary>
    ''' When all given rows share one table, this ends up in table mode exactly like the first
    ''' constructor; otherwise it builds ad hoc content over an ad hoc group.
    ''' </summary>
    Public Sub New(rows As IEnumerable(Of RowView), commonColumnsOnly As Boolean, modelView As DataModelView.ModelView)
        InitializeFromRows(rows, commonColumnsOnly, modelView)
    End Sub

    Public Sub New(groupCategory As ClassificationBase, columnFilterHide As List(Of String), modelView As DataModelView.ModelView)

        ' Both fields must be set before InitializeFromGroupCollection runs, because it reads the
        ' hide list and the classification to build the columns.
        _groupCategoryClassification = groupCategory
        _columnFilterHide = columnFilterHide

        Dim groups = modelView.FilteredInGroups.GetGroupsByClassification(_groupCategoryClassification, True)
        InitializeFromGroupCollection(groups, modelView)

        ' Assigned after initialization, since InitializeFromGroupCollection never touches _key.
        _key = groupCategory.SourceKey
    End Sub

    ''' <summary>
    ''' The classification field stays Nothing here, so only properties carried by the groups become
    ''' columns, and HasAdhocGroupCollection reports True.
    ''' </summary>
    Public Sub New(groupCollection As IEnumerable(Of RowViewGroup), columnFilterHide As List(Of String), key As String, modelView As DataModelView.ModelView)

        ' Must come before InitializeFromGroupCollection, which calls Contains on this list; a
        ' Nothing list would throw there.
        _columnFilterHide = columnFilterHide

        InitializeFromGroupCollection(groupCollection, modelView)

        ' A blank or whitespace key leaves _key empty, so HasKey is False.
        If Not String.IsNullOrWhiteSpace(key) Then
            _key = key
        End If


    End Sub

    ''' <summary>
    ''' Chooses table mode when every row shares a table and ad hoc mode otherwise; in ad hoc mode
    ''' the columns come from the ad hoc group instead of from a table.
    ''' </summary>
    Private Sub InitializeFromRows(rows As IEnumerable(Of RowView), commonColumnsOnly As Boolean, modelView As DataModelView.ModelView)
        Dim commonTable As TableView = Nothing
        ' The first row's table becomes the candidate, and any row from another table clears it
        ' and stops the loop. For tables A, A, B the candidate is cleared at the third row; empty
        ' input never sets it, so no rows means ad hoc mode.
        For Each rowItem As RowView In rows
            If commonTable Is Nothing Then
                commonTable = rowItem.Table
            ElseIf Not commonTable = rowItem.Table Then
                commonTable = Nothing
                Exit For
            End If
        Next

        ' Delegating here also sets _key from the table, so wrappers over single-table rows get a
        ' key even though they came through this path.
        If commonTable IsNot Nothing Then
            InitializeFromTableRows(commonTable, rows)
            Return
        End If

        _table = Nothing

        ' An existing RowViewCollection is kept as the same instance, so the later Refresh call in
        ' Reload acts on the caller's collection.
        If TypeOf rows Is RowViewCollection Then
            _adhocTableRows = DirectCast(rows, RowViewCollection)
        Else
            _adhocTableRows = New RowViewCollection(rows)
        End If

        _groupCategoryClassification = Nothing
        _groupCollection = Nothing

        ' Count enumerates the sequence; with no rows the group is built from the overload that
        ' takes the model view instead of the rows.
        If rows.Count = 0 Then
            _group = New RowViewGroup(My.Resources.AdHocContent, modelView)
        Else
            _group = New RowViewGroup(My.Resources.AdHocContent, rows)
        End If
        ' Stored on the group so that Reload can read it back and rebuild with the same setting.
        _group.CommonColumnsOnly = commonColumnsOnly
        SetModelView(modelView)

        _columns = New ColumnCollection()

        ' Every filtered-in column of the ad hoc group becomes a Column; unlike the table path,
        ' reference columns are not filtered out.
        For Each col As RowViewGroupColumn In _group.FilteredInColumns
            ' Columns of type Type and Resolved would be left out of ad hoc content; this ColumnType has no such kinds.
            If True Then
                Dim item As New Column(col)
                _columns.Add(item)
            End If

        Next

        ' Rows are wrapped as given, without filtering by the chosen columns.
        _rows = New RowCollection(rows)


    End Sub

    ''' <summary>
    ''' Also reached from InitializeFromRows; it clears the ad hoc and group-collection fields but
    ''' leaves _group and _groupCategoryClassification as they were.
    ''' </summary>
    Private Sub InitializeFromTableRows(table As TableView, rows As IEnumerable(Of RowView))
        _table = table

        ' Clearing these makes HasAdhocTableRows and HasGroupCollection report False in table
        ' mode.
        _adhocTableRows = Nothing
        _groupCollection = Nothing
        ' The model view is taken from the table itself, not from any caller argument.
        SetModelView(_table.ModelView)
        _columns = New ColumnCollection()
        For Each col As ColumnView In table.FilteredInColumns
            ' Reference columns are skipped, so they never get a Column wrapper and cell changes
            ' on them are dropped by the event handler.
            If Not col.IsReferenceColumn Then
                Dim item As New Column(col)
                _columns.Add(item)
            End If
        Next

        If rows Is Nothing Then
            _rows = New RowCollection(_table.FilteredInRows)
        Else
            _rows = New RowCollection(rows)
        End If

        ' The table key becomes the wrapper key, replacing any key set earlier.
        _key = table.Key.ToString()

    End Sub

    ''' <summary>
    ''' Builds the columns in a fixed order: first up to three special columns for group name,
    ''' category and row count, then one column per distinct non-reference property. The
    ''' classification's definitions come before the groups' own properties, and this method needs
    ''' _columnFilterHide to be non-null.
    ''' </summary>
    Private Sub InitializeFromGroupCollection(groupCollection As IEnumerable(Of RowViewGroup), modelView As DataModelView.ModelView)
        If TypeOf groupCollection Is RowViewGroupCollection Then
            _groupCollection = DirectCast(groupCollection, RowViewGroupCollection)
        Else
            _groupCollection = New RowViewGroupCollection(groupCollection)
        End If

        _table = Nothing
        _adhocTableRows = Nothing
        SetModelView(modelView)

        Dim groupNameColumn As Column
        ' Keyed by Identity.Key, so a property that appears in the classification and in several
        ' groups gives one column, built from its first occurrence.
        Dim distinctProperties As New Dictionary(Of IdentityKey, Column)
        _columns = New ColumnCollection()

        ' Each special column is added unless its token appears in the hide list; hiding the name
        ' column also makes group rename events find no column and be dropped.
        If Not _columnFilterHide.Contains("@[classification.group.column.groupname]") Then
            groupNameColumn = New Column(ColumnWrapperSpecialColumn.GroupName, _modelView)
            _columns.Add(groupNameColumn)
        End If

        If Not _columnFilterHide.Contains("@[classification.group.column.groupcategory]") Then
            groupNameColumn = New Column(ColumnWrapperSpecialColumn.GroupCategory, _modelView)
            _columns.Add(groupNameColumn)
        End If

        If Not _columnFilterHide.Contains("@[classification.group.column.grouprowcount]") Then
            groupNameColumn = New Column(ColumnWrapperSpecialColumn.GroupRowCount, _modelView)
            _columns.Add(groupNameColumn)
        End If

        ' Definitions from the category are added before any group is visited, so its properties
        ' become columns even when no group in the collection carries them.
        If _groupCategoryClassification IsNot Nothing Then
            Dim classificationProperties As New Dictionary(Of IdentityBase, RowGroupPropertyDefinition)

            ' Fills classificationProperties with the definitions collected for the category from
            ' the model.
            Helpers.GroupHelper.CollectGroupPropertyDefinitions(_groupCategoryClassification, modelView.Model, classificationProperties)

            For Each propertyDefinition As RowGroupPropertyDefinition In classificationProperties.Values
                ' Reference properties are skipped, in the same way as reference columns in table
                ' mode.
                If propertyDefinition.IsReference Then
                    Continue For
                End If

                ' Property columns are hidden by their SourceKey, while the special columns above
                ' are hidden by their tokens.
                If _columnFilterHide.Contains(propertyDefinition.Identity.SourceKey) Then
                    Continue For
                End If

                If Not distinctProperties.ContainsKey(propertyDefinition.Identity.Key) Then
                    distinctProperties.Add(propertyDefinition.Identity.Key, New Column(propertyDefinition,
                                                                                       _modelView))
                End If
            Next

        End If

        ' Properties that only individual groups carry are added next, and keys already seen are
        ' ignored.
        For Each rowGroup As RowViewGroup In _groupCollection
            For Each groupProperty As RowGroupProperty In rowGroup.ModelGroup.GroupProperties
                If groupProperty.IsReferenceProperty Then
                    Continue For
                End If

                If _columnFilterHide.Contains(groupProperty.Definition.Identity.SourceKey) Then
                    Continue For
                End If

                If Not distinctProperties.ContainsKey(groupProperty.Definition.Identity.Key) Then
                    distinctProperties.Add(groupProperty.Definition.Identity.Key, New Column(groupProperty.Definition,
                                                                                             _modelView))
                End If
            Next
        Next

        ' Property columns always follow the special columns in Columns; ColumnsSorted gives an
        ' order by name instead.
        For Each propertyColumn As Column In distinctProperties.Values
            _columns.Add(propertyColumn)
        Next

        ' Built from the argument as passed, not from _groupCollection, which may be a new
        ' collection wrapping it.
        _rows = New RowCollection(groupCollection)

    End Sub

    ''' <summary>
    ''' Each call creates a new validation engine for the model view, and the WithEvents field makes
    ''' the handler follow the new engine.
    ''' </summary>
    Private Sub SetModelView(item As DataModelView.ModelView)
        _modelView = item
        _validationEngine = ModelViewValidationEngine.CreateEngine(_modelView)
    End Sub

    ''' <summary>
    ''' Rebinds the wrapper to a new model view in this order: table, ad hoc rows, groups, then the
    ''' ad hoc group. It returns False when the table or group can no longer be found, and the new
    ''' model view is already set by then.
    ''' </summary>
    Public Function Reload(modelView As DataModelView.ModelView) As Boolean
        Dim reloadedTable As TableView = Nothing
        Dim foundGroup As RowViewGroup = Nothing

        SetModelView(modelView)

        ' A disposed table is replaced by the filtered-in table with the same key, and a missing
        ' key gives False.
        If _table IsNot Nothing AndAlso _table.IsDisposed Then
            If Not _modelView.FilteredInTables.TryGetTable(_table.Key, reloadedTable) Then
                Return False
            End If
            _table = reloadedTable
        End If

        If _adhocTableRows IsNot Nothing Then
            _adhocTableRows.Refresh(_modelView, True)
        End If

        ' In category mode the groups are queried again and wrapped in a new collection; rows and
        ' columns are then refreshed from it with the same hide list.
        If _groupCategoryClassification IsNot Nothing Then
            Dim groups = Me.ModelView.FilteredInGroups.GetGroupsByClassification(_groupCategoryClassification, True)
            _groupCollection = New RowViewGroupCollection(groups)
            _rows.Refresh(GroupCollection)
            _columns.Refresh(_groupCategoryClassification, _columnFilterHide, _modelView)
        ElseIf _groupCollection IsNot Nothing Then
            _groupCollection.Refresh(_modelView, True)
            _rows.Refresh(GroupCollection)
        End If

        If _group IsNot Nothing Then
            ' A disposed group is replaced by the filtered-in group with the same key, and a
            ' missing key gives False.
            If _group.IsDisposed Then
                If Not _modelView.FilteredInGroups.TryGetGroup(_group.Key, foundGroup) Then
                    Return False
                Else
                    _group = foundGroup
                End If
            ElseIf Not _group.IsConnected Then
                _table = Nothing
                InitializeFromRows(_group.FilteredInRows, _group.CommonColumnsOnly, modelView)
                _adhocTableRows = Nothing
                _groupCategoryClassification = Nothing
                _groupCollection = Nothing
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Uses the same test as HasTable; Name returns text in every mode, but only table mode counts
    ''' as having a name.
    ''' </summary>
    Public ReadOnly Property HasName As Boolean
        Get
            CheckDisposed()
            Return _table IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Checked in order: table, then group (which hides itself while ad hoc rows exist), then
    ''' classification, and otherwise the ad hoc resource text.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get

            CheckDisposed()

            If HasTable Then
                Return _table.Name

            ElseIf HasGroup Then
                Return _group.Name

            ElseIf HasGroupCategory Then
                Return _groupCategoryClassification.Name

            Else
                Return My.Resources.AdHocContent

            End If

        End Get

    End Property

    Public ReadOnly Property HasKey As Boolean
        Get
            CheckDisposed()
            Return Not String.IsNullOrWhiteSpace(_key)
        End Get
    End Property

    ''' <summary>
    ''' Does not call CheckDisposed, so the key can still be read after Dispose.
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            Return _key
        End Get
    End Property

    ''' <summary>
    ''' The event handler uses this to decide whether cell value events or group events apply.
    ''' </summary>
    Public ReadOnly Property HasTableRows As Boolean
        Get
            Return _rows.HasTableRows
        End Get
    End Property

    Public ReadOnly Property HasGroupRows As Boolean
        Get
            Return _rows.HasGroupRows
        End Get
    End Property

    Public ReadOnly Property HasTable As Boolean
        Get
            CheckDisposed()
            Return _table IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Compares counts only: 10 wrapped rows out of 10 filtered-in rows gives True, 9 of 10 gives
    ''' False, and without a table the answer is False.
    ''' </summary>
    Public ReadOnly Property HasAllRowsFromTable As Boolean
        Get
            If HasTable Then
                Return Rows.Count = Me.Table.FilteredInRows.Count
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property Table As TableView
        Get
            CheckDisposed()
            Return _table
        End Get
    End Property

    ''' <summary>
    ''' Being set also makes HasGroup False and Group return Nothing.
    ''' </summary>
    Public ReadOnly Property HasAdhocTableRows As Boolean
        Get
            Return _adhocTableRows IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property AdhocTableRows As IEnumerable(Of RowView)
        Get
            Return _adhocTableRows
        End Get
    End Property

    Public ReadOnly Property HasGroupCategory As Boolean
        Get
            CheckDisposed()
            Return _groupCategoryClassification IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property GroupCategory As ClassificationBase
        Get
            CheckDisposed()
            Return _groupCategoryClassification
        End Get
    End Property

    ''' <summary>
    ''' True for a group collection built without a category, that is, from the fourth constructor.
    ''' </summary>
    Public ReadOnly Property HasAdhocGroupCollection As Boolean
        Get
            CheckDisposed()
            Return HasGroupCollection AndAlso Not HasGroupCategory
        End Get
    End Property

    Public ReadOnly Property HasGroupCollection As Boolean
        Get
            CheckDisposed()
            Return _groupCollection IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property GroupCollection As RowViewGroupCollection
        Get
            CheckDisposed()
            Return _groupCollection
        End Get
    End Property

    ''' <summary>
    ''' An ad hoc group stays hidden while ad hoc table rows exist, so after TryAddRows sets them,
    ''' HasGroup turns False.
    ''' </summary>
    Public ReadOnly Property HasGroup As Boolean
        Get
            CheckDisposed()
            If HasAdhocTableRows Then
                Return False
            End If

            Return _group IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Group As RowViewGroup
        Get
            CheckDisposed()
            If HasAdhocTableRows Then
                Return Nothing
            End If

            Return _group
        End Get
    End Property

    Public ReadOnly Property ModelView As DataModelView.ModelView
        Get
            CheckDisposed()
            Return _modelView
        End Get
    End Property

    Public ReadOnly Property Model As Model
        Get
            CheckDisposed()
            Return ModelView.Model
        End Get
    End Property

    Public ReadOnly Property Columns As ColumnCollection
        Get
            CheckDisposed()
            Return _columns
        End Get
    End Property

    ''' <summary>
    ''' Each call copies the columns into a new list and sorts it by name, leaving Columns in its
    ''' build order.
    ''' </summary>
    Public ReadOnly Property ColumnsSorted As List(Of Column)
        Get
            CheckDisposed()
            Dim sortedColumns As New List(Of Column)(_columns)
            sortedColumns.Sort(New ColumnWrapperNameComparer())
            Return sortedColumns
        End Get
    End Property

    Public ReadOnly Property Rows As RowCollection
        Get
            CheckDisposed()
            Return _rows
        End Get
    End Property

    ''' <summary>
    ''' Passes the value to the column collection, which holds the override for the group name
    ''' column.
    ''' </summary>
    Public Property GroupNameColumnNameOverride As String
        Get
            Return _columns.GroupNameColumnNameOverride
        End Get
        Set(value As String)
            _columns.GroupNameColumnNameOverride = value
        End Set
    End Property

    Public Property GroupCountColumnNameOverride As String
        Get
            Return _columns.GroupCountColumnNameOverride
        End Get
        Set(value As String)
            _columns.GroupCountColumnNameOverride = value
        End Set
    End Property


    ''' <summary>
    ''' Raised at most once per validation batch, carrying every cell and row change found in it.
    ''' </summary>
    Public Event WrapperChanged(sender As Table, e As TableWrapperChangeEventArgs)
    ''' <summary>
    ''' RowsAdded and RowsRemoved come only from TryAddRows and TryRemoveRows; row changes caused by
    ''' the model arrive through WrapperChanged.
    ''' </summary>
    Public Event RowsAdded(sender As Table, e As TableWrapperRowsAddedEventArgs)
    Public Event RowsRemoved(sender As Table, e As TableWrapperRowsRemovedEventArgs)

    ''' <summary>
    ''' Turns each event in the batch into wrapper changes. Cell value events apply only when the
    ''' rows are table rows, while group name, classification and property events apply only when
    ''' they are not. Row-count and filtered-in status events are checked in every mode.
    ''' </summary>
    Private Sub _validationEngine_ModelViewChanged(sender As ModelViewValidationEngine, e As ModelViewChangeEventArgs) Handles _validationEngine.ModelViewChanged
        Dim changeList As New TableWrapperChangeEventArgs
        Dim withoutTable As RowViewGroupFilteredInStatusChangedEventArgs
        Dim groupRowsChanged As RowViewGroupRowsChangedEventArgs
        Dim propertyChanged As RowViewGroupPropertyValueChangeEventArgs
        Dim updatedRow As Row = Nothing
        Dim updatedColumn As Column = Nothing
        Dim oldStatus As CellStatus
        Dim oldValue As CellValueBase
        Dim newStatus As CellStatus
        Dim newValue As CellValueBase = Nothing
        Dim itemEvent As CellWrapperChangeEventArgs
        Dim addedRowsEvent As TableWrapperRowsAddedEventArgs = Nothing
        Dim removedRowsEvent As TableWrapperRowsRemovedEventArgs = Nothing

        For Each itemBase As EventArgs In e.ModelViewChangeEvents

            If TypeOf itemBase Is DataModelView.CellValueChangeEventArgs AndAlso HasTableRows Then
                Dim cellValueChanged As DataModelView.CellValueChangeEventArgs = CType(itemBase, DataModelView.CellValueChangeEventArgs)

                ' The change is kept only when both the row and the column are wrapped, so edits
                ' to hidden columns or rows outside the wrapper are dropped.
                If Rows.TryGetValue(cellValueChanged.RowKey.Value, updatedRow) AndAlso
                    Columns.TryGetValue(cellValueChanged.ColumnKey, updatedColumn) Then
                    itemEvent = New CellWrapperChangeEventArgs(updatedRow, updatedColumn, cellValueChanged.OldStatus,
                            cellValueChanged.OldValue, cellValueChanged.NewStatus, cellValueChanged.NewValue)
                    changeList.AddChangeEvent(itemEvent)
                End If

            ElseIf TypeOf itemBase Is RowViewGroupNameChangedEventArgs AndAlso Not Me.HasTableRows Then
                Dim renamed As RowViewGroupNameChangedEventArgs = DirectCast(itemBase, RowViewGroupNameChangedEventArgs)

                If Me.Rows.TryGetValue(renamed.Group.Key.Value, updatedRow) AndAlso
                Me.Columns.TryGetValue(Column.GetKeyForSpecialColumn(ColumnWrapperSpecialColumn.GroupName), updatedColumn) Then

                    ' Group names are reported with Source status on both sides, as the old name
                    ' and the group's current name.
                    itemEvent = New CellWrapperChangeEventArgs(updatedRow, updatedColumn, CellStatus.Source, New StringValue(renamed.OldName), CellStatus.Source, New StringValue(renamed.Group.Name))
                    changeList.AddChangeEvent(itemEvent)

                End If

            ElseIf TypeOf itemBase Is RowViewGroupClassificationChangedEventArgs AndAlso Not Me.HasTableRows Then
                Dim classChanged As RowViewGroupClassificationChangedEventArgs = DirectCast(itemBase, RowViewGroupClassificationChangedEventArgs)

                If Me.Rows.TryGetValue(classChanged.Group.Key.Value, updatedRow) AndAlso
                    Me.Columns.TryGetValue(Column.GetKeyForSpecialColumn(ColumnWrapperSpecialColumn.GroupCategory), updatedColumn) Then
                    ' A missing classification on either side is reported as Null status with an
                    ' empty string value.
                    If classChanged.OldClassification Is Nothing Then

                        oldStatus = CellStatus.Null
                        oldValue = New StringValue(String.Empty)
                    Else
                        oldStatus = CellStatus.Source
                        oldValue = New StringValue(classChanged.OldClassification.Name)
                    End If

                    If classChanged.Group.HasClassification Then
                        newStatus = CellStatus.Source
                        newValue = New StringValue(classChanged.Group.Classification.Name)
                    Else
                        newStatus = CellStatus.Null
                        newValue = New StringValue(String.Empty)
                    End If

                    itemEvent = New CellWrapperChangeEventArgs(updatedRow, updatedColumn, oldStatus, oldValue, newStatus, newValue)
                    changeList.AddChangeEvent(itemEvent)

                End If

            ElseIf TypeOf itemBase Is RowViewGroupRowsChangedEventArgs Then
                groupRowsChanged = DirectCast(itemBase, RowViewGroupRowsChangedEventArgs)
                If Not groupRowsChanged.Group.IsDisposed Then

                    If Me.Rows.TryGetValue(groupRowsChanged.Group.Key.Value, updatedRow) AndAlso
                        Me.Columns.TryGetValue(Column.GetKeyForSpecialColumn(ColumnWrapperSpecialColumn.GroupRowCount), updatedColumn) Then

                        ' The old value is always IntegerValue 0 and the new one is the current
                        ' filtered-in row count, so a group that now has 7 rows is reported as 0
                        ' to 7.
                        itemEvent = New CellWrapperChangeEventArgs(updatedRow, updatedColumn, CellStatus.Source, New IntegerValue(0), CellStatus.Source, New IntegerValue(groupRowsChanged.Group.FilteredInRows.Count))
                        changeList.AddChangeEvent(itemEvent)
                    End If

                    ' When the changed group is this wrapper's own group, the wrapped rows are
                    ' synced with it, and removals are queued before additions.
                    If Me.HasGroup Then
                        If Me.Group.Key = groupRowsChanged.Group.Key Then
                            ' Reset first because UpdateRowsFromGroup sets its ByRef outputs only
                            ' when rows actually change.
                            addedRowsEvent = Nothing
                            removedRowsEvent = Nothing
                            UpdateRowsFromGroup(addedRowsEvent, removedRowsEvent)

                            If removedRowsEvent IsNot Nothing Then
                                changeList.AddChangeEvent(removedRowsEvent)
                            End If

                            If addedRowsEvent IsNot Nothing Then
                                changeList.AddChangeEvent(addedRowsEvent)
                            End If
                        End If
                    End If

                End If

            ElseIf TypeOf itemBase Is RowViewGroupPropertyValueChangeEventArgs AndAlso Not Me.HasTableRows Then
                propertyChanged = DirectCast(itemBase, RowViewGroupPropertyValueChangeEventArgs)

                If Me.Rows.TryGetValue(propertyChanged.Group.Key.Value, updatedRow) AndAlso
                    Me.Columns.TryGetValue(Column.GetKeyForGroupProperty(propertyChanged.Property.Definition), updatedColumn) Then
                    ' An old value of Nothing means the property had no value and is reported as
                    ' Null. In both branches the new side is Source with the resolved value, or
                    ' Null with Nothing when there is no resolved value.
                    If propertyChanged.OldValue IsNot Nothing Then
                        oldStatus = CellStatus.Source
                        oldValue = propertyChanged.OldValue

                        If propertyChanged.Property.HasResolvedValue Then
                            newStatus = CellStatus.Source
                            newValue = propertyChanged.Property.ResolvedValue
                        Else
                            newStatus = CellStatus.Null
                            newValue = Nothing
                        End If

                        itemEvent = New CellWrapperChangeEventArgs(updatedRow, updatedColumn, oldStatus, oldValue,
                                                                   newStatus, newValue)
                        changeList.AddChangeEvent(itemEvent)
                    Else
                        oldStatus = CellStatus.Null
                        oldValue = Nothing

                        If propertyChanged.Property.HasResolvedValue Then
                            newStatus = CellStatus.Source
                            newValue = propertyChanged.Property.ResolvedValue
                        Else
                            newStatus = CellStatus.Null
                            newValue = Nothing
                        End If

                        itemEvent = New CellWrapperChangeEventArgs(updatedRow, updatedColumn, oldStatus, oldValue,
                                                                   newStatus, newValue)
                        changeList.AddChangeEvent(itemEvent)

                    End If

                End If

            ElseIf TypeOf itemBase Is RowViewGroupFilteredInStatusChangedEventArgs Then
                ' Only category mode reacts. A group whose classification is neither the category
                ' nor a descendant of it is skipped, and so is a group with no classification. A
                ' group that becomes filtered in gets a new Row, and one filtered out loses its
                ' Row.
                withoutTable = DirectCast(itemBase, RowViewGroupFilteredInStatusChangedEventArgs)

                If HasGroupCategory Then

                    If withoutTable.HasClassification Then
                        If withoutTable.Classification <> GroupCategory Then
                            If Not withoutTable.Classification.IsDescendantOf(GroupCategory) Then
                                Continue For
                            End If
                        End If

                        If withoutTable.IsFilteredIn Then
                            updatedRow = New Row(withoutTable.Group)
                            Me.Rows.Add(updatedRow)
                            ' Rows added or removed here are reported through WrapperChanged, not
                            ' through RowsAdded or RowsRemoved.
                            changeList.AddChangeEvent(New TableWrapperRowsAddedEventArgs(New List(Of Row) From {updatedRow}))

                        Else
                            If Me.Rows.TryGetValue(withoutTable.Key.Value, updatedRow) Then
                                Me.Rows.Remove(updatedRow)
                                changeList.AddChangeEvent(New TableWrapperRowsRemovedEventArgs(New List(Of Row) From {updatedRow}))

                            End If

                        End If

                    End If
                End If

            End If

        Next

        ' An empty batch, or one whose events all missed this wrapper, raises nothing.
        If changeList.TableWrapperChanges.Count > 0 Then
            RaiseEvent WrapperChanged(Me, changeList)

        End If

    End Sub

    ''' <summary>
    ''' Keeps the current model view, unlike Reload. A disposed table or group is replaced by
    ''' indexing InScopeTables or InScopeGroups with its key, and then the row collection is
    ''' rebuilt.
    ''' </summary>
    Public Sub Refresh()
        Dim foundRow As RowView = Nothing
        Dim foundGroup As RowViewGroup = Nothing

        If HasTable Then
            If _table.IsDisposed Then
                _table = Me.ModelView.InScopeTables(_table.Key)
            End If

        ElseIf HasGroup Then
            If _group.IsDisposed Then
                _group = Me.ModelView.InScopeGroups(_group.Key)
            End If

        End If

        ' The new collection is created with the same HasTableRows flag as the old one.
        Dim newRows As New RowCollection(HasTableRows)
        For Each rowWrapper As Row In _rows

            ' Live wrappers are kept as they are. A disposed table row is looked up by reference
            ' among the filtered-in rows, and a disposed group row by key among the filtered-in
            ' groups; rows that are found get new wrappers.
            If rowWrapper.IsSourceDisposed Then
                If rowWrapper.HasTableRow Then
                    If Not _modelView.TryGetFilteredInRow(rowWrapper.TableRow.Reference, foundRow) Then
                        '此一 row 列已無法取得，故不加入
                        Continue For
                    Else
                        newRows.Add(New Row(foundRow))
                    End If

                ElseIf rowWrapper.HasTableRowGroup Then
                    If Not _modelView.FilteredInGroups.TryGetGroup(rowWrapper.TableRowGroup.Key, foundGroup) Then
                        Continue For
                    Else
                        newRows.Add(New Row(foundGroup))
                    End If

                End If
                ' A disposed wrapper is never kept; one that has neither a table row nor a group
                ' is dropped.
                Continue For

            End If

            newRows.Add(rowWrapper)
        Next

        ' The old collection is replaced, and its wrappers are not disposed here.
        _rows = newRows

    End Sub

    ''' <summary>
    ''' Makes the wrapped rows match the group's filtered-in rows, removing first and then adding.
    ''' The ByRef arguments are assigned only when something changed, so callers have to clear them
    ''' beforehand.
    ''' </summary>
    Private Sub UpdateRowsFromGroup(ByRef added As TableWrapperRowsAddedEventArgs, ByRef removed As TableWrapperRowsRemovedEventArgs)

        If HasGroup Then

            Dim items As RowViewReadOnlyCollection = Group.FilteredInRows

            Dim rowsToRemove As New List(Of Row)
            For Each rowWrapper As Row In Rows
                ' Matching goes by the wrapped TableRow. With group rows a, b, c and wrapped rows
                ' a, d, row d is removed here and b and c are added below.
                If Not items.Contains(rowWrapper.TableRow) Then
                    rowsToRemove.Add(rowWrapper)
                End If
            Next

            If rowsToRemove.Count > 0 Then
                For Each removedRow As Row In rowsToRemove
                    _rows.Remove(removedRow)
                Next
                removed = New TableWrapperRowsRemovedEventArgs(rowsToRemove)
            End If

            Dim rowsToAdd As New List(Of Row)
            For Each rowItem As RowView In items
                Dim newRow As New Row(rowItem)
                ' A new Row wrapper is built for each group row and passed to Contains; only those
                ' reported absent are added.
                If Not Rows.Contains(newRow) Then
                    rowsToAdd.Add(newRow)
                End If
            Next

            If rowsToAdd.Count > 0 Then
                For Each addedRow As Row In rowsToAdd
                    Rows.Add(addedRow)
                Next
                added = New TableWrapperRowsAddedEventArgs(rowsToAdd)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds only rows not already present and returns False, with no event, when none are new or
    ''' the input is empty.
    ''' </summary>
    Public Function TryAddRows(items As IEnumerable(Of Row)) As Boolean

        Dim added As New List(Of Row)
        For Each item As Row In items
            If Not _rows.Contains(item) Then
                added.Add(item)
            End If
        Next

        If added.Count = 0 Then
            Return False
        End If

        For Each item As Row In added
            Me.Rows.Add(item)
        Next

        ' When an ad hoc group is exposed it is rebuilt over the collection's table rows, and
        ' because _adhocTableRows is now set, HasGroup turns False afterwards.
        If HasGroup Then
            _adhocTableRows = Rows.TableRows
            _group = New RowViewGroup(My.Resources.AdHocContent, _adhocTableRows)
        End If

        RaiseEvent RowsAdded(Me, New TableWrapperRowsAddedEventArgs(added))

        Return True

    End Function

    ''' <summary>
    ''' Removes only rows that are present and returns False, with no event, when none are. Removed
    ''' rows are not disposed, and _group and _adhocTableRows are left unchanged.
    ''' </summary>
    Public Function TryRemoveRows(items As IEnumerable(Of Row)) As Boolean
        Dim removed As New List(Of Row)
        For Each item As Row In items
            If _rows.Contains(item) Then
                removed.Add(item)
            End If
        Next

        If removed.Count = 0 Then
            Return False
        End If

        For Each item As Row In removed
            _rows.Remove(item)
        Next

        RaiseEvent RowsRemoved(Me, New TableWrapperRowsRemovedEventArgs(removed))

        Return True
    End Function


#Region " IDisposable Support "
    ''' <summary>
    ''' Hidden from the editor's member lists; any exception while building the text is returned as
    ''' its message, so the debugger display never throws.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property DebuggerDisplayValue As String
        Get
            Try
                Dim displayValue = String.Empty
                If Not Me.IsDisposed Then
                    If Me.HasTable Then
                        displayValue = "Table Wrapper - Table"
                    ElseIf Me.HasGroupCollection Then
                        displayValue = "Table Wrapper - Group Collection"
                    End If
                    If Me.HasName Then
                        displayValue = displayValue + "Table Wrapper - Name: " + Me.Name
                    End If
                Else
                    displayValue = "Table Wrapper"
                End If
                Return displayValue
            Catch ex As Exception
                Return ex.Message
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Readable after Dispose, so callers can check it before touching members that call
    ''' CheckDisposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposed
        End Get
    End Property
    ''' <summary>
    ''' Throws an ObjectDisposedException naming the runtime type, so a derived type reports its own
    ''' name.
    ''' </summary>
    Protected Sub CheckDisposed()
        If IsDisposed = True Then
            Throw New ObjectDisposedException(Me.GetType.FullName)
        End If
    End Sub

    Private _disposed As Boolean
    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose

        ' Calling this a second time does nothing. The first call drops references, disposes every
        ' owned Column and Row, and sets the flag last.
        If (Not Me._disposed) Then

            Me._modelView = Nothing
            ' Setting the WithEvents field to Nothing detaches the handler, so no WrapperChanged
            ' is raised after disposal.
            _validationEngine = Nothing

            _table = Nothing

            _groupCollection = Nothing
            _group = Nothing
            _columnFilterHide = Nothing
            _adhocTableRows = Nothing

            _groupCategoryClassification = Nothing

            ' Columns and rows belong to this wrapper, so each one is disposed before the
            ' collection is released.
            If _columns IsNot Nothing Then
                For Each col As Column In _columns
                    col.Dispose()
                Next
                _columns = Nothing
            End If

            If _rows IsNot Nothing Then
                For Each rowWrapper As Row In _rows
                    rowWrapper.Dispose()
                Next
                _rows = Nothing
            End If

            _disposed = True
        End If

    End Sub


#End Region

End Class
End Namespace
