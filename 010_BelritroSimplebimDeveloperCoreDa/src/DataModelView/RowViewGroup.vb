' Wraps a data-model row group inside a model view, so that its rows, child groups and columns can
' be read through the view's scope and filter. Nothing is cached. Each read of InScopeRows asks
' the model view again. FilteredInRows narrows those rows, FilteredInTables is derived from the
' filtered-in rows, and the column set is rebuilt from those tables. A group made by the Friend
' constructor keeps its parent collection and counts as connected; the public constructors leave
' it disconnected, and the name-based ones create a new ManualRowGroup. Equality and hashing rest
' on the group key, plus the model view for connected groups, and disposal removes a connected
' group from its parent.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports System.Diagnostics
Imports System.ComponentModel


Namespace DataModelView
    ''' <summary>
    ''' Represents a <see cref="Row"/> groups. used to <em>collapse</em> the individual rows into groups based on their value.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class RowViewGroup
        Implements IDisposable

#Region "Private Fields"

        ''' <summary>
        ''' Group key captured at construction. It survives disposal and SetModelGroup, so Key,
        ''' GetHashCode, Equals and the debugger text rest on it rather than on m_group.
        ''' </summary>
        Private m_key As GroupKey

        ''' <summary>
        ''' Parent collection, set only by the Friend constructor. IsConnected reports whether it is
        ''' present, and Dispose uses it to remove this group from that collection.
        ''' </summary>
        Private m_parent As ModelViewInScopeGroupCollection

        Private m_modelView As ModelView

        ''' <summary>
        ''' Underlying data-model group whose Rows, LocalRows and ChildGroups feed every row and
        ''' child-group query; it is cleared on disposal.
        ''' </summary>
        Private m_group As RowGroupBase

        ''' <summary>
        ''' Identity key values of the group properties chosen through IncludeProperty or
        ''' IncludeAllProperties. It starts empty, so no property is included until one is added.
        ''' </summary>
        Private m_groupProperties As HashSet(Of Integer)

        ''' <summary>
        ''' Holds only the most recent result of ValidateFilteredInColumns, which replaces it on
        ''' every read of FilteredInColumns.
        ''' </summary>
        Private m_filteredInColumns As RowViewGroupColumnCollection

        ''' <summary>
        ''' Starts True and is set again by SetPropertyIsDirty and by changing CommonColumnsOnly;
        ''' nothing in this class resets it to False, and it is read through GetPropertyIsDirty.
        ''' </summary>
        Private m_propertyIsDirty As Boolean = True

        ''' <summary>
        ''' When True and more than one table is filtered in, only columns present in every
        ''' filtered-in table are kept in FilteredInColumns.
        ''' </summary>
        Private m_commonColumnsOnly As Boolean = True

        Private m_disposed As Boolean

#End Region

