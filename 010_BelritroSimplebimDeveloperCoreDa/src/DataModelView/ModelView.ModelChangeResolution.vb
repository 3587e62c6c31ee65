' Keeps a model view's lookups in step with its model. LoadModel swaps in a new model, rebuilds
' every table, group and row collection, and creates the table views. It then indexes in-scope
' rows by the actor keys in their reference geometry, between two overridable hooks. The Friend
' handlers react to table, object, classification and column changes by removing views, or by
' re-checking whether a table's rows or a column's view should exist. OnModelChange passes
' whole-model changes to an overridable resolver. The handlers read InScopeTables, which LoadModel
' creates.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' Represents abstract ModelView - maintains a Model, allows for tables/grouing/filtering/data
    ''' selection ...
    ''' </summary>
    Partial Public MustInherit Class ModelView
        Implements IDisposable
        Implements ReferenceGeometry.IWithAppearance3D
        Implements IComparable(Of ModelView)

#Region "Fields"

        ''' <summary>
        ''' Integer-to-Integer lookup, replaced with an empty dictionary on every model load.
        ''' </summary>
        Private _tablePositions As Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' Integer-to-Integer lookup, also replaced with an empty dictionary on every model load.
        ''' </summary>
        Private _rowPositions As Dictionary(Of Integer, Integer)

#End Region

#Region "Methods"

