' Wraps a data-model row group for one ModelView and exposes its rows, child groups, included
' properties and columns as that view's scope and filter see them. A group can adopt an existing
' model group, either connected to a ModelViewInScopeGroupCollection or attached only to a
' ModelView. It can also build a new ManualRowGroup from a name and optional rows. Most public
' properties call _updateConnectionStatus first, so they throw ObjectDisposedException after
' disposal. Row queries pass the model group's rows to the ModelView, which narrows them to
' in-scope and then to filtered-in rows, and tables, column lists and value indexes are derived
' from those rows.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace DataModelView

    <DebuggerDisplay("Name = {name}")>
    Public Class RowViewGroup
        Implements IDisposable

#Region "Fields"

        ''' <summary>
        ''' Identity used by KeyValue, Equals and GetHashCode; it is set once at construction and is
        ''' not changed by UpdateModelGroup or disposal.
        ''' </summary>
        Private _key As GroupKey
        ''' <summary>
        ''' Owning in-scope collection; only the Friend constructor sets it, IsConnected reports
        ''' whether it is set, and Dispose(True) removes this group from it.
        ''' </summary>
        Private _parent As ModelViewInScopeGroupCollection
        Private _modelView As ModelView
        ''' <summary>
        ''' The wrapped model group whose rows, child groups, properties and classification every
        ''' query reads.
        ''' </summary>
        Private _modelGroup As DataModel.RowGroupBase
        ''' <summary>
        ''' Holds the identity key values of the properties currently included: IncludeProperty adds
        ''' to it, ExcludeProperty removes from it, and IncludedProperties reads from it.
        ''' </summary>
        Private _excludedProperties As HashSet(Of Integer)