#Region "Constructors/Destructor"

        ''' <summary>
        ''' Creates a new <see cref="RowViewGroup"/>.
        ''' </summary>
        ''' <param name="group">Defines the <see cref="RowGroupBase"/> of the underlying <see cref="DataModel.Row"/>.</param>
        ''' <param name="parent">Defines the parent collection.</param>
        Friend Sub New(group As RowGroupBase, parent As ModelViewInScopeGroupCollection)
            ' Takes the model view from the parent collection and stores the parent, so a group
            ' built here is connected.
            MyBase.New()

            m_key = group.Key
            m_parent = parent
            m_modelView = parent.ModelView
            m_group = group
            m_groupProperties = New HashSet(Of Integer)
        End Sub

        ''' <summary>
        ''' Leaves m_parent Nothing, so the group is disconnected and Dispose has no collection to
        ''' remove it from.
        ''' </summary>
        Public Sub New(group As RowGroupBase, parent As ModelView)
            MyBase.New()

            m_key = group.Key
            m_parent = Nothing

            m_modelView = parent
            m_group = group
            m_groupProperties = New HashSet(Of Integer)
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="RowViewGroup"/> with an empty <see cref="ManualRowGroup"/>.
        ''' </summary>
        ''' <param name="name">Defines the name of the <see cref="ManualRowGroup"/>.</param>
        ''' <param name="modelView">Defines the <see cref="ModelView"/> the <see cref="RowViewGroup"/> is part of.</param>
        Public Sub New(name As String, modelView As ModelView)
            MyBase.New()

            ' Passing Nothing for the rows yields an empty manual group; new_internal also takes
            ' the key from that new group.
            Me.new_internal(name, Nothing, modelView)
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="RowViewGroup"/> already filled with the <paramref name="rows"/>. Where all <paramref name="rows"/> must belong to the same <see cref="DataModelView.ModelView"/>.
        ''' </summary>
        ''' <param name="name">Defines the name of the <see cref="ManualRowGroup"/>.</param>
        ''' <param name="rows">Defines the <see cref="IEnumerable(Of RowView)"/>. If nothing or empty an exception is thrown.</param>
        Public Sub New(name As String, rows As IEnumerable(Of RowView))
            MyBase.New()

            ' The model view is read from the first row only, and the loop exits right after it.
            Dim modelView As ModelView = Nothing
            If (rows Is Nothing) Then
                Throw New ArgumentException(My.Resources.Argument_Empty)
            Else
                For Each row In rows
                    modelView = row.Table.ModelView

                    Exit For
                Next
            End If

            ' Still Nothing when rows yields no items, so an empty sequence throws the same
            ' ArgumentException as a Nothing argument.
            If (modelView Is Nothing) Then
                Throw New ArgumentException(My.Resources.Argument_Empty)
            End If

            Me.new_internal(name, rows, modelView)
        End Sub

        ''' <summary>
        ''' Shared by both name-based constructors. m_parent is never set here, so manual groups
        ''' start disconnected.
        ''' </summary>
        Private Sub new_internal(name As String, rows As IEnumerable(Of RowView), modelView As ModelView)
            'we need the model view which is manually filtered and need to add all rows as children to the manual group.
            m_modelView = modelView
            m_group = New ManualRowGroup(name, modelView.Model)
            m_key = m_group.Key


            If (rows IsNot Nothing) Then
                ' Events are switched off while the rows are added one by one and switched back on
                ' afterwards, so listeners see no notification per added row.
                m_group.RaiseEvents = False

                For Each row In rows
                    DirectCast(m_group, ManualRowGroup).AddRow(row.ModelRow)
                Next
                m_group.RaiseEvents = True
            End If

            m_groupProperties = New HashSet(Of Integer)
        End Sub

        ''' <summary>
        ''' When disposing, a connected group first asks its parent to remove it, which needs
        ''' m_parent still set, and only then clears its references. m_key is kept, so hashing and
        ''' the debugger text still work afterwards; m_disposed becomes True even when disposing is
        ''' False.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)

            If (Not Me.m_disposed) Then
                If (disposing) Then
                    If (Me.m_parent IsNot Nothing) Then
                        m_parent.RemoveGroup(Me)
                    End If

                    m_filteredInColumns = Nothing
                    m_parent = Nothing
                    m_modelView = Nothing
                    m_group = Nothing
                    m_groupProperties = Nothing
                End If
            End If

            m_disposed = True

        End Sub

        ''' <summary>
        ''' Marks the group disposed and drops its references without calling RemoveGroup, so the
        ''' parent collection's contents are left as they are; m_groupProperties is not cleared.
        ''' </summary>
        Friend Sub DisposeInternal()
            m_disposed = True
            m_filteredInColumns = Nothing
            m_parent = Nothing

            m_group = Nothing
            m_modelView = Nothing

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)

            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Key As Identification.GroupKey
            Get
                Return m_key
            End Get
        End Property

        ''' <summary>
        ''' Unlike most members it has no disposed check. IsFilteredIn uses this raw integer to look
        ''' the group up in the model view's filtered-in groups.
        ''' </summary>
        Friend ReadOnly Property KeyValue As Integer
            Get
                Return m_key.Value
            End Get
        End Property

        ''' <summary>
        ''' Gets the guid number for the related  <see cref="DataModel.Row"/>.
        ''' </summary>
        Public ReadOnly Property Guid As Guid
            Get
                ThrowIfDisposed()

                Return m_group.Guid
            End Get
        End Property

        ''' <summary>
        ''' Defines the <see cref="DataModel.RowGroupType"/>.
        ''' </summary>
        Public ReadOnly Property GroupType As RowGroupType
            Get
                ThrowIfDisposed()

                Return m_group.GroupType
            End Get
        End Property

        ''' <summary>
        ''' Defines if the <see cref="RowViewGroup"/> is connected to a parent collection, this means the <see cref="InScopeRows"/>
        ''' and the <see cref="FilteredInRows"/> will refresh according to their current filter settings.
        ''' </summary>
        Public ReadOnly Property IsConnected As Boolean
            Get
                ThrowIfDisposed()
                ' True only for a group built with a parent collection and not yet disposed.
                Return (m_parent IsNot Nothing)
            End Get
        End Property

        Public ReadOnly Property IsFilteredIn As Boolean
            Get
                Me.ThrowIfDisposed()

                ' Membership is decided by the model view's filtered-in group set, looked up by
                ' the integer key, not by testing this group's rows.
                Return Me.ModelView.FilteredInGroups.Contains(Me.KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the <see cref="ModelGroup"/>.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Me.ThrowIfDisposed()
                Return m_group.Name
            End Get
        End Property

        Public ReadOnly Property ModelView As ModelView
            Get
                ThrowIfDisposed()
                Return m_modelView
            End Get
        End Property

        ''' <summary>
        ''' Defines the related <see cref="DataModel.RowGroup"/>.
        ''' </summary>
        Public ReadOnly Property ModelGroup As RowGroupBase
            Get
                ThrowIfDisposed()
                Return m_group
            End Get
        End Property

        ''' <summary>
        ''' Identifies if the <see cref="RowViewGroup"/> is classified.
        ''' </summary>
        Public ReadOnly Property HasClassification As Boolean
            Get
                ThrowIfDisposed()
                Return Me.ModelGroup.HasClassification
            End Get
        End Property

        ''' <summary>
        ''' Defines the respective classification for the <see cref="ModelGroup"/>, otherwise <c>Nothing</c>.
        ''' </summary>
        Public ReadOnly Property Classification As Identification.ClassificationBase
            Get
                ThrowIfDisposed()
                Return Me.ModelGroup.Classification
            End Get
        End Property

        Public ReadOnly Property InScopeRows() As RowViewReadOnlyCollection
            Get
                ThrowIfDisposed()
                ' A new collection is built from m_group.Rows on every read, so code that loops
                ' over it should keep the result rather than read the property again.
                Dim result = m_modelView.GetInScopeRowCollection(m_group.Rows)
                Return New RowViewReadOnlyCollection(result)
            End Get
        End Property

        Public ReadOnly Property LocalInScopeRows() As RowViewReadOnlyCollection
            Get
                ThrowIfDisposed()
                ' Same as InScopeRows, but starts from m_group.LocalRows instead of m_group.Rows.
                Dim result = m_modelView.GetInScopeRowCollection(m_group.LocalRows)
                Return New RowViewReadOnlyCollection(result)
            End Get
        End Property

        Public ReadOnly Property HasFilteredInRows As Boolean
            Get
                ' The disposed check happens inside ModelGroup. The loop stops at the first row
                ' the model view reports as filtered in, without building a full collection, and
                ' an empty group gives False.
                For Each row In Me.ModelGroup.Rows

                    Dim isFilteredIn = m_modelView.RowIsFilteredIn(row)

                    If (isFilteredIn) Then
                        Return True
                    End If
                Next

                Return False
            End Get
        End Property

        Public ReadOnly Property FilteredInRows() As RowViewReadOnlyCollection
            Get
                ThrowIfDisposed()
                ' Filters InScopeRows, so a row that is out of scope is never counted as filtered
                ' in here.
                Dim result = m_modelView.GetFilteredInRowCollection(Me.InScopeRows)
                Return New RowViewReadOnlyCollection(result)
            End Get
        End Property

        Public ReadOnly Property LocalFilteredInRows() As RowViewReadOnlyCollection
            Get
                ThrowIfDisposed()

                Dim result = m_modelView.GetFilteredInRowCollection(Me.LocalInScopeRows)
                Return New RowViewReadOnlyCollection(result)
            End Get
        End Property

        ''' <summary>
        ''' Gets the filtered in <see cref="TableView"/> collection, where all linked tables are included.
        ''' </summary>
        Public ReadOnly Property FilteredInTables() As TableViewCollection
            Get
                ThrowIfDisposed()
                ' Tables come from the filtered-in rows, so a table whose rows in this group are
                ' all filtered out does not appear.
                Return New TableViewCollection(Me.FilteredInRows)
            End Get
        End Property

        Friend ReadOnly Property HasInScopeRow(key As Integer) As Boolean
            Get
                ' Checks the key against LocalInScopeRows only, so rows reached through
                ' m_group.Rows but not through LocalRows are not found.
                Return Me.LocalInScopeRows.Contains(key)
            End Get
        End Property

        Friend ReadOnly Property HasInScopeTable(item As TableView) As Boolean
            Get
                ' Scans a freshly built InScopeRows and stops at the first row whose table equals
                ' item; an empty group gives False.
                For Each row In Me.InScopeRows
                    If row.Table = item Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        Friend Sub SetPropertyIsDirty()
            m_propertyIsDirty = True
        End Sub

        Friend ReadOnly Property GetPropertyIsDirty As Boolean
            Get
                Return m_propertyIsDirty
            End Get
        End Property

        ''' <summary>
        ''' Identifies if the current <see cref="RowViewGroup"/> has in scope child groups.
        ''' </summary>
        Public ReadOnly Property HasInScopeChildGroups As Boolean
            Get

                ' Looks each child up in the model view's in-scope group set and returns at the
                ' first hit. It gives False when there are no children or when none of them is in
                ' scope.
                If (m_group.HasChildGroups) Then

                    For Each child In m_group.ChildGroups

                        If (Me.ModelView.InScopeGroups.Contains(child)) Then
                            Return True
                        End If

                    Next

                    Return False
                Else
                    Return False
                End If

            End Get
        End Property

        ''' <summary>
        ''' Identifies if the current <see cref="RowViewGroup"/> has filtered in child groups.
        ''' </summary>
        Public ReadOnly Property HasFilteredInChildGroups As Boolean
            Get

                ' Same pattern as HasInScopeChildGroups, but checks the model view's filtered-in
                ' group set.
                If (m_group.HasChildGroups) Then

                    For Each child In m_group.ChildGroups

                        If (Me.ModelView.FilteredInGroups.Contains(child)) Then
                            Return True
                        End If

                    Next

                    Return False
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="InScopeChildGroups"/>.
        ''' </summary>
        Public ReadOnly Property InScopeChildGroups() As ObjectModel.ReadOnlyCollection(Of RowViewGroup)
            Get
                Dim result As New List(Of RowViewGroup)
                Dim node As RowViewGroup = Nothing

                If (m_group.HasChildGroups) Then

                    For Each child In m_group.ChildGroups

                        ' Children the model view does not hold as in-scope groups are skipped, so
                        ' the result can be shorter than ChildGroups while keeping their order.
                        If (Me.ModelView.InScopeGroups.TryGetGroup(child, node)) Then
                            result.Add(node)
                        End If
                    Next

                End If

                Return result.AsReadOnly
            End Get
        End Property

        ''' <summary>
        ''' Gets the <see cref="FilteredInChildGroups"/>.
        ''' </summary>
        Public ReadOnly Property FilteredInChildGroups() As ObjectModel.ReadOnlyCollection(Of RowViewGroup)
            Get
                Dim result As New List(Of RowViewGroup)
                Dim node As RowViewGroup = Nothing

                If (m_group.HasChildGroups) Then

                    For Each child In m_group.ChildGroups

                        ' Same lookup against the filtered-in group set; children that are not
                        ' filtered in are left out.
                        If (Me.ModelView.FilteredInGroups.TryGetGroup(child, node)) Then
                            result.Add(node)
                        End If
                    Next

                End If

                Return result.AsReadOnly
            End Get
        End Property

        Public Property CommonColumnsOnly As Boolean
            Get
                Return m_commonColumnsOnly
            End Get
            Set(value As Boolean)
                ' Only a real change marks the group dirty; setting the current value again does
                ' nothing.
                If (value <> m_commonColumnsOnly) Then
                    m_commonColumnsOnly = value
                    SetPropertyIsDirty()
                End If
            End Set
        End Property

#End Region

#Region "Imported Property -> Not in use"

        Public Sub IncludeProperty(item As RowGroupProperty)
            ' Stores the definition identity's key value rather than the property itself, so
            ' IncludedProperties has to resolve it again against the model group.
            If (Not m_groupProperties.Contains(item.Definition.Identity.KeyValue)) Then
                m_groupProperties.Add(item.Definition.Identity.KeyValue)
            End If
        End Sub

        Public Sub IncludeAllProperties()
            ' Clearing first makes the included set match exactly the model group's current
            ' properties.
            m_groupProperties.Clear()
            For Each item In Me.ModelGroup.GroupProperties
                If (Not m_groupProperties.Contains(item.Definition.Identity.KeyValue)) Then
                    m_groupProperties.Add(item.Definition.Identity.KeyValue)
                End If
            Next
        End Sub

        Public Sub ExcludeProperty(item As RowGroupProperty)
            m_groupProperties.Remove(item.Definition.Identity.KeyValue)
        End Sub

        Public Sub ExcludeAllProperties()
            m_groupProperties.Clear()
        End Sub

        Public Function IncludedProperties() As ObjectModel.ReadOnlyCollection(Of RowGroupProperty)
            Dim result As New List(Of RowGroupProperty)
            Dim item As RowGroupProperty
            For Each value In m_groupProperties
                ' Each stored key is resolved against the model group's current properties; a key
                ' that no longer resolves is skipped silently.
                item = Me.ModelGroup.GroupProperties.Item(New IdentityKey(value))

                If (item IsNot Nothing) Then
                    result.Add(item)
                End If
            Next
            Return result.AsReadOnly
        End Function

        Public Function TryGetIncludedProperty(identity As IdentityBase, ByRef result As RowGroupProperty) As Boolean
            ' Returns False and leaves result untouched in four cases: identity is Nothing,
            ' identity is disposed, it is not included, or the model group no longer resolves it.
            If (identity Is Nothing) Then
                Return False
            ElseIf (identity.IsDisposed) Then
                Return False
            ElseIf (Not Me.m_groupProperties.Contains(identity.KeyValue)) Then
                Return False
            End If

            Dim item = Me.ModelGroup.GroupProperties.Item(identity.Key)

            If (item IsNot Nothing) Then
                result = item
                Return True
            Else
                Return False
            End If
        End Function

#End Region

#Region "FilteredInColumns"

        ''' <summary>
        ''' Swaps the model group without touching m_key, so Key, equality and hashing keep
        ''' following the key taken at construction.
        ''' </summary>
        Friend Sub SetModelGroup(value As RowGroupBase)
            m_group = value
        End Sub

        Public ReadOnly Property FilteredInColumns() As RowViewGroupColumnReadOnlyCollection
            Get
                ' The column set is rebuilt on every read, whatever m_propertyIsDirty says, and
                ' then wrapped in a read-only collection.
                ValidateFilteredInColumns()

                'now return the created collection
                Return New RowViewGroupColumnReadOnlyCollection(m_filteredInColumns)
            End Get
        End Property

        Public Function TryGetFilteredInColumn(identity As IdentityBase, ByRef column As RowViewGroupColumn) As Boolean

            Return Me.FilteredInColumns.TryGetItem(identity, column)
        End Function

        Public Function TryGetFilteredInColumn(key As ColumnKey, ByRef column As RowViewGroupColumn) As Boolean

            ' Linear search over a freshly rebuilt column set. The first group column holding a
            ' column view with this key wins, and column is left untouched when nothing matches.
            For Each item In Me.FilteredInColumns

                If item.ContainsColumnView(key) Then
                    column = item
                    Return True
                End If

            Next

            Return False
        End Function

        ''' <summary>
        ''' For one group column, this builds a value index across all filtered-in tables. For each
        ''' table whose filtered-in columns hold the column's identity, it takes a sub-index limited
        ''' to this group's filtered-in rows, adds the empty-value rows and merges the rows per cell
        ''' value. If table A maps X to rows 1 and 2 and table B maps X to row 5, Values(X) ends
        ''' with rows 1, 2 and 5.
        ''' </summary>
        Public Function GetFilteredInColumnValueIndex(item As RowViewGroupColumn) As RowViewGroupColumnValueIndex
            Dim modelIndex As ColumnView = Nothing


            'first get all relevant items
            Dim currentRows As RowViewCollection = Nothing
            Dim currentInRows As RowViewReadOnlyCollection = Me.InScopeRows
            ' Holds the same rows as FilteredInRows; limiting each sub-index to them keeps rows of
            ' other groups out of the result.
            Dim currentFilteredInRows As RowViewCollection = Me.ModelView.GetFilteredInRowCollection(currentInRows)


            Dim indexResult As RowViewGroupColumnValueIndex
            indexResult = New RowViewGroupColumnValueIndex(item)

            For Each table In FilteredInTables

                If (table.FilteredInColumns.TryGetColumn(item.Identity, modelIndex)) Then
                    Dim currentModelIndex As ColumnViewIndexBase = modelIndex.GetSubIndex(currentFilteredInRows)

                    'first current empty values index
                    If currentModelIndex.HasEmptyFilteredInValue Then

                        indexResult.EmptyValueRows.Add(currentModelIndex.GetEmptyValueFilteredInRows)

                    End If

                    For Each value In currentModelIndex.GetFilteredInCellValues

                        ' The first table that yields a value supplies the row collection stored
                        ' in the index; later tables merge their rows into that same collection.
                        If (indexResult.Values.TryGetValue(value, currentRows)) Then
                            currentRows.Merge(currentModelIndex.GetFilteredInRowsForCellValue(value))
                        Else
                            currentRows = currentModelIndex.GetFilteredInRowsForCellValue(value)
                            indexResult.Values.Add(value, currentRows)
                        End If

                    Next

                End If

            Next

            Return indexResult
        End Function

        Public Function ContainsFilteredInColumn(item As ColumnView) As Boolean
            ' True when any rebuilt group column wraps the given column view; each call rebuilds
            ' the column set first.
            For Each column In Me.FilteredInColumns

                If column.ContainsColumnView(item) Then
                    Return True
                End If

            Next

            Return False
        End Function

        Public Function ContainsFilteredInColumn(key As ColumnKey) As Boolean
            For Each column In Me.FilteredInColumns

                If column.ContainsColumnView(key) Then
                    Return True
                End If

            Next

            Return False
        End Function

        ''' <summary>
        ''' Replaces m_filteredInColumns with a new collection, which stays empty when no rows are
        ''' filtered in. Only non-reference columns with a single aggregation qualify.
        ''' </summary>
        Private Sub ValidateFilteredInColumns()
            Dim inTables As TableViewCollection = Nothing
            Dim inRows As RowViewReadOnlyCollection = Nothing
            Dim tempNode As RowViewGroupColumn = Nothing
            Dim dicNode As Dictionary(Of IdentityBase, RowViewGroupColumn) = Nothing

            tempNode = Nothing
            m_filteredInColumns = New RowViewGroupColumnCollection

            inRows = Me.FilteredInRows

            If (inRows.Count <> 0) Then
                'get only the common columns = these are all non reference columns with a single aggregation.
                inTables = New TableViewCollection(inRows)

                ' With a single table, each qualifying column becomes its own group column
                ' carrying its column view, and CommonColumnsOnly has no effect.
                If (inTables.Count = 1) Then
                    'when the model view has only one table, we have to handle diferrent as there is no second table with a relation...

                    For Each item In inTables.First.FilteredInColumns

                        If (Not item.IsReferenceColumn) AndAlso item.AggregationType = AggregationType.Single Then

                            tempNode = New RowViewGroupColumn(item.DefaultIdentity, item)
                            m_filteredInColumns.Add(tempNode)
                        End If
                    Next
                Else

                    ' Across several tables, qualifying columns are grouped by default identity,
                    ' and each group collects one column view per matching column.
                    dicNode = New Dictionary(Of IdentityBase, RowViewGroupColumn)

                    'use a dictionary to get the columns
                    For Each table In inTables

                        For Each item In table.FilteredInColumns

                            If (Not item.IsReferenceColumn) AndAlso item.AggregationType = AggregationType.Single Then
                                If (Not dicNode.TryGetValue(item.DefaultIdentity, tempNode)) Then
                                    tempNode = New RowViewGroupColumn(item.DefaultIdentity)
                                    dicNode.Add(item.DefaultIdentity, tempNode)
                                End If

                                tempNode.AddColumnView(item)
                            End If

                        Next
                    Next


                    For Each item In dicNode
                        ' With three filtered-in tables, an identity found in all three reaches
                        ' ColumnCount 3 and is kept. One found in only two tables is kept only
                        ' when CommonColumnsOnly is False.
                        If (m_commonColumnsOnly) Then
                            'only the columns which are contained in all filtered in tables
                            If (item.Value.ColumnCount = inTables.Count) Then
                                m_filteredInColumns.Add(item.Value)
                            End If
                        Else
                            m_filteredInColumns.Add(item.Value)
                        End If
                    Next
                End If
            End If
        End Sub

#End Region

#Region "Overrides"

        Public Shared Operator =(left As RowViewGroup, right As RowViewGroup) As Boolean
            ' A Nothing left side equals only a Nothing right side; otherwise Equals returns False
            ' for a Nothing right side.
            If (left Is Nothing) Then
                Return (right Is Nothing)
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Shared Operator <>(left As RowViewGroup, right As RowViewGroup) As Boolean
            Return Not (left = right)
        End Operator

        ''' <summary>
        ''' Uses m_key, so two groups that are equal by key hash the same even when they wrap
        ''' different group objects.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return m_key.Value.GetHashCode
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean

            ' A disposed instance is never equal to anything, itself included.
            If (Me.IsDisposed) Then
                Return False
            ElseIf (TypeOf obj IsNot RowViewGroup) Then
                Return False
            Else
                Return Me.Equals(DirectCast(obj, RowViewGroup))
            End If
        End Function

        ''' <summary>
        ''' The keys must be equal, and both groups must be connected or both disconnected.
        ''' Connected pairs must also share a model view, while two disconnected groups with the
        ''' same key are equal whatever view they belong to. obj must not be disposed, because
        ''' reading its IsConnected throws.
        ''' </summary>
        Public Overloads Function Equals(obj As RowViewGroup) As Boolean
            If Me.IsDisposed Then
                Return False
            ElseIf (obj Is Nothing) Then
                Return False
            ElseIf (Not (Me.Key = obj.Key)) Then
                Return False
            ElseIf (Me.IsConnected <> obj.IsConnected) Then
                Return False
            ElseIf (Me.IsConnected) OrElse (obj.IsConnected) Then
                Return (Me.ModelView.Equals(obj.ModelView))
            Else
                Return True
            End If
        End Function

#End Region

#Region "Debugger"

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                If Me.IsDisposed Then
                    ' Uses m_key, which survives disposal, because ModelGroup would throw once the
                    ' group is disposed.
                    Return "Disposed" & m_key.Value
                Else
                    Return "RowViewGroup Key:" & Me.ModelGroup.DebuggerDisplayValue
                End If

            End Get
        End Property

#End Region

#Region "Disposing"

        ''' <summary>
        ''' Called at the start of most members; Key and KeyValue do without it and keep working
        ''' after disposal.
        ''' </summary>
        Private Sub ThrowIfDisposed()
            If Me.IsDisposed Then
                Throw New ObjectDisposedException(Me.[GetType]().FullName)
            End If
        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return m_disposed
            End Get
        End Property

#End Region
    End Class
End Namespace
