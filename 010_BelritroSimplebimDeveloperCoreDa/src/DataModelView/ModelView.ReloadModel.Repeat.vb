' Rebuilds this view's tables, classifications and groups from the model while keeping what the
' user had set. It first snapshots the state that must survive: column and row classification
' keys, the captions and states of customized persistent rows, column identities, group keys and,
' on request, each table's row ids. It then resets groups and rows, reapplies the configuration
' and reclassifies. Each snapshot is restored by matching keys against the rebuilt views, and
' entries whose key no longer matches are dropped. Finally it compares old and new row ids for the
' reload event arguments and ends the reload.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    Partial Public MustInherit Class ModelView
        Implements IDisposable
        Implements Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.IWithAppearance3D
        Implements IComparable(Of ModelView)

        ''' <summary>
        ''' collectChangeInfo decides whether row and table differences are computed;
        ''' geometryChanged is only passed through to the event arguments; silent suppresses
        ''' ModelReloaded and ConfigurationChanged but not BeforeModelReload.
        ''' </summary>
        Public Sub ReloadModel(ByVal collectChangeInfo As Boolean, Optional ByVal geometryChanged As Boolean = True, Optional ByVal silent As Boolean = False)

            Dim tableView As TableView = Nothing
            Dim column As ColumnView = Nothing
            Dim rowState As RowViewState = Nothing
            Dim rowView As RowView = Nothing

            ' Paired with EndReload near the end; every step in between runs inside that bracket.
            Me.BeginReload()

            Debug.WriteLine("")

            Dim sw As New Stopwatch
            sw.Start()

            ' Remember the rows of every table to report the changes afterwards
            Dim previousRowIds As New Dictionary(Of Integer, List(Of Integer))
            ' Only in-scope rows are recorded, keyed by the integer TableId, so a row that enters
            ' scope through the reload is reported as added.
            If collectChangeInfo Then
                For Each tableView In Me.TableViews
                    Dim rowIds As New List(Of Integer)
                    previousRowIds.Add(tableView.TableId, rowIds)
                    For Each rowView In tableView.InScopeRows
                        rowIds.Add(rowView.Id)
                    Next
                Next
            End If

            ' The reference is taken before the configuration is reapplied, and this same object
            ' is later passed to Classifier.Classify.
            Dim classification As TableViewClassificationCollection = Me.tableViewClassification

            ' Save the current column and row classification of each table
            Dim savedDefs As New Dictionary(Of TableKey, RowColDefs)
            For Each tableView In Me.TableViews
                ' Keys and identities are stored rather than view objects, because the rows are
                ' reset below and the views are rebuilt.
                Dim defs As New RowColDefs(DirectCast(tableView.ColumnClassification, ColumnViewClassificationCollection).GetColumnKeys(), DirectCast(tableView.RowClassification, RowViewClassificationCollection).GetIdentities())
                savedDefs.Add(tableView.Key, defs)
            Next

            ' Save the row states which must survive the reload
            Dim savedRowStates As New Dictionary(Of Integer, RowViewState)
            For Each tableView In Me.TableViews
                For Each rowView In tableView.InScopeRows
                    ' Only rows that are both customized and persistent are kept, keyed by row id.
                    If rowView.IsCustomized AndAlso rowView.IsPersistent Then
                        rowState = New RowViewState(DirectCast(rowView.Caption.Value, String), rowView.State)
                        savedRowStates.Add(rowView.Id, rowState)
                    End If
                Next
            Next

            ' Save the column identities of each table
            Dim savedColumns As New List(Of ColumnIdentityMap)
            Dim columnMap As ColumnIdentityMap
            For Each tableView In Me.TableViews
                ' Maps each view column key to its underlying column key, so settings can later be
                ' looked up by the model column's identity.
                columnMap = New ColumnIdentityMap(tableView.Table.Key)
                For Each column In tableView.InScopeColumns
                    columnMap.Columns.Add(column.Key, column.Column.Key)
                Next
                savedColumns.Add(columnMap)
            Next

            ' Save the group keys
            Dim inScopeKeys As New List(Of GroupKey)(Me.InScopeGroups.Count)
            Dim filteredKeys As New List(Of GroupKey)(Me.FilteredInGroups.Count)

            For Each group As RowViewGroup In Me.InScopeGroups
                inScopeKeys.Add(group.Key)
                ' Each group is reset after its key is recorded; the groups are re-resolved from
                ' the model by key further down.
                group.Reset()
            Next

            For Each group As RowViewGroup In Me.FilteredInGroups
                filteredKeys.Add(group.Key)
            Next

            ' Iterates a copied list rather than the live TableViews collection.
            Dim tables As New List(Of TableView)(Me.TableViews)
            For Each tableView In tables
                tableView.ResetRows()
            Next

            ' HasPendingChanges is cleared before the event, after the handlers run and after the
            ' rebuild, so neither the handlers nor the configuration steps leave the view marked
            ' as changed.
            Me.HasPendingChanges = False
            Me.pendingRowChanges.Clear()
            Me.NeedsReload = False

            RaiseEvent BeforeModelReload(Me, New EventArgs())

            Me.HasPendingChanges = False
            Me.RefreshColumnClassification()
            Me.ApplyConfiguration(Me.Configuration)
            Me.BuildColumnClassification()
            Me.HasPendingChanges = False

            ' Fresh maps, so no row or column positions from before the reload carry over.
            Me.rowIndexMap = New Dictionary(Of Integer, Integer)
            Me.columnIndexMap = New Dictionary(Of Integer, Integer)

            Me.Classifier.Classify(classification)
            classification.LoadDeltaMap()

            ' Restore the classification of the tables
            For Each pair As KeyValuePair(Of TableKey, RowColDefs) In savedDefs
                ' A table that no longer exists yields Nothing, and its saved definitions are
                ' skipped; applied definitions are cleared to release the saved lists.
                tableView = DirectCast(Me.TableViewIndex.Item(pair.Key), TableView)
                If tableView IsNot Nothing Then
                    DirectCast(tableView.ColumnClassification, ColumnViewClassificationCollection).Reset(pair.Value.ColumnKeys)
                    DirectCast(tableView.RowClassification, RowViewClassificationCollection).Reset(pair.Value.Identities)
                    pair.Value.Clear()
                End If
            Next

            ' Restore the row states
            If savedRowStates.Count > 0 Then
                For Each tableView In Me.TableViews
                    For Each rowView In tableView.InScopeRows
                        ' A saved row gets its caption and state back only if a row with the same
                        ' id is in scope again, for example id 42 before and after; saved states
                        ' that find no match are discarded by the Clear.
                        If savedRowStates.TryGetValue(rowView.Id, rowState) Then
                            rowView.RestoreCaption(rowState.Caption)
                            rowView.State = rowState.State
                        End If
                    Next
                Next
                savedRowStates.Clear()
            End If

            ' Restore the settings of tables and columns
            For Each columnMap In savedColumns
                If Me.TableViews.TryGetTable(columnMap.TableKey, tableView) Then
                    ' Table settings are looked up by table key, but column settings by the
                    ' underlying column identity saved earlier, not by the view column key.
                    tableView.ApplySettings(Me.ViewConfiguration.Settings.Item(columnMap.TableKey))
                    For Each columnPair As KeyValuePair(Of ColumnKey, IdentityKey) In columnMap.Columns
                        If tableView.InScopeColumns.TryGetColumn(columnPair.Key, column) Then
                            column.ApplySettings(Me.ViewConfiguration.Settings.Item(columnPair.Value))
                        End If
                    Next
                End If
            Next

            ' Restore the groups
            Dim modelGroup As RowGroupBase = Nothing
            Dim viewGroup As RowViewGroup = Nothing

            For Each key As GroupKey In inScopeKeys
                ' In-scope groups are resolved first, because filtered-in groups are matched only
                ' among the restored in-scope groups; a filtered group whose model group
                ' disappeared is therefore dropped too.
                If Me.Model.RowGroups.TryGetGroup(key, modelGroup) Then
                    Me.InScopeGroups.Add(modelGroup)
                End If
            Next

            For Each key As GroupKey In filteredKeys
                If Me.InScopeGroups.TryGetGroup(key, viewGroup) Then
                    Me.FilteredInGroups.Add(viewGroup)
                End If
            Next

            ' Collect the change information
            Dim addedTables As New List(Of TableKey)
            Dim removedTables As New List(Of TableKey)
            Dim rowChanges As New List(Of TableRowChanges)
            Dim reloadResults As New List(Of TableViewReloadResult)
            Dim changes As TableRowChanges

            ' Example: previous ids {1,2,3} and current in-scope ids {2,3,4} give existing rows 2
            ' and 3, added row 4 and deleted row 1.
            If collectChangeInfo Then

                For Each tableView In Me.TableViews
                    If previousRowIds.ContainsKey(tableView.TableId) Then
                        changes = New TableRowChanges(tableView.Key)
                        rowChanges.Add(changes)

                        For Each rowView In tableView.InScopeRows
                            If previousRowIds(tableView.TableId).Contains(rowView.Id) Then
                                changes.ExistingRows.Add(rowView.Key)
                            Else
                                changes.AddedRows.Add(rowView.Key)
                            End If
                        Next

                        For Each rowId As Integer In previousRowIds(tableView.TableId)
                            Dim found As Boolean = False
                            For Each rowView In tableView.InScopeRows
                                If rowView.Id = rowId Then
                                    found = True
                                    Exit For
                                End If
                            Next
                            If Not found Then
                                ' The deleted row has no view left, so its key is built from the
                                ' saved id alone.
                                changes.DeletedRows.Add(New RowKey(rowId))
                            End If
                        Next
                    Else
                        ' A table with no snapshot did not exist before the reload and counts as
                        ' added.
                        addedTables.Add(tableView.Key)
                    End If
                Next

                For Each pair As KeyValuePair(Of Integer, List(Of Integer)) In previousRowIds
                    ' Snapshot tables missing from the rebuilt views are reported as removed.
                    If Not Me.TableViews.Contains(pair.Key) Then
                        removedTables.Add(New TableKey(pair.Key))
                    End If
                Next

                For Each changes In rowChanges
                    reloadResults.Add(New TableViewReloadResult(changes))
                Next

            End If

            ' When collectChangeInfo is False, all three lists are empty.
            Dim reloadArgs As New ModelViewReloadEventArgs(addedTables, removedTables, reloadResults, geometryChanged)

            sw.Stop()
            Debug.WriteLine("" & sw.Elapsed.ToString())

            Me.EndReload()
            ' Cleared again after EndReload.
            Me.NeedsReload = False

            ' Handlers receive ModelReloaded before ConfigurationChanged.
            If Not silent Then
                RaiseEvent ModelReloaded(Me, reloadArgs)
                RaiseEvent ConfigurationChanged(Me, New EventArgs())
            End If

        End Sub

    End Class

End Namespace