#Region "Model maintenance"
        ''' <summary>
        ''' Overridable hook that LoadModel calls before the new model replaces the old one; it is
        ''' empty here.
        ''' </summary>
        Protected Overridable Sub BeforeReloadModel()

        End Sub

        ''' <summary>
        ''' Overridable hook that LoadModel calls after all row keys have been indexed, so overrides
        ''' see the complete Rows lookup.
        ''' </summary>
        Protected Overridable Sub AfterReloadModel()

        End Sub

        Private Sub LoadModel(ByVal newModel As DataModel.Model)
            Dim key As ActorKey = Nothing
            Dim modelTable As DataModel.Table = Nothing
            Dim classification As ClassificationBase = Nothing
            Dim view As TableView = Nothing
            Dim row As RowView

            ' When this activation check reports true, loading returns before either hook runs,
            ' leaving the previous model and its lookups untouched.
            If ActivationManager.Instance.IsActivated(688) Then
                Return
            End If

            BeforeReloadModel()
            _model = newModel
            ' Read after the model is set, so the cached key belongs to the new model.
            myModelKey = Model.Key.Value
            ' Every lookup is rebuilt from scratch before the table views are created, so no table, group or
            ' actor from the old model survives the reload.
            _inScopeTables = New ModelViewInscopeTableCollection(Me, newModel.Tables.Count)
            _filteredInTables = New ModelViewFilteredInTableCollection(Me)
            _tableClassifications = New TableViewClassificationCollection(Me)

            _tablePositions = New Dictionary(Of Integer, Integer)
            _rowPositions = New Dictionary(Of Integer, Integer)

            _inScopeGroups = New ModelViewInScopeGroupCollection(Me)
            _filteredInGroups = New ModelViewFilteredInGroupCollection(Me)
            ' Maps each actor key to the single row view that first claims it in the loop below.
            Rows = New Dictionary(Of ActorKey, RowView)

            ' The table views are created from the model's tables (GetNewTable), as TableView creates its
            ' column and row views.
            CreateTableViews()

            ' Reset before any InsertRow call, so counting starts again for the new model.
            RowCounter = 0

            ' Views are visited in table order, so the first referenced row holding a key
            ' keeps it.
            For Each view In _inScopeTables
                For Each row In view.InScopeRows
                    ' Rows without actors have no keys to index and are skipped.
                    If row.ModelRow.HasActors Then
                        For Each key In row.ModelRow.ReferenceGeometry.ActorKeys
                            ' Duplicate keys are ignored. If two tables' rows both carry key K,
                            ' only the first row visited maps to K.
                            If Not Rows.ContainsKey(key) Then
                                InsertRow(key, row)
                            End If
                        Next
                    End If
                Next
            Next

            AfterReloadModel()
        End Sub

        ''' <summary>
        ''' Resolves changes in the <paramref name="e">Model</paramref> after a call to the ModelView.BeginChange method
        ''' </summary>
        Friend Sub OnModelChange(ByVal e As DataModel.ModelChangeEventArgs)
            ' Hands a new event-args object, built from e, to the overridable resolver, which does
            ' nothing in this class.
            ResolveModelChangeDependencies(New DataModel.ModelChangeEventArgs(e))
        End Sub

        Protected Overridable Sub ResolveModelChangeDependencies(ByVal e As DataModel.ModelChangeEventArgs)

        End Sub

#End Region

#Region "Inscope table collection handling"
        ''' <summary>
        ''' Resolves the table to its view first. A table that has no view causes no change.
        ''' </summary>
        Friend Sub OnRemovingTable(ByVal modelTable As DataModel.Table)
            Dim view As TableView = Nothing
            view = GetView(modelTable)
            If view IsNot Nothing Then
                InScopeTables.Remove(view.KeyValue)
            End If
        End Sub

        ''' <summary>
        ''' Removes by key directly, with no view lookup.
        ''' </summary>
        Friend Sub OnRemovingTable(ByVal key As TableKey)
            InScopeTables.Remove(key.Value)
        End Sub

        ''' <summary>
        ''' This handler and the three below ignore their actor or classification argument; each
        ''' only re-checks the affected table's scope and rows.
        ''' </summary>
        Friend Sub OnAddingObject(ByVal modelTable As DataModel.Table, ByVal actor As IdentityBase)
            RefreshInscopeTable(modelTable)
        End Sub

        'Changed
        Friend Sub OnChangingObject(ByVal modelTable As DataModel.Table, ByVal actor As IdentityBase)
            RefreshInscopeTable(modelTable)
        End Sub

        Friend Sub OnApplyingClassification(ByVal modelTable As DataModel.Table, ByVal classification As ClassificationBase)
            RefreshInscopeTable(modelTable)
        End Sub

        'Changed
        Friend Sub OnChangingClassification(ByVal modelTable As DataModel.Table, ByVal classification As ClassificationBase)
            RefreshInscopeTable(modelTable)
        End Sub

        Private Sub RefreshInscopeTable(ByVal modelTable As DataModel.Table)
            Dim view As TableView = Nothing

            ' Scope and rows are re-checked only when this activation check reports true;
            ' otherwise nothing changes.
            If ActivationManager.Instance.IsActivated(692) Then
                view = GetView(modelTable)

                If InScopeTables.Contains(modelTable.KeyValue) Then
                    If view IsNot Nothing Then
                        ' Works on the view stored in InScopeTables for this key, not on the one
                        ' returned by GetView.
                        view = InScopeTables(modelTable.KeyValue)
                        ' Rows are refreshed only when a view's materialized state no longer
                        ' matches whether it is in scope. A view with rows that dropped out is
                        ' refreshed with False, and a view without rows that came into scope is
                        ' refreshed with True.
                        If view.HasRows Then
                            If Not TableFilteringAllows(view) Then
                                RefreshRowItems(view, False)
                            End If
                        Else
                            If TableFilteringAllows(view) Then
                                RefreshRowItems(view, True)
                            End If
                        End If
                    Else
                        ' A key that is listed in scope but has no view is dropped from
                        ' InScopeTables.
                        InScopeTables.Remove(modelTable.KeyValue)
                    End If
                Else
                    If view IsNot Nothing Then
                        InScopeTables.Remove(view.KeyValue)
                    End If
                End If
            End If
        End Sub

#End Region

#Region "Inscope column management"

        Friend Sub OnAddingColumn(ByVal column As DataModel.ColumnBase)
            Dim view As TableView = Nothing
            ' The column's owning table selects the view, and the view is only changed when the
            ' lookup returns one.
            view = InScopeTables(column.Table.KeyValue)
            If view IsNot Nothing Then
                view.AddColumnView(column)
            End If
        End Sub

        Friend Sub OnChangingColumn(ByVal tblKey As TableKey, ByVal colKey As ColumnKey)
            Dim cv As ColumnView = Nothing
            Dim tv As TableView = Nothing
            ' Drops the column view when both the table and the column are found in scope; if
            ' either is missing, nothing happens. The column view is not created again here.
            If InScopeTables.TryGetTable(tblKey.Value, tv) Then
                If tv.InScopeColumns.TryGetColumn(colKey.Value, cv) Then
                    tv.InScopeColumns.Remove(colKey.Value)
                End If
            End If
        End Sub

        Friend Sub OnRemovingColumn(ByVal column As DataModel.ColumnBase, ByVal actor As IdentityBase)
            RefreshInscopeColumn(column)
        End Sub

        Friend Sub OnChangingColumn(ByVal column As DataModel.ColumnBase, ByVal actor As IdentityBase)
            RefreshInscopeColumn(column)
        End Sub

        Friend Sub OnInsertingColumn(ByVal column As DataModel.ColumnBase, ByVal actor As ClassificationBase)
            RefreshInscopeColumn(column)
        End Sub

        Friend Sub OnChangingColumn(ByVal column As DataModel.ColumnBase, ByVal actor As ClassificationBase)
            RefreshInscopeColumn(column)
        End Sub


        ''' <summary>
        ''' The removing, changing and inserting column handlers all use this to bring the column's
        ''' view in line with CanCreateColumnView.
        ''' </summary>
        Private Sub RefreshInscopeColumn(ByVal column As DataModel.ColumnBase)
            Dim shouldShow As Boolean
            Dim view As TableView = Nothing
            Dim isShown As Boolean

            If InScopeTables.TryGetTable(column.Table, view) Then
                shouldShow = view.CanCreateColumnView(column)
                isShown = view.InScopeColumns.Contains(column)

                ' Only a mismatch acts. shouldShow True with isShown False adds the view, and
                ' False with True removes it. Matching states leave it as is, so repeated calls
                ' add no duplicates.
                If shouldShow AndAlso Not isShown Then
                    view.AddColumnView(column)
                ElseIf Not shouldShow AndAlso isShown Then
                    view.InScopeColumns.Remove(column.KeyValue)
                End If
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