#Region "Filtered In Columns"

        ''' <summary>
        ''' Rebuilt from scratch by _updateFilteredInColumns each time FilteredInColumns is read.
        ''' </summary>
        Private _filteredInColumnCollection As RowViewGroupColumnCollection

#End Region

        ''' <summary>
        ''' Set to True at construction and by InvalidateFilteredInColumns, and exposed to other
        ''' code through IsFilteredInColumnUpdateRequired.
        ''' </summary>
        Private _isFilteredInColumnUpdateRequired As Boolean

        Private _isDisposed As Boolean

#End Region

#Region "Initialization"

        ''' <summary>
        ''' Connected form: the view is taken from the owning collection, so IsConnected is True
        ''' until disposal.
        ''' </summary>
        Friend Sub New(group As DataModel.RowGroupBase, parent As ModelViewInScopeGroupCollection)

            Me._isFilteredInColumnUpdateRequired = True
            Me._key = group.Key

            Me._parent = parent
            Me._modelView = CType(Me._parent.ModelView, ModelView)

            Me._modelGroup = group

            Me._excludedProperties = New HashSet(Of Integer)

        End Sub

        ''' <summary>
        ''' Attached form: the view is given directly and _parent stays Nothing, so IsConnected is
        ''' False and Dispose has no collection to remove the group from.
        ''' </summary>
        Public Sub New(group As DataModel.RowGroupBase, parent As ModelView)

            Me._isFilteredInColumnUpdateRequired = True
            Me._key = group.Key

            Me._parent = Nothing
            Me._modelView = parent

            Me._modelGroup = group

            Me._excludedProperties = New HashSet(Of Integer)

        End Sub

        ''' <summary>
        ''' Creates an empty ManualRowGroup under the given name in the view's model.
        ''' </summary>
        Public Sub New(name As String, modelView As ModelView)

            Me._isFilteredInColumnUpdateRequired = True
            Me._initialize_RowViewGroup(name, Nothing, modelView)

        End Sub

        ''' <summary>
        ''' Takes the view from the first row only. With an empty sequence the loop never runs,
        ''' sourceModelView stays Nothing, and the second ArgumentException is thrown.
        ''' </summary>
        Public Sub New(name As String, rows As IEnumerable(Of RowView))

            Me._isFilteredInColumnUpdateRequired = True

            Dim sourceModelView As ModelView = Nothing

            If rows Is Nothing Then
                Throw New ArgumentException("Parameter ""rows"" cannot be Nothing.")
            End If

            For Each row As RowView In rows
                sourceModelView = row.Table.ModelView
                Exit For
            Next

            If sourceModelView Is Nothing Then
                Throw New ArgumentException("Parameter must contains rows from a single ModelView.")
            End If

            Me._initialize_RowViewGroup(name, rows, sourceModelView)

        End Sub

        Private Sub _initialize_RowViewGroup(groupName As String, rows As IEnumerable(Of RowView), sourceModelView As ModelView)

            Me._modelView = sourceModelView

            ' Because the key comes from the new ManualRowGroup, each group built this way gets
            ' that model group's key instead of an existing one.
            Me._modelGroup = New DataModel.ManualRowGroup(groupName, sourceModelView.Model)
            Me._key = Me._modelGroup.Key

            If rows IsNot Nothing Then
                ' Row-group events are turned off while rows are added one by one and turned back
                ' on after the last row.
                Me._modelGroup.RaiseEvents = False
                For Each row As RowView In rows
                    CType(Me._modelGroup, DataModel.ManualRowGroup).AddRow(row.ModelRow)
                Next
                Me._modelGroup.RaiseEvents = True
            End If

            Me._excludedProperties = New HashSet(Of Integer)

        End Sub

        ''' <summary>
        ''' Reads the key without the disposal check, so it still works after the group is disposed.
        ''' </summary>
        Friend ReadOnly Property KeyValue As Integer
            Get
                Return Me._key.Value
            End Get
        End Property

#End Region

#Region "Public Api"

#Region "Identification"

        Public ReadOnly Property Key As GroupKey
            Get
                Return Me._key
            End Get
        End Property

        Public ReadOnly Property Guid As Guid
            Get
                Me._updateConnectionStatus()
                Return Me._modelGroup.Guid
            End Get
        End Property

#End Region

        Public ReadOnly Property GroupType As DataModel.RowGroupType
            Get
                Me._updateConnectionStatus()
                Return Me._modelGroup.GroupType
            End Get
        End Property

#Region "Parent and Child Relationships and Filtering"

        Public ReadOnly Property IsConnected As Boolean
            Get
                Me._updateConnectionStatus()
                Return Me._parent IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsFilteredIn As Boolean
            Get
                Me._updateConnectionStatus()
                ' Membership is tested by the integer key value, so a different RowViewGroup
                ' instance with the same key also counts as filtered in.
                Return CType(Me.ModelView.FilteredInGroups, ModelViewFilteredInGroupCollection).ContainsGroupKey(Me.KeyValue)
            End Get
        End Property

#End Region

        Public ReadOnly Property Name As String
            Get
                Me._updateConnectionStatus()
                Return Me._modelGroup.Name
            End Get
        End Property

        Public ReadOnly Property ModelView As ModelView
            Get
                Me._updateConnectionStatus()
                Return Me._modelView
            End Get
        End Property

        Public ReadOnly Property ModelGroup As DataModel.RowGroupBase
            Get
                Me._updateConnectionStatus()
                Return Me._modelGroup
            End Get
        End Property

#Region "Classifications"

        Public ReadOnly Property HasClassification As Boolean
            Get
                Me._updateConnectionStatus()
                Return Me.ModelGroup.HasClassification
            End Get
        End Property

        Public ReadOnly Property Classification As ClassificationBase
            Get
                Me._updateConnectionStatus()
                Return Me.ModelGroup.Classification
            End Get
        End Property

#End Region

#Region "Rows"

        ''' <summary>
        ''' Returns a collection of in scope rows in the current group.
        ''' </summary>
        Public ReadOnly Property InScopeRows As RowViewReadOnlyCollection
            Get
                Me._updateConnectionStatus()
                ' The ModelView narrows all rows of the model group to those in its scope, and the
                ' result is wrapped read-only.
                Dim rowCollection As RowViewCollection = Me._modelView.GetInScopeRowCollection(Me._modelGroup.Rows)
                Return New RowViewReadOnlyCollection(rowCollection)
            End Get
        End Property

        ''' <summary>
        ''' Returns a collection of in scope rows directly owned by the current group.
        ''' </summary>
        Public ReadOnly Property LocalInScopeRows As RowViewReadOnlyCollection
            Get
                Me._updateConnectionStatus()
                ' Same as InScopeRows, but it starts from LocalRows instead of Rows.
                Dim rowCollection As RowViewCollection = Me._modelView.GetInScopeRowCollection(Me._modelGroup.LocalRows)
                Return New RowViewReadOnlyCollection(rowCollection)
            End Get
        End Property

        ''' <summary>
        ''' Returns a value that indicates whether the row group contains any filtered in rows.
        ''' </summary>
        Public ReadOnly Property HasFilteredInRows As Boolean
            Get
                ' Stops at the first filtered-in row, so it is cheaper than building
                ' FilteredInRows just to test Count.
                Using enumerator As IEnumerator(Of DataModel.Row) = CType(Me.ModelGroup.Rows, RowReadOnlyCollection).GetEnumerator
                    Do While enumerator.MoveNext()
                        If Me._modelView.RowIsFilteredIn(enumerator.Current) Then
                            Return True
                        End If
                    Loop
                End Using

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns a collection of filtered in rows in the current group.
        ''' </summary>
        Public ReadOnly Property FilteredInRows As RowViewReadOnlyCollection
            Get
                Me._updateConnectionStatus()
                ' Filtering starts from InScopeRows, so every filtered-in row is also in scope.
                Dim rowCollection As RowViewCollection = Me._modelView.GetFilteredInRowCollection(Me.InScopeRows)
                Return New RowViewReadOnlyCollection(rowCollection)
            End Get
        End Property

        ''' <summary>
        ''' Returns a collection of filtered in rows directly owned by the current group.
        ''' </summary>
        Public ReadOnly Property LocalFilteredInRows As RowViewReadOnlyCollection
            Get
                Me._updateConnectionStatus()
                Dim rowCollection As RowViewCollection = Me._modelView.GetFilteredInRowCollection(Me.LocalInScopeRows)
                Return New RowViewReadOnlyCollection(rowCollection)
            End Get
        End Property

        ''' <summary>
        ''' Returns a collection of filtered in tables that has rows in the current group.
        ''' </summary>
        Public ReadOnly Property FilteredInTables As TableViewCollection
            Get
                Me._updateConnectionStatus()
                ' Each table that owns at least one filtered-in row appears here; with no
                ' filtered-in rows the collection is empty.
                Return New TableViewCollection(Me.FilteredInRows)
            End Get
        End Property

        Friend ReadOnly Property ContainsLocalInScopeRowKey(key As Integer) As Boolean
            Get
                ' Builds the full LocalInScopeRows collection on every call and then tests the
                ' key.
                Return Me.LocalInScopeRows.ContainsKeyValue(key)
            End Get
        End Property

        Friend ReadOnly Property ContainsInScopeTable(item As TableView) As Boolean
            Get
                ' Linear scan that returns on the first in-scope row whose table equals item.
                Using enumerator As IEnumerator(Of RowView) = CType(Me.InScopeRows, RowViewReadOnlyCollection).GetEnumerator
                    Do While enumerator.MoveNext()
                        If enumerator.Current.Table = item Then
                            Return True
                        End If
                    Loop
                End Using

                Return False
            End Get
        End Property

        Friend Sub InvalidateFilteredInColumns()
            ' Only sets the flag; no columns are rebuilt here.
            Me._isFilteredInColumnUpdateRequired = True
        End Sub

        Friend ReadOnly Property IsFilteredInColumnUpdateRequired As Boolean
            Get
                Return Me._isFilteredInColumnUpdateRequired
            End Get
        End Property

#End Region

#Region "Child Groups"

        ''' <summary>
        ''' Returns a value that indicates whether the current group is a parent of any group that is in scope.
        ''' </summary>
        Public ReadOnly Property HasInScopeChildGroups As Boolean
            Get
                ' Short-circuits childless groups before the child collection is enumerated.
                If Not Me._modelGroup.HasChildGroups Then
                    Return False
                End If

                Using childGroupEnumerator As IEnumerator(Of DataModel.RowGroupBase) = CType(Me._modelGroup.ChildGroups, DataModel.RowGroupReadOnlyCollection).GetEnumerator

                    Do While childGroupEnumerator.MoveNext()
                        ' Returns as soon as one child model group is in the view's scope.
                        If CType(Me.ModelView.InScopeGroups, ModelViewInScopeGroupCollection).Contains(childGroupEnumerator.Current) Then
                            Return True
                        End If
                    Loop

                End Using

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns a value that indicates whether the current group is a parent of any group that is filtered in.
        ''' </summary>
        Public ReadOnly Property HasFilteredInChildGroups As Boolean
            Get
                If Not Me._modelGroup.HasChildGroups Then
                    Return False
                End If

                Using childGroupEnumerator As IEnumerator(Of DataModel.RowGroupBase) = CType(Me._modelGroup.ChildGroups, DataModel.RowGroupReadOnlyCollection).GetEnumerator

                    Do While childGroupEnumerator.MoveNext()
                        ' Same check as HasInScopeChildGroups, but against the filtered-in group
                        ' collection.
                        If CType(Me.ModelView.FilteredInGroups, ModelViewFilteredInGroupCollection).Contains(childGroupEnumerator.Current) Then
                            Return True
                        End If
                    Loop

                End Using

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns a read-only collection of in scope child RowViewGroups.
        ''' </summary>
        ''' <remarks>Contains only child RowViewGroups that are in scope.</remarks>
        Public ReadOnly Property InScopeChildGroups As ObjectModel.ReadOnlyCollection(Of RowViewGroup)
            Get
                Dim groupCollection As New List(Of RowViewGroup)
                Dim childGroup As RowViewGroup = Nothing

                If Me._modelGroup.HasChildGroups Then

                    For Each modelChildGroup As DataModel.RowGroupBase In Me._modelGroup.ChildGroups
                        ' TryGetGroup maps the child model group to this view's RowViewGroup.
                        ' Children outside scope are skipped, so a childless group yields an empty
                        ' collection.
                        If Me.ModelView.InScopeGroups.TryGetGroup(modelChildGroup, childGroup) Then
                            groupCollection.Add(childGroup)
                        End If
                    Next

                End If

                Return groupCollection.AsReadOnly
            End Get
        End Property

        ''' <summary>
        ''' Returns a read-only collection of filtered in child RowViewGroups.
        ''' </summary>
        ''' <remarks>Contains only child RowViewGroups that are currently filtered in.</remarks>
        Public ReadOnly Property FilteredInChildGroups As ObjectModel.ReadOnlyCollection(Of RowViewGroup)
            Get
                Dim groupCollection As New List(Of RowViewGroup)
                Dim childGroup As RowViewGroup = Nothing

                If Me._modelGroup.HasChildGroups Then

                    For Each modelChildGroup As DataModel.RowGroupBase In Me._modelGroup.ChildGroups
                        ' Same mapping as InScopeChildGroups, limited to filtered-in groups.
                        If Me.ModelView.FilteredInGroups.TryGetGroup(modelChildGroup, childGroup) Then
                            groupCollection.Add(childGroup)
                        End If
                    Next

                End If

                Return groupCollection.AsReadOnly
            End Get
        End Property

#End Region

#Region "Properties"

        Public Sub IncludeProperty(item As DataModel.RowGroupProperty)

            ' Adding an identity that is already present changes nothing.
            If Not Me._excludedProperties.Contains(item.Definition.Identity.KeyValue) Then
                Me._excludedProperties.Add(item.Definition.Identity.KeyValue)
            End If

        End Sub

        Public Sub IncludeAllProperties()

            ' The set is cleared first and then refilled with every property of the model group,
            ' so it ends up matching GroupProperties exactly.
            Me._excludedProperties.Clear()

            For Each modelGroupProperty As DataModel.RowGroupProperty In CType(Me.ModelGroup.GroupProperties, DataModel.RowGroupPropertyCollection)
                Me._excludedProperties.Add(modelGroupProperty.Definition.Identity.KeyValue)
            Next

        End Sub

        Public Sub ExcludeProperty(item As DataModel.RowGroupProperty)
            ' Removing an absent key does nothing.
            Me._excludedProperties.Remove(item.Definition.Identity.KeyValue)
        End Sub

        Public Sub ExcludeAllProperties()
            ' After this, IncludedProperties returns an empty collection.
            Me._excludedProperties.Clear()
        End Sub

        Public Function IncludedProperties() As ObjectModel.ReadOnlyCollection(Of DataModel.RowGroupProperty)
            Dim groupProperty As DataModel.RowGroupProperty
            Dim groupPropertyCollection As New List(Of DataModel.RowGroupProperty)

            For Each keyValue As Integer In Me._excludedProperties
                ' Keys with no matching property in GroupProperties are skipped by the check
                ' below.
                groupProperty = Me.ModelGroup.GroupProperties.Item(New IdentityKey(keyValue))

                If groupProperty IsNot Nothing Then
                    groupPropertyCollection.Add(groupProperty)
                End If
            Next

            Return groupPropertyCollection.AsReadOnly
        End Function

        Public Function TryGetIncludedProperty(identity As IdentityBase, ByRef result As DataModel.RowGroupProperty) As Boolean
            Dim groupProperty As DataModel.RowGroupProperty

            ' A missing or disposed identity returns False, and result is left untouched.
            If identity Is Nothing OrElse identity.IsDisposed Then
                Return False
            End If

            If Me._excludedProperties.Contains(identity.KeyValue) Then

                ' The property is looked up only when its key is in the included set; on any False
                ' return, result keeps its previous value.
                groupProperty = CType(Me.ModelGroup.GroupProperties.Item(identity.Key), DataModel.RowGroupProperty)

                If groupProperty IsNot Nothing Then
                    result = groupProperty
                    Return True
                End If

            End If

            Return False
        End Function

#End Region

#Region "Columns"

        ''' <summary>
        ''' Swaps the wrapped model group while _key stays the same, so Equals and GetHashCode keep
        ''' following the original key.
        ''' </summary>
        Friend Sub UpdateModelGroup(modelGroup As DataModel.RowGroupBase)

            Me._modelGroup = modelGroup

        End Sub

#Region "Filtered In Columns"

        Public ReadOnly Property FilteredInColumns As RowViewGroupColumnReadOnlyCollection
            Get
                ' The column list is rebuilt on every read, so each call reflects the current
                ' filtered-in rows and columns.
                Me._updateFilteredInColumns()
                Return New RowViewGroupColumnReadOnlyCollection(Me._filteredInColumnCollection)
            End Get
        End Property

        Public Function TryGetFilteredInColumn(identity As IdentityBase, ByRef column As RowViewGroupColumn) As Boolean
            ' Forces a full column rebuild through FilteredInColumns, then looks the identity up
            ' in the result.
            Return CType(Me.FilteredInColumns, RowViewGroupColumnReadOnlyCollection).TryGetItem(identity, column)
        End Function

        Public Function TryGetFilteredInColumn(key As ColumnKey, ByRef column As RowViewGroupColumn) As Boolean
            Dim value As RowViewGroupColumn

            ' Linear scan for the first group column that holds a column view with this key.
            For Each value In CType(Me.FilteredInColumns, RowViewGroupColumnReadOnlyCollection)

                If value.ContainsColumnView(key) Then
                    column = value
                    Return True
                End If

            Next

            Return False
        End Function

        ''' <summary>
        ''' Builds a value index for one group column, mapping each filtered-in cell value to its
        ''' filtered-in rows across every filtered-in table that has a column with item's identity.
        ''' For example, if tables T1 and T2 both contain value A, T1 adds a new entry for A and
        ''' T2's rows are merged into that entry.
        ''' </summary>
        Public Function GetFilteredInColumnValueIndex(item As RowViewGroupColumn) As RowViewGroupColumnValueIndex
            Dim filteredInColumn As ColumnView = Nothing
            Dim baseRowCollection As RowViewCollection = Nothing
            Dim baseRowReadOnlyCollection As RowViewReadOnlyCollection = Nothing
            Dim result As RowViewGroupColumnValueIndex = Nothing
            Dim rowCollection As RowViewCollection = Nothing

            result = New RowViewGroupColumnValueIndex(item)

            baseRowReadOnlyCollection = CType(Me.InScopeRows, RowViewReadOnlyCollection)
            ' Filtered-in rows of this group form the base that each table's sub-index is limited
            ' to.
            baseRowCollection = Me._modelView.GetFilteredInRowCollection(baseRowReadOnlyCollection)

            For Each filteredInTable As TableView In CType(Me.FilteredInTables, Collections.ChainedKeyedCollectionBase(Of TableKey, TableView))

                ' Tables with no filtered-in column of this identity add nothing to the index.
                If CType(filteredInTable.FilteredInColumns, TableViewFilteredInColumnCollection).TryGetColumn(item.Identity, filteredInColumn) Then
                    Dim subIndex As ColumnViewIndexBase = filteredInColumn.GetSubIndex(baseRowCollection)

                    If subIndex.HasEmptyFilteredInValue Then
                        ' Rows with an empty value are gathered in one collection across all
                        ' tables, not keyed by value.
                        CType(result.EmptyValueRows, RowViewCollection).Add(subIndex.GetEmptyValueFilteredInRows)
                    End If

                    For Each cellValue As DataModel.CellValueBase In subIndex.GetFilteredInCellValues

                        ' The first table to show a value creates its entry, and later tables
                        ' merge their rows into that same collection.
                        If Not result.Values.TryGetValue(cellValue, rowCollection) Then
                            rowCollection = subIndex.GetFilteredInRowsForCellValue(cellValue)
                            result.Values.Add(cellValue, rowCollection)
                        Else
                            rowCollection.Merge(subIndex.GetFilteredInRowsForCellValue(cellValue))
                        End If

                    Next

                End If
            Next

            Return result
        End Function

        Public Function ContainsFilteredInColumn(item As ColumnView) As Boolean

            For Each value As RowViewGroupColumn In CType(Me.FilteredInColumns, RowViewGroupColumnReadOnlyCollection)
                ' Returns True when any group column holds this column view.
                If value.ContainsColumnView(item) Then
                    Return True
                End If
            Next

            Return False
        End Function

        Public Function ContainsFilteredInColumn(key As ColumnKey) As Boolean

            ' Same scan as the ColumnView overload, matched by column key.
            For Each column As RowViewGroupColumn In CType(Me.FilteredInColumns, RowViewGroupColumnReadOnlyCollection)
                If column.ContainsColumnView(key) Then
                    Return True
                End If
            Next

            Return False
        End Function

        Private Sub _updateFilteredInColumns()
            Dim columnDictionary As System.Collections.Generic.Dictionary(Of IdentityBase, RowViewGroupColumn) = Nothing
            Dim rowCollection As RowViewReadOnlyCollection = Nothing
            Dim rowGroupColumn As RowViewGroupColumn = Nothing
            Dim tableViews As TableViewCollection = Nothing

            rowGroupColumn = Nothing

            ' A fresh collection is created before the empty check, so with no filtered-in rows
            ' the result is an empty collection, not a stale one.
            Me._filteredInColumnCollection = New RowViewGroupColumnCollection

            rowCollection = Me.FilteredInRows

            ' Without filtered in rows there are no filtered in columns.
            If rowCollection.Count = 0 Then
                Exit Sub
            End If

            tableViews = New TableViewCollection(rowCollection)

            ' With one table, each filtered-in column that is not a reference column and has
            ' Single aggregation becomes its own group column, built with that column view.
            If tableViews.Count = 1 Then

                For Each currentColumn As ColumnView In CType(tableViews.First.FilteredInColumns, TableViewFilteredInColumnCollection)
                    If Not currentColumn.IsReferenceColumn Then
                        If currentColumn.AggregationType = AggregationType.Single Then
                            ' ... Add new row group column for the column.
                            rowGroupColumn = New RowViewGroupColumn(currentColumn.DefaultIdentity, currentColumn)
                            Me._filteredInColumnCollection.Add(rowGroupColumn)
                        End If
                    End If
                Next

            Else

                ' Columns from different tables are merged by DefaultIdentity, so same-identity
                ' columns share one RowViewGroupColumn.
                columnDictionary = New Dictionary(Of IdentityBase, RowViewGroupColumn)

                For Each currentTable As TableView In tableViews

                    For Each currentColumn As ColumnView In CType(currentTable.FilteredInColumns, TableViewFilteredInColumnCollection)
                        If Not currentColumn.IsReferenceColumn Then
                            If currentColumn.AggregationType = AggregationType.Single Then
                                ' Use existing one.
                                If Not columnDictionary.TryGetValue(currentColumn.DefaultIdentity, rowGroupColumn) Then
                                    ' ... Add new row group column for the column.
                                    rowGroupColumn = New RowViewGroupColumn(currentColumn.DefaultIdentity)
                                    columnDictionary.Add(currentColumn.DefaultIdentity, rowGroupColumn)
                                End If

                                rowGroupColumn.AddColumnView(currentColumn)
                            End If
                        End If
                    Next

                Next

                For Each rowValue As KeyValuePair(Of IdentityBase, RowViewGroupColumn) In columnDictionary
                    ' Only identities whose ColumnCount equals the number of tables are kept. For
                    ' example, with two tables a column at 2 of 2 is kept and one at 1 of 2 is
                    ' dropped.
                    If rowValue.Value.ColumnCount = tableViews.Count Then
                        Me._filteredInColumnCollection.Add(rowValue.Value)
                    End If
                Next

            End If

        End Sub

#End Region

#End Region

#End Region

#Region " Connection management "

        ''' <summary>
        ''' The disposal guard called by most public properties; it throws ObjectDisposedException
        ''' once IsDisposed is True.
        ''' </summary>
        Private Sub _updateConnectionStatus()

            If Me.IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If

        End Sub

#End Region

#Region "Equal, Unequal and HashCode methods"

        Public Overloads Shared Operator =(left As RowViewGroup, right As RowViewGroup) As Boolean
            ' Two Nothing operands are equal, and a Nothing left operand equals only a Nothing
            ' right.
            If left Is Nothing Then
                Return right Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Overloads Shared Operator <>(left As RowViewGroup, right As RowViewGroup) As Boolean
            ' Uses the overloaded = above, so the null handling and key rules are the same.
            Return Not left = right
        End Operator

        Public Overrides Function GetHashCode() As Integer
            ' The hash follows the key, as Equals does, so groups equal by key hash the same even
            ' when they wrap different model groups.
            Return Me._key.Value.GetHashCode
        End Function

        ''' <summary>
        ''' A disposed instance is never equal to anything, itself included.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If Me.IsDisposed Then
                Return False
            End If

            Return TypeOf obj Is RowViewGroup AndAlso Me.Equals(CType(obj, RowViewGroup))
        End Function

        Public Overloads Function Equals(obj As RowViewGroup) As Boolean

            If Me.IsDisposed Then
                Return False
            End If

            If obj Is Nothing Then
                Return False
            End If

            ' Groups with different keys are unequal before connection state is checked.
            If Me.Key <> obj.Key Then
                Return False
            End If

            ' IsConnected runs the disposal guard on obj, so comparing with a disposed group
            ' throws ObjectDisposedException.
            If Me.IsConnected <> obj.IsConnected Then
                Return False
            End If

            ' Connected groups with the same key must also belong to an equal ModelView, while two
            ' unconnected groups with the same key are equal.
            If Me.IsConnected OrElse obj.IsConnected Then
                Return Me.ModelView.Equals(obj.ModelView)
            End If

            Return True

        End Function

#End Region

#Region "Disposal"

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me._isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Standard dispose pattern: with disposing True, the group leaves its parent collection
        ''' and drops its references. The disposed flag is set on every call, whatever the path.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)

            If Not Me._isDisposed Then

                If disposing Then

                    If Me._parent IsNot Nothing Then
                        ' Removal happens while _parent is still set and before the fields are
                        ' cleared.
                        Me._parent.Remove(Me)
                    End If

                    ' Dispose Filtered In Columns
                    Me._filteredInColumnCollection = Nothing

                    Me._parent = Nothing
                    Me._modelView = Nothing
                    Me._modelGroup = Nothing

                    ' Dispose Excluded Properties
                    Me._excludedProperties = Nothing

                End If

            End If

            Me._isDisposed = True

        End Sub

        ''' <summary>
        ''' Marks the group as disposed and drops its references without removing it from the parent
        ''' collection. Unlike Dispose, it leaves the included-property set in place.
        ''' </summary>
        Friend Sub ManagedDispose()

            Me._isDisposed = True

            Me._filteredInColumnCollection = Nothing
            Me._parent = Nothing
            Me._modelGroup = Nothing
            Me._modelView = Nothing

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

            Me.Dispose(True)
            ' Follows the standard IDisposable pattern so that no finalizer runs after an explicit
            ' Dispose.
            GC.SuppressFinalize(Me)

        End Sub

#End Region

    End Class

End Namespace
