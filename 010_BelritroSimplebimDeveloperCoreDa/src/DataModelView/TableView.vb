Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModelView

    ''' <summary>
    ''' View of the table currently in scope in reference to cube model
    ''' </summary>
    <DebuggerDisplay("Name = {name}")>
    Public Class TableView
        Implements IWithOnOffAppearance3D
        Implements IWithOnOffAppearance2D
        Implements IComparable(Of TableView)

        '''<summary>
        ''' Model View of the current cube
        ''' </summary>
        Private _modelView As ModelView
        '''<summary>
        ''' Table in the model that this view is based on
        ''' </summary>
        Private _table As DataModel.Table
        ''' <summary>
        ''' One-time read value of the table's KeyValue in model.tables collection
        ''' </summary>
        Private ReadOnly _keyValue As Integer
        '''<summary>
        ''' All currently or previously in-scope ColumnView's
        ''' </summary>
        Private _inScopeColumns As TableViewInscopeColumnCollection
        '''<summary>
        ''' Column views filtered in
        ''' </summary>
        Private _filteredInColumns As TableViewFilteredInColumnCollection
        '''<summary>
        ''' Collection of classifications for user to classify columns
        ''' </summary>
        Private _columnClassifications As ColumnViewClassificationCollection
        ''' <summary>
        ''' All rows in scope
        ''' </summary>
        Private _inScopeRows As TableViewInScopeRowCollection
        '''<summary>
        ''' Rows filtered in
        ''' </summary>
        Private ReadOnly _filteredInRows As TableViewFilteredInRowCollection
        '''<summary>
        ''' Collection of RowClassifications used to filter and classify rows
        '''</summary>
        Private _rowClassifications As RowViewClassificationCollection
        '''<summary>
        ''' Holds a 3D override if not nothing
        ''' </summary>
        Private _appearance3DOverride As Appearance3D
        '''<value>
        ''' Turns 3D appearance on or off
        ''' </value>
        Private _appearance3DEnabled As Boolean
        '''<summary>
        ''' Holds a 2D override if not nothing
        ''' </summary>
        Private _appearance2DOverride As Appearance2D
        '''<value>
        ''' Turns 2D appearance on or off
        ''' </value>
        Private _appearance2DEnabled As Boolean
        ''' <summary>
        ''' Nothing means DefaultIdentity falls back to the table's source identity.
        ''' </summary>
        Private _defaultIdentity As IdentityBase
        ''' <summary>
        ''' Nothing means DefaultColumn is computed from the filtered-in columns.
        ''' </summary>
        Private _defaultColumn As ColumnView
        ''' <summary>
        ''' This holds only Nothing or a column wrapping a StringColumn, as the NameColumn setter
        ''' enforces.
        ''' </summary>
        Private _nameColumn As ColumnView
        Private _isDisposed As Boolean

        Public Sub New(parent As ModelView, modelTable As DataModel.Table)

            ' parameters
            _modelView = parent

            ' model table
            _table = modelTable

            ' keys
            _keyValue = _table.KeyValue

            ' 3D appearance is on by default
            _appearance3DEnabled = True

            ' columns
            _inScopeColumns = New TableViewInscopeColumnCollection(Me,
                _table.Columns.Count)
            _filteredInColumns = New TableViewFilteredInColumnCollection(Me)

            ' rows
            _inScopeRows = New TableViewInScopeRowCollection(Me,
                _table.Rows.Count)
            _filteredInRows = New TableViewFilteredInRowCollection(Me)
            _rowClassifications = New RowViewClassificationCollection(Me)
            _columnClassifications = New ColumnViewClassificationCollection(Me)

            ' add all model columns as column views
            BeforeCreateColumns()
            Dim modelColumn As DataModel.ColumnBase
            Dim view As ColumnView
            For Each modelColumn In _table.Columns

                view = GetNewColumn(modelColumn)

                If (view IsNot Nothing) Then

                    _inScopeColumns.Add(view)

                End If

            Next
            AfterCreateColumns(_inScopeColumns)

            BeforeCreateRows()
            Dim modelRow As DataModel.Row

            ' add all model rows as row views
            Dim rowItem As RowView
            ' Rows are added only to this view's collection here, while AddRowView also registers
            ' each row with the model view.
            For Each modelRow In _table.Rows

                rowItem = GetNewRow(modelRow)

                If (rowItem IsNot Nothing) Then

                    ' add row view
                    _inScopeRows.Add(rowItem)

                End If

            Next

            ' trim excess
            _inScopeRows.TrimExcess()

            AfterCreateRows(_inScopeRows)

        End Sub

        ''' <summary>
        ''' Writes the table key, default identity, default column and column identities
        ''' </summary>
        Friend Sub WriteTableView(writer As StreamSectionWriter)

            ' Layout of this section, which a reader must consume in the same order: table key,
            ' default identity key or -1, default column key or -1, column count, then one pair
            ' per in-scope column of column key and default identity key or -1. For example, no
            ' default identity, default column 7 and two columns (3 with identity 5, 7 without)
            ' gives key, -1, 7, 2, 3, 5, 7, -1.
            writer.WriteInt32(KeyValue)

            ' default identity
            If (_defaultIdentity IsNot Nothing) Then
                ' This uses the raw field, not DefaultIdentity, so the fallback to the table's
                ' source identity is written as -1 and not as a key.
                writer.WriteInt32(_defaultIdentity.Key.Value)
            Else
                writer.WriteInt32(-1)
            End If

            ' default column
            If (_defaultColumn IsNot Nothing) Then
                ' This uses the raw field, not DefaultColumn, so a computed default column is
                ' written as -1 and only a column set explicitly is stored.
                writer.WriteInt32(_defaultColumn.Key.Value)
            Else
                writer.WriteInt32(-1)
            End If

            ' columns and their default identities
            writer.WriteInt32(_inScopeColumns.Count)
            ' The count is of all in-scope columns, whether or not ColumnFilter passes them, so
            ' the reader gets exactly that many key pairs.
            For Each view As ColumnView In _inScopeColumns

                writer.WriteInt32(view.Key.Value)

                If (view.IsDefaultIdentitySet) Then
                    writer.WriteInt32(view.DefaultIdentity.Key.Value)
                Else
                    writer.WriteInt32(-1)
                End If

            Next

        End Sub

        Friend Sub WriteColumnClassifications(writer As StreamSectionWriter)

            ' Each section is prefixed with the table key so the classifications can be matched to
            ' their table on reading.
            writer.WriteInt32(KeyValue)
            _columnClassifications.ToStream(writer)
        End Sub

        Friend Sub WriteRowClassifications(writer As StreamSectionWriter)

            writer.WriteInt32(KeyValue)
            _rowClassifications.ToStream(writer)
        End Sub

        Friend Sub ResetClassifications()

            ' New collections replace the old ones, which are not cleared, so any holder of an old
            ' reference keeps its contents.
            _rowClassifications = New RowViewClassificationCollection(Me)
            _columnClassifications = New ColumnViewClassificationCollection(Me)
        End Sub

        '''<value>
        ''' Indexable Identity for dictionary indexing
        ''' </value>
        Public ReadOnly Property Key As TableKey
            Get

                ' After Dispose _table is Nothing, so the key is rebuilt from the value cached in
                ' the constructor. Key, KeyValue, Equals, GetHashCode and CompareTo keep working
                ' on a disposed view.
                If (Not IsDisposed) Then

                    Return _table.Key
                End If

                Return New TableKey(_keyValue)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                CheckDisposed()

                ' The name comes from DefaultIdentity, so it is the source identity's name until a
                ' default identity is set.
                Return DefaultIdentity.Name
            End Get
        End Property

        Public ReadOnly Property ModelView As ModelView
            Get
                CheckDisposed()
                Return _modelView
            End Get
        End Property

        Public ReadOnly Property ModelTable As DataModel.Table
            Get
                CheckDisposed()
                Return _table
            End Get
        End Property

        Public ReadOnly Property Model As DataModel.Model
            Get
                CheckDisposed()

                Return _modelView.Model
            End Get
        End Property

        Public ReadOnly Property Cube As Cube
            Get
                CheckDisposed()

                Return _modelView.Model.Cube
            End Get
        End Property

        '''<value>
        ''' Are rows or columns filtered out of the table
        ''' </value>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                CheckDisposed()

                ' is table empty?
                If (_table.IsEmpty) Then
                    Return True
                End If

                ' no rows filtered in
                If (FilteredInRows.Count = 0) Then
                    Return True
                End If

                ' does any filtered in column have values?
                For Each column As ColumnView In FilteredInColumns
                    If (Not column.IsEmpty) Then
                        Return False
                    End If
                Next

                Return True
            End Get
        End Property

        '''<value>
        ''' Is this table filtered in or out
        ''' </value>
        Public ReadOnly Property IsFilteredIn As Boolean
            Get
                CheckDisposed()

                ' is the table filtered in
                Return _modelView.FilteredInTables.Contains(KeyValue)
            End Get
        End Property

        '''<value>
        ''' KeyValue for indexing in dictionary objects
        ''' </value>
        Public ReadOnly Property KeyValue As Integer
            Get

                Return _keyValue
            End Get
        End Property

        ''' <summary>
        ''' Only the table reference changes. _keyValue stays as read in the constructor, so
        ''' equality, hashing and Key after disposal still use the original value.
        ''' </summary>
        Friend Sub SetModelTable(modelTable As DataModel.Table)

            _table = modelTable
        End Sub

        ''' <summary>
        ''' Removes the row view with the given key value from the views, indexes and classifications
        ''' </summary>
        Friend Function RemoveRowView(rowKeyValue As Integer) As Boolean

            Dim rowItem As RowView
            Dim reference As ReferenceValue
            Dim isRowFilteredIn As Boolean
            Dim returnValue As Boolean

            rowItem = InScopeRows.Item(rowKeyValue)
            If (rowItem IsNot Nothing) Then

                ' remove the row from the model view
                _modelView.RemoveInScopeRow(rowItem)
                _modelView.RemoveFilteredInRow(rowItem)

                ' remove the row from the row classifications
                _rowClassifications.RemoveRowAllClassifications(rowItem)

                ' remove the row from the column indexes
                For Each view As ColumnView In InScopeColumns

                    ' Only columns that already have an index are touched.
                    If (view.HasIndex) Then

                        view.GetIndex(False).RemoveRow(rowItem)

                    End If
                Next

                ' The filter result and the reference are taken while the row is still in scope
                ' and before Dispose. The model row is already gone from its table (this runs from
                ' Model.OnRowRemoved), so the reference is made from the keys.
                isRowFilteredIn = RowFilter(rowItem)

                _inScopeRows.Remove(rowItem)

                ' remove the relationship of the row's reference value
                reference = New ReferenceValue(_table.KeyValue, rowKeyValue)
                rowItem.Dispose()
                _modelView.OnRowViewRemoved(reference, isRowFilteredIn)

                returnValue = True
            Else
                ' An unknown row key changes nothing and reports False.
                returnValue = False
            End If

            Return returnValue

        End Function

        '''<value>
        ''' Does the table have user visible columns
        ''' </value>
        Public ReadOnly Property HasColumns As Boolean
            Get

                ' With the base ColumnFilter, which passes everything, this is True whenever any
                ' in-scope column exists.
                For Each column As ColumnView In _inScopeColumns

                    ' if the column can be added
                    If (IsColumnFilteredIn(column)) Then

                        Return True

                    End If

                Next

                Return False
            End Get
        End Property

        '''<value>
        ''' In scope columns filtered-In by table rules or user
        ''' </value>
        Public ReadOnly Property FilteredInColumns As TableViewFilteredInColumnCollection

            Get

                Return _filteredInColumns
            End Get

        End Property

        '''<value>
        ''' In scope columns associated with the table
        ''' </value>
        Public ReadOnly Property InScopeColumns As TableViewInscopeColumnCollection

            Get

                Return _inScopeColumns
            End Get

        End Property

        '''<value>
        ''' Cast Columns collection of model table for internal use
        ''' </value>
        Public ReadOnly Property ModelTableColumns As DataModel.TableColumnCollection

            Get
                Return ModelTable.Columns
            End Get

        End Property

        '''<value>
        ''' Column to use as namecolumn if no name has been set
        ''' </value>
        Public Property DefaultColumn As ColumnView

            Get

                ' An explicit default column is used only while ColumnFilter still passes it.
                ' Otherwise a fresh default is computed on every read and never stored.
                If (_defaultColumn IsNot Nothing) Then

                    If (ColumnFilter(_defaultColumn)) Then

                        Return _defaultColumn

                    End If

                End If

                Return GetDefaultColumn()
            End Get

            Set(value As ColumnView)
                Dim previous As ColumnView = _defaultColumn

                ' Setting Nothing when none was set, or setting the same column again, returns
                ' without notifying the model view. Notification is sent only on a real change.
                If (previous Is Nothing) Then

                    ' nothing to change
                    If (value Is Nothing) Then
                        Return
                    End If

                ElseIf (value Is Nothing) Then

                    ' clear the custom default column
                    _defaultColumn = Nothing

                    ModelView.RaiseTableDefaultColumnChanged(previous, _defaultColumn)
                    Return

                ElseIf (value = previous) Then

                    Return
                End If

                ' A column from another table is rejected, and the current default column is left
                ' unchanged.
                If (value.TableKeyValue <> KeyValue) Then

                    Throw (New ArgumentException(
                        My.Resources.ExceptionColumnViewReferenceNotRelatedToTable, NameOf(value)))

                End If

                _defaultColumn = value

                ModelView.RaiseTableDefaultColumnChanged(previous, _defaultColumn)

            End Set

        End Property

        '''<value>
        ''' Column managed in ColumnViews that is the ItemName
        ''' </value>
        Public Property NameColumn As ColumnView

            Get

                ' if set and filtered in
                If (_nameColumn IsNot Nothing) Then

                    ' Resolution order: the explicit name column if it still passes ColumnFilter,
                    ' then DefaultColumn if it is a string column, then the first filtered-in
                    ' string column. The result is Nothing when no filtered-in string column
                    ' exists.
                    If (ColumnFilter(_nameColumn)) Then

                        Return _nameColumn

                    End If

                End If

                ' get default column
                Dim defaultView As ColumnView = DefaultColumn

                If (defaultView Is Nothing) Then

                    Return GetNameColumn()

                ElseIf (TypeOf defaultView.ModelColumn Is StringColumn) Then

                    Return defaultView

                Else

                    Return GetNameColumn()
                End If

            End Get

            Set(value As ColumnView)
                ' Nothing clears the name column. Any other value must belong to this table and
                ' wrap a StringColumn. Unlike DefaultColumn, no change notification is sent.
                If (value IsNot Nothing AndAlso value.TableKeyValue <> KeyValue) Then

                    Throw (New ArgumentException(
                        My.Resources.ExceptionColumnViewReferenceNotRelatedToTable, NameOf(value)))

                ElseIf (value Is Nothing OrElse TypeOf value.ModelColumn Is StringColumn) Then

                    _nameColumn = value

                Else
                    Throw (New ArgumentException(
                        My.Resources.ExceptionModelColumnReferenceMustBeStringColumnBecauseColumnTypeIsName,
                        NameOf(value)))
                End If

            End Set

        End Property

        ''' <summary>
        ''' First filtered in column that is not a reference column, otherwise the first filtered in column
        ''' </summary>
        Private Function GetDefaultColumn() As ColumnView

            ' This returns Nothing when no column is filtered in, and so does DefaultColumn.
            If (FilteredInColumns.Count = 0) Then

                Return Nothing
            End If

            ' Reference and ReferencedBy columns are skipped. For example, filtered-in columns
            ' [Reference, ReferencedBy, String] give the String column, while [Reference,
            ' ReferencedBy] give the Reference column through First below.
            For Each view As ColumnView In FilteredInColumns

                If (view.ModelColumn.ColumnType = ColumnType.Reference Or
                    view.ModelColumn.ColumnType = ColumnType.ReferencedBy) Then

                    Continue For
                End If

                ' return the column
                Return view

            Next

            Return FilteredInColumns.First

        End Function

        ''' <summary>
        ''' First filtered in string column
        ''' </summary>
        Private Function GetNameColumn() As ColumnView

            If (FilteredInColumns.Count = 0) Then

                Return Nothing
            End If

            For Each view As ColumnView In FilteredInColumns

                If (TypeOf view.ModelColumn Is StringColumn) Then

                    Return view
                End If
            Next

            Return Nothing
        End Function

        '''<value>
        ''' Documents users classification of selected columns
        ''' </value>
        Public ReadOnly Property ColumnClassifications As ColumnViewClassificationCollection
            Get
                CheckDisposed()

                Return _columnClassifications
            End Get
        End Property

        Public ReadOnly Property Identities As TableIdentityCollection

            Get
                CheckDisposed()
                Return _table.Identities
            End Get
        End Property

        '''<value>
        ''' Table classifications associated with the model table
        ''' </value>
        Public ReadOnly Property Classifications As TableClassificationCollection

            Get
                CheckDisposed()
                Return _table.Classifications
            End Get
        End Property

        '''<value>
        ''' Default Identity for the tableView
        ''' </value>
        Public ReadOnly Property DefaultIdentity As IdentityBase

            Get
                CheckDisposed()

                ' With no default identity set, the table's source identity is returned, so after
                ' ResetDefaultIdentity this reads the source identity and never Nothing.
                If (_defaultIdentity Is Nothing) Then

                    Return _table.SourceIdentity
                End If

                Return _defaultIdentity

            End Get

        End Property

        '''<value>
        ''' Set table item identity
        ''' </value>
        Public Function SetDefaultIdentity(item As IdentityBase) As Boolean

            CheckDisposed()

            ' Nothing counts as a reset and returns True. An identity not in this table's
            ' identities returns False and keeps the current default.
            If (item Is Nothing) Then

                ResetDefaultIdentity()

                Return True

            ElseIf (CType(_table.Identities, ItemIdentityCollection).Contains(item)) Then

                _defaultIdentity = item

            Else

                Return False

            End If

            Return True

        End Function

        '''<value>
        ''' Set table item identity with identity key
        ''' </value>
        Public Function SetDefaultIdentity(key As IdentityKey) As Boolean

            CheckDisposed()

            ' An unknown key returns False and leaves the current default in place.
            If (CType(_table.Identities, ItemIdentityCollection).Contains(key)) Then

                Return SetDefaultIdentity(CType(_table.Identities, ItemIdentityCollection) _
                    .Item(key.Value))

            Else

                Return False

            End If
        End Function

        Friend Function SetDefaultIdentityByKeyValue(identityKeyValue As Integer) As Boolean

            CheckDisposed()

            If (CType(_table.Identities, ItemIdentityCollection).Contains(identityKeyValue)) Then

                Return SetDefaultIdentity(CType(_table.Identities, ItemIdentityCollection) _
                    .Item(identityKeyValue))

            Else
                Return False
            End If

        End Function

        '''<value>
        ''' Removes the defaultIdentity for the tableView
        ''' </value>
        Public Sub ResetDefaultIdentity()

            CheckDisposed()
            _defaultIdentity = Nothing
        End Sub

        '''<value>
        ''' Internal factory method for column view classes
        ''' </value>
        Protected Overridable Function GetNewColumn(
            modelColumn As DataModel.ColumnBase) As ColumnView

            ' Overrides may return Nothing to leave a model column out. Every caller treats
            ' Nothing as "no view" and adds nothing.
            Return New ColumnView(Me, modelColumn)
        End Function

        '''<value>
        ''' Determines whether a column view can be created for the model column
        ''' </value>
        Friend Function CanCreateColumnView(modelColumn As DataModel.ColumnBase) As Boolean

            ' This builds a view only to see whether the factory returns one. The view is then
            ' dropped and not added.
            Return (GetNewColumn(modelColumn) IsNot Nothing)
        End Function

        '''<value>
        ''' Creates a column view for the model column and adds it to the in scope columns
        ''' </value>
        Friend Function AddColumnView(modelColumn As DataModel.ColumnBase) As ColumnView

            Dim newColumnView As ColumnView

            newColumnView = GetNewColumn(modelColumn)
            ' Unlike AddRowView, the model view is not told about the new column.
            If (newColumnView IsNot Nothing) Then

                _inScopeColumns.Add(newColumnView)
                Return newColumnView

            End If

            Return Nothing

        End Function

        ''' <value>
        ''' Determines whether column should added to inScopeColumnViews collection
        ''' </value>
        Protected Overridable Function ColumnFilter(item As ColumnView) As Boolean
            ' placeholder for a set of rules to determine if a column is allowed
            ' into the model.
            Return True
        End Function

        ''' <value>
        ''' Allows custom code to be run before columns collection is filled 
        ''' </value>
        Protected Overridable Sub BeforeCreateColumns()
        End Sub

        ''' <value>
        ''' Allows custom code to be run after the columns collection is filled 
        ''' </value>
        Protected Overridable Sub AfterCreateColumns(inScopeColumns As TableViewInscopeColumnCollection)
        End Sub

        ''' <value>
        ''' Replaces, adds or removes the column view of a model column
        ''' </value>
        Friend Function RefreshColumnView(modelColumn As DataModel.ColumnBase) As Boolean

            Dim oldColumnView As ColumnView
            Dim newColumnView As ColumnView
            Dim returnValue As Boolean

            oldColumnView = Nothing

            newColumnView = GetNewColumn(modelColumn)

            If (newColumnView IsNot Nothing) Then

                ' Replace branch: the old view leaves the collection before the new one is added
                ' under the same model column key.
                If (_inScopeColumns.Contains(modelColumn.KeyValue)) Then

                    ' replace the current column view
                    oldColumnView = _inScopeColumns.Item(modelColumn.KeyValue)
                    _inScopeColumns.Remove(oldColumnView.KeyValue)
                    _inScopeColumns.Add(newColumnView)
                    _inScopeColumns.Update(modelColumn.KeyValue, newColumnView)

                    ' keep the default and name columns on the current column view
                    If (_defaultColumn IsNot Nothing AndAlso _defaultColumn.Key = modelColumn.Key) Then
                        _defaultColumn = newColumnView
                    End If
                    If (_nameColumn IsNot Nothing AndAlso _nameColumn.Key = modelColumn.Key) Then
                        _nameColumn = If(TypeOf newColumnView.ModelColumn Is StringColumn, newColumnView, Nothing)
                    End If

                Else

                    ' add the new column view
                    _inScopeColumns.Add(newColumnView)

                End If

                returnValue = True

            ElseIf (_inScopeColumns.Contains(modelColumn.KeyValue)) Then

                ' remove the current column view
                oldColumnView = _inScopeColumns.Item(modelColumn.KeyValue)
                _inScopeColumns.Remove(oldColumnView.KeyValue)

                ' clear the default and name columns if they were removed
                If (_defaultColumn IsNot Nothing AndAlso _defaultColumn.Key = modelColumn.Key) Then
                    _defaultColumn = Nothing
                End If
                If (_nameColumn IsNot Nothing AndAlso _nameColumn.Key = modelColumn.Key) Then
                    _nameColumn = Nothing
                End If

                returnValue = True

            Else

                ' False means the factory produced no view and none existed, so nothing changed.
                returnValue = False

            End If

            ' clean up the replaced or removed column view
            If (oldColumnView IsNot Nothing) Then
                oldColumnView.Dispose()
            End If

            Return returnValue
        End Function

        Friend Function IsColumnFilteredIn(item As ColumnView) As Boolean
            Return ColumnFilter(item)
        End Function

        '''<value>
        ''' Does the table have user visible rows
        ''' </value>
        Public ReadOnly Property HasRows As Boolean
            Get

                ' This asks each row for IsFilteredIn, not RowFilter.
                For Each row As RowView In _inScopeRows
                    ' if row is filtered in
                    If (row.IsFilteredIn) Then

                        Return True

                    End If

                Next

                Return False
            End Get
        End Property

        '''<value>
        ''' Rows filtered in
        ''' </value>
        Public ReadOnly Property FilteredInRows As TableViewFilteredInRowCollection
            Get

                Return _filteredInRows
            End Get
        End Property

        '''<value>
        ''' Rows currently in scope
        ''' </value>
        Public ReadOnly Property InScopeRows As TableViewInScopeRowCollection
            Get
                Return _inScopeRows
            End Get
        End Property

        '''<value>
        ''' Back reference to model for internal use only
        ''' </value>
        Public ReadOnly Property ModelTableRows As DataModel.TableRowCollection
            Get

                Return ModelTable.Rows
            End Get

        End Property

        Friend Function IsRowFilteredIn(item As RowView) As Boolean

            Return RowFilter(item)
        End Function

        '''<value>
        ''' User classification of rows
        ''' </value>
        Public ReadOnly Property RowClassifications As RowViewClassificationCollection

            Get
                CheckDisposed()

                Return _rowClassifications
            End Get

        End Property

        '''<value>
        ''' Internal factory method for row view classes
        ''' </value>
        Protected Overridable Function GetNewRow(modelRow As DataModel.Row) As RowView

            ' Overrides may return Nothing to leave a row out. The constructor and AddRowView then
            ' skip it.
            Return New RowView(Me, modelRow)
        End Function

        '''<value>
        ''' Creates a row view for a model row and adds it to the in scope rows
        ''' </value>
        Friend Function AddRowView(modelRow As DataModel.Row) As RowView

            Dim newRowView As RowView

            ' create new rowView for the model row
            newRowView = GetNewRow(modelRow)
            ' The row goes into this table's collection first and then into the model view's
            ' in-scope rows. Nothing from the factory changes neither and returns Nothing.
            If (newRowView IsNot Nothing) Then

                ' add new rowView to the rowView collection 
                _inScopeRows.Add(newRowView)
                ' add new rowView to in scope rows of the modelView
                _modelView.AddInScopeRow(newRowView)
                ' listeners of the model view are told about the new row view
                _modelView.OnRowViewAdded(newRowView)
                Return newRowView
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' Returns True/False depending on whether the row is allowed to be added.
        ''' </summary>
        ''' <param name="item"> row which will be checked to determine whether it should be inScopeRowViews
        ''' </param>
        Protected Overridable Function RowFilter(item As RowView) As Boolean

            ' placeholder for a set of rules to determine if a row is allowed
            ' into the model.
            Return True
        End Function

        ''' <value>
        ''' Allows custom code to be run before rows collection is filled
        ''' </value>
        Protected Overridable Sub BeforeCreateRows()
        End Sub

        ''' <value>
        ''' Allows custom code to be run after rows collection is filled
        ''' </value>
        Protected Overridable Sub AfterCreateRows(inScopeRows As TableViewInScopeRowCollection)
        End Sub

        '''<value>
        ''' Turns 3D appearance on or off
        ''' </value>
        Public Property Appearance3DEnabled As Boolean Implements IWithOnOffAppearance3D.Appearance3DEnabled

            Get

                Return _appearance3DEnabled
            End Get

            Set(value As Boolean)
                _appearance3DEnabled = value
            End Set

        End Property

        '''<value>
        ''' Determines whether parent of this type has override
        ''' </value>
        Public ReadOnly Property HasAppearance3DParent As Boolean Implements IWithAppearance3D.HasAppearance3DParent

            Get
                ' A table view always has a parent: the model table when it has its own override,
                ' otherwise the model view.
                Return True
            End Get
        End Property

        '''<value>
        ''' Returns Model Table if it has an override, otherwise ModelView
        ''' </value>
        Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent

            Get

                If (ModelTable.HasAppearance3DOverride) Then
                    ' parent uses the override
                    Return ModelTable
                Else
                    Return ModelView
                End If

            End Get

        End Property

        '''<value>
        ''' Is there a 3D override
        ''' </value>
        Public ReadOnly Property HasAppearance3DOverride As Boolean Implements IWithAppearance3D.HasAppearance3DOverride

            Get

                Return _appearance3DOverride IsNot Nothing
            End Get

        End Property

        '''<value>
        ''' 3D override or nothing
        ''' </value>
        Public ReadOnly Property Appearance3DOverride As Appearance3D Implements IWithAppearance3D.Appearance3DOverride

            Get
                Return _appearance3DOverride
            End Get

        End Property

        Public Sub SetAppearance3DOverride(key As String) Implements IWithAppearance3D.SetAppearance3DOverride

            If (String.IsNullOrEmpty(key)) Then

                ' The checks run before anything changes, so a bad key throws and leaves the
                ' existing override in place.
                Throw (New ArgumentException(
                    My.Resources.ExceptionAppearance3DKeyCannotBeNullOrEmpty, NameOf(key)))

            ElseIf (Not ModelView.Model.Cube.Appearances3D.ContainsKey(key)) Then

                Throw (New ArgumentException(
                    String.Concat(My.Resources.ExceptionAppearance3D, key,
                        My.Resources.ExceptionFoundNoneInCube), NameOf(key)))

            Else

                ' get reference to appearance
                RemoveAppearance3DOverride()

                ' The override is the cube's own Appearance3D instance, looked up by key.
                _appearance3DOverride = ModelView.Model.Cube.Appearances3D(key)
            End If

        End Sub

        Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride

            If (_appearance3DOverride IsNot Nothing) Then
                _appearance3DOverride = Nothing
            End If

        End Sub

        '''<value>
        ''' Resolves the color from this view, the ModelView or the Model Table
        ''' </value>
        Public Function TryGetAppearance3DColor(ByRef color As Color) As Boolean _
            Implements IWithAppearance3D.TryGetAppearance3DColor

            Dim colorResolved As Boolean

            ' try getting color of self
            If (TryGetOwnAppearance3DColor(color, colorResolved)) Then

                Return True

            ElseIf (colorResolved) Then

                ' no color from self, is there one from the model view?
                If (Not ModelView.TryGetOwnAppearance3DColor(color)) Then

                    ' no color from model view, use own model table
                    Return ModelTable.TryGetAppearance3DColor(color)

                End If

                Return True

            Else

                Return False

            End If

        End Function

        Friend Function TryGetOwnAppearance3DColor(ByRef color As Color, ByRef resolved As Boolean) As Boolean

            If (Appearance3DEnabled) Then

                ' parents should be checked if this instance has no color
                resolved = True

                If (Not HasAppearance3DOverride) Then

                    Return False

                End If

                If (Appearance3DOverride.DefinesColor) Then

                    ' return override color
                    color = Appearance3DOverride.Color
                    Return True

                Else

                    Return False

                End If

            Else

                ' appearance not enabled
                resolved = False
                Return False

            End If

        End Function

        '''<value>
        ''' Resolves the transparency from this view, the ModelView or the Model Table
        ''' </value>
        Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean _
            Implements IWithAppearance3D.TryGetAppearance3DTransparency

            Dim transparencyResolved As Boolean

            ' try getting transparency of self
            If (TryGetOwnAppearance3DTransparency(transparency, transparencyResolved)) Then

                Return True

            ElseIf (transparencyResolved) Then

                If (Not ModelView.TryGetOwnAppearance3DTransparency(transparency)) Then

                    ' no transparency from model view, use own model table
                    Return ModelTable.TryGetAppearance3DTransparency(transparency)
                End If

                Return True

            Else

                Return False

            End If

        End Function

        Friend Function TryGetOwnAppearance3DTransparency(ByRef transparency As Transparency, ByRef resolved As Boolean) As Boolean

            If (Appearance3DEnabled) Then

                ' parents should be checked if this instance has no transparency
                resolved = True

                If (Not HasAppearance3DOverride) Then

                    Return False

                End If

                If (Appearance3DOverride.DefinesTransparency) Then

                    ' returns transparency
                    transparency = Appearance3DOverride.Transparency
                    Return True

                Else

                    Return False

                End If

            Else

                ' appearance not enabled
                resolved = False
                Return False

            End If

        End Function

        '''<value>
        ''' Resolves all properties of the appearance
        ''' </value>
        Public Function GetAppearance3DInfo() As Appearance3DInfo Implements IWithAppearance3D.GetAppearance3DInfo

            Dim returnValue As New Appearance3DInfo()

            ' update the current info until it is resolved
            ResolveAppearance3DInfo(returnValue)

            Return returnValue
        End Function

        Friend Sub ResolveAppearance3DInfo(ByRef info As Appearance3DInfo) Implements IWithAppearance3D.ResolveAppearance3DInfo

            ' own override
            If (HasAppearance3DOverride) Then

                If (Appearance3DEnabled) Then

                    Appearance3DOverride.ResolveInfo(info)

                End If

            End If

            ' Stop once every property is defined, so later sources are not applied.
            If (info.DefinesAll) Then

                Return
            End If

            ' model view override
            If (ModelView.HasAppearance3DOverride) Then

                ModelView.Appearance3DOverride.ResolveInfo(info)
            End If

            If (info.DefinesAll) Then

                Return
            End If

            ' table sets the base value for the appearance
            ModelTable.ResolveAppearance3DInfo(info)

        End Sub

        '''<value>
        ''' Turns 2D appearance on or off
        ''' </value>
        Public Property Appearance2DEnabled As Boolean _
            Implements IWithOnOffAppearance2D.Appearance2DEnabled

            Get

                ' Defaults to False because the constructor switches on only 3D. A 2D override set
                ' here is skipped in resolution until this is set to True.
                Return _appearance2DEnabled
            End Get

            Set(value As Boolean)
                _appearance2DEnabled = value
            End Set

        End Property

        '''<value>
        ''' Determines whether parent of this type has override
        ''' </value>
        Public ReadOnly Property HasAppearance2DParent As Boolean _
            Implements IWithAppearance2D.HasAppearance2DParent

            Get
                Return True
            End Get
        End Property

        '''<value>
        ''' Returns Model Table if it has an override, otherwise ModelView
        ''' </value>
        Public ReadOnly Property Appearance2DParent As IWithAppearance2D _
            Implements IWithAppearance2D.Appearance2DParent

            Get

                If (ModelTable.HasAppearance2DOverride) Then
                    ' parent uses the override
                    Return ModelTable
                Else
                    Return ModelView
                End If

            End Get

        End Property

        '''<value>
        ''' Is there a 2D override
        ''' </value>
        Public ReadOnly Property HasAppearance2DOverride As Boolean

            Get

                Return _appearance2DOverride IsNot Nothing
            End Get

        End Property

        '''<value>
        ''' 2D override or nothing
        ''' </value>
        Public ReadOnly Property Appearance2DOverride As Appearance2D

            Get
                Return _appearance2DOverride
            End Get
        End Property

        Public Sub SetAppearance2DOverride(key As String) _
            Implements IWithAppearance2D.SetAppearance2DOverride

            If (String.IsNullOrEmpty(key)) Then

                Throw (New ArgumentException(
                    My.Resources.ExceptionAppearance3DKeyCannotBeNullOrEmpty, NameOf(key)))

            ElseIf (Not ModelView.Model.Cube.Appearances2D.ContainsKey(key)) Then

                Throw (New ArgumentException(
                    String.Concat(My.Resources.ExceptionAppearance2D, key,
                        My.Resources.ExceptionFoundNoneInCube), NameOf(key)))

            Else

                ' get reference to appearance
                RemoveAppearance2DOverride()

                ' The override is the cube's own Appearance2D instance, looked up by key.
                _appearance2DOverride = ModelView.Model.Cube.Appearances2D.Item(key)
            End If

        End Sub

        Public Sub RemoveAppearance2DOverride() Implements IWithAppearance2D.RemoveAppearance2DOverride

            If (_appearance2DOverride IsNot Nothing) Then
                _appearance2DOverride = Nothing
            End If

        End Sub

        '''<value>
        ''' Resolves all properties of the appearance
        ''' </value>
        Public Function GetAppearance2DInfo() As Appearance2DInfo Implements IWithAppearance2D.GetAppearance2DInfo

            Dim returnValue As New Appearance2DInfo()

            ' update the current info until it is resolved
            ResolveAppearance2DInfo(returnValue)

            Return returnValue
        End Function

        Friend Sub ResolveAppearance2DInfo(ByRef info As Appearance2DInfo) _
            Implements IWithAppearance2D.ResolveAppearance2DInfo

            ' own override
            If (HasAppearance2DOverride) Then

                If (Appearance2DEnabled) Then

                    Appearance2DOverride.ResolveInfo(info)

                End If

            End If

            If (info.DefinesAll) Then

                Return
            End If

            ' model view override
            If (ModelView.HasAppearance2DOverride) Then

                ModelView.Appearance2DOverride.ResolveInfo(info)
            End If

            If (info.DefinesAll) Then

                Return
            End If

            ' table sets the base value for the appearance
            ModelTable.ResolveAppearance2DInfo(info)

        End Sub

        '''<value>
        ''' Hashcode for hashtable
        ''' </value>
        Public Overrides Function GetHashCode() As Integer

            ' Hash and equality use only the key value, so two views of the same table compare
            ' equal even in different model views.
            Return _keyValue.GetHashCode()
        End Function

        '''<value>
        ''' equality test of tableViews using KeyValues
        ''' </value>
        Public Overrides Function Equals(obj As Object) As Boolean

            If (obj Is Nothing) Then

                Return False
            End If

            If (TypeOf obj Is TableView) Then

                Return (KeyValue = CType(obj, TableView).KeyValue)
            End If

            Return False
        End Function

        '''<value>
        ''' equality test of tableViews using KeyValues
        ''' </value>
        Public Overloads Function Equals(obj As TableView) As Boolean

            If (obj Is Nothing) Then

                Return False
            End If

            Return (KeyValue = obj.KeyValue)
        End Function

        '''<summary>
        ''' IComparable interface method
        ''' </summary>
        ''' <param name="other">Compare to other Object</param>
        ''' <returns>Integer compare results</returns>
        Public Function CompareTo(other As TableView) As Integer _
            Implements IComparable(Of TableView).CompareTo

            ' other must not be Nothing, because its field is read directly. Ordering is by table
            ' key value.
            Return _keyValue.CompareTo(other._keyValue)
        End Function

        '''<value>
        ''' equality test of tableViews using KeyValues
        ''' </value>
        Public Shared Operator =(left As TableView, right As TableView) As Boolean

            ' Nothing equals only Nothing. A non-Nothing left operand goes to Equals(TableView),
            ' which returns False for a Nothing right operand.
            If (left Is Nothing) Then

                Return (right Is Nothing)
            End If

            Return (left.Equals(right))

        End Operator

        '''<value>
        ''' inequality
        ''' </value>
        Public Shared Operator <>(left As TableView, right As TableView) As Boolean

            Return Not (left = right)
        End Operator

        '''<value>
        ''' IsDisposed returns true if table view has been disposed
        ''' </value>
        Public ReadOnly Property IsDisposed As Boolean

            Get
                Return _isDisposed
            End Get
        End Property

        Friend Sub Dispose()

            ' A second call does nothing. Afterwards every member guarded by CheckDisposed throws
            ' ObjectDisposedException, and the collection properties return Nothing.
            If (IsDisposed) Then

                Return
            End If

            ' dispose of collections
            _inScopeRows.Dispose()
            _inScopeRows = Nothing

            _rowClassifications.Dispose()
            _rowClassifications = Nothing

            _columnClassifications.Dispose()
            _columnClassifications = Nothing

            _inScopeColumns.Dispose()
            _inScopeColumns = Nothing

            _filteredInColumns.Dispose()
            _filteredInColumns = Nothing

            ' null references
            _modelView = Nothing
            ' From here on ModelTable, Model and Cube throw, so anything that reaches them, such
            ' as ModelTableColumns and ModelTableRows, also throws.
            _table = Nothing
            _appearance3DOverride = Nothing
            _defaultIdentity = Nothing

            _isDisposed = True
        End Sub

        '''<summary>
        ''' Does a disposition check
        ''' </summary>
        Private Sub CheckDisposed()
            If (IsDisposed) Then

                Throw (New ObjectDisposedException(Me.GetType().FullName))
            End If

        End Sub

    End Class
End Namespace
