' Keeps the per-table include/exclude status in step with change events from the model view. Every
' event handler here forwards to HandleModelViewChanged, which either reloads everything or sends
' each event to an incremental handler, and then raises ModelViewChanged. When rows gain one of
' the three decision classifications, not-decided-yet rows across all tracked tables may flip, and
' ResolveContainersAndModels runs once after the whole batch. Column events update or reload
' column entries in the TableViewIncludeStatus that _tableIncludeExcludeStatusDictionary stores
' under each table's integer key.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Partial Public Class IncludeExcludeEngine

#Region "Model View Changed Handling"

    ''' <summary>
    ''' Each handler below only passes its event args on. HandleModelViewChanged chooses by args
    ''' type between an incremental update and a full Load.
    ''' </summary>
    Private Sub _modelView_CellValueChanged(sender As DataModelView.ModelView, e As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.CellValueChangeEventArgs)
        HandleModelViewChanged(e)
    End Sub

    ''' <summary>
    ''' Unless its args type is one of the ten types tested in HandleModelViewChanged, an event like
    ''' this leads to a full Load rather than an incremental update.
    ''' </summary>
    Private Sub _modelView_RowViewGroupNameChanged(sender As DataModelView.ModelView, e As RowViewGroupNameChangedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewGroupClassificationChanged(sender As DataModelView.ModelView, e As RowViewGroupClassificationChangedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewGroupFilteredInCleared(sender As DataModelView.ModelView, e As RowViewGroupFilteredInClearedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    ''' <summary>
    ''' Removals arrive as RowViewClassificationEventArgs. On the incremental path only args with
    ''' ClassificationWasAdded set are acted on, so a removal changes no include state there, though
    ''' ModelViewChanged is still raised.
    ''' </summary>
    Private Sub _modelView_RowClassificationRemoved(source As DataModelView.ModelView, e As RowViewClassificationEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewAppearance3DOverrideChanged(sender As DataModelView.ModelView, e As RowViewAppearance3DOverrideEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewAppearance2DOverrideChanged(sender As DataModelView.ModelView, e As RowViewAppearance2DOverrideEventArgs)
        HandleModelViewChanged(e)
    End Sub

    ''' <summary>
    ''' RowViewGroupRowsChangedEventArgs is in the incremental list, so this event goes to
    ''' HandleRowViewGroupRowsChanged unless another event in the same batch forces a reload.
    ''' </summary>
    Private Sub _modelView_RowViewGroupRowsChanged(sender As DataModelView.ModelView, e As RowViewGroupRowsChangedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewGroupsCleared(sender As DataModelView.ModelView, e As RowViewGroupsClearedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_TableClassificationAdded(source As DataModelView.ModelView, e As TableViewClassificationEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_TableClassificationRemoved(source As DataModelView.ModelView, e As TableViewClassificationEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_TableViewAdded(source As DataModelView.ModelView, e As TableViewAddedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_TableViewRemoved(source As DataModelView.ModelView, e As TableViewRemovedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_ColumnViewConverted(sender As DataModelView.ModelView, e As ColumnViewConvertedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewGroupPropertyValueChanged(sender As DataModelView.ModelView, e As RowViewGroupPropertyValueChangeEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewGroupRuleChanged(sender As DataModelView.ModelView, e As RowViewGroupRuleChangedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    ''' <summary>
    ''' Plain EventArgs matches none of the incremental types, so a reference geometry change always
    ''' causes a full Load when the engine is on.
    ''' </summary>
    Private Sub _modelView_ReferenceGeometryChanged(source As DataModelView.ModelView, e As EventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewGroupCollectRowsFromChildGroupsChanged(sender As DataModelView.ModelView, e As RowViewGroupCollectRowsFromChildGroupsChangedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_TableDefaultColumnChanged(source As DataModelView.ModelView, e As TableViewDefaultColumnChangedEventArgs)
        HandleModelViewChanged(e)
    End Sub

    ''' <summary>
    ''' Wraps a single event in a one-element array (upper bound 0), so single events and batches
    ''' share one code path.
    ''' </summary>
    Private Sub HandleModelViewChanged(arg As EventArgs)
        Dim args = New EventArgs(0) {}
        args(0) = arg
        HandleModelViewChanged(args)
    End Sub

    Private Sub HandleModelViewChanged(args As IEnumerable(Of EventArgs))
        Dim resolveContainers As Boolean = False
        ' When the engine is off, no include state is touched, but listeners still receive
        ' ModelViewChanged.
        If IsOn Then
            Dim mustLoad As Boolean = False
            For Each e As EventArgs In args
                ' One event outside these ten types is enough to reload the whole batch. All
                ' per-event handlers are then skipped, including those for listed events: a batch
                ' of CellValueChange plus TableViewAdded ends in Load(Guid.Empty) only.
                If Not TypeOf e Is RowViewClassificationEventArgs AndAlso
                    Not TypeOf e Is ColumnViewClassificationEventArgs AndAlso
                    Not TypeOf e Is ColumnViewAddedEventArgs AndAlso
                    Not TypeOf e Is ColumnViewRemovedEventArgs AndAlso
                    Not TypeOf e Is RowViewAddedEventArgs AndAlso
                    Not TypeOf e Is RowViewGroupAddedEventArgs AndAlso
                    Not TypeOf e Is RowViewGroupRemovedEventArgs AndAlso
                    Not TypeOf e Is RowViewGroupRowsChangedEventArgs AndAlso
                    Not TypeOf e Is RowViewGroupFilteredInStatusChangedEventArgs AndAlso
                    Not TypeOf e Is CellValueChangeEventArgs Then
                    mustLoad = True
                    Exit For
                End If
            Next e

            If mustLoad Then
                Load(Guid.Empty)
            Else
                ' Events are dispatched in batch order, so a later event sees the state left by
                ' earlier ones.
                For Each e As EventArgs In args
                    ' Only additions are passed on. Each handler result is ORed into
                    ' resolveContainers, so one True is enough to request resolution.
                    If TypeOf e Is RowViewClassificationEventArgs Then
                        Dim re As RowViewClassificationEventArgs = e
                        If re.ClassificationWasAdded Then
                            Dim resolveContainersForThisOne As Boolean = HandleRowViewClassificationAdded(re)
                            If resolveContainersForThisOne Then
                                resolveContainers = True
                            End If
                        End If
                    ElseIf TypeOf e Is ColumnViewClassificationEventArgs Then
                        HandleColumnViewClassificationChanged(e)
                    ElseIf TypeOf e Is ColumnViewAddedEventArgs Then
                        HandleColumnViewAdded(e)
                    ElseIf TypeOf e Is ColumnViewRemovedEventArgs Then
                        HandleColumnViewRemoved(e)
                    ElseIf TypeOf e Is RowViewAddedEventArgs Then
                        HandleRowViewAdded(e)
                    ElseIf TypeOf e Is RowViewRemovedEventArgs Then
                        HandleRowViewRemoved(e)
                    ElseIf TypeOf e Is RowViewGroupAddedEventArgs Then
                        HandleRowViewGroupAdded(e)
                    ElseIf TypeOf e Is RowViewGroupRemovedEventArgs Then
                        HandleRowViewGroupRemoved(e)
                    ElseIf TypeOf e Is RowViewGroupRowsChangedEventArgs Then
                        HandleRowViewGroupRowsChanged(e)
                    ElseIf TypeOf e Is RowViewGroupFilteredInStatusChangedEventArgs Then
                        HandleRowViewGroupFilteredInStatusChanged(e)
                    ElseIf TypeOf e Is CellValueChangeEventArgs Then
                        HandleCellValueChanged(e)
                    End If
                Next e
                ' Container resolution runs at most once per batch, after every event is applied,
                ' not once per classification change.
                If resolveContainers Then
                    ResolveContainersAndModels(True)
                End If
            End If

        End If

        ' Raised on every path (off, reloaded or incremental) and always carries the original
        ' args.
        RaiseEvent ModelViewChanged(Me, New ModelViewChangeEventArgs(args))
    End Sub

#End Region 'Model View Changed Handling

#Region "Model View Changed - Row Classification Changes"
    ''' <summary>
    ''' Returns True when a stored row status flipped and containers and models must be resolved
    ''' again. It also raises RowViewIncludeStatusChanged for each group of flipped rows.
    ''' </summary>
    Private Function HandleRowViewClassificationAdded(e As RowViewClassificationEventArgs) As Boolean
        Dim resolveContainers As Boolean = False
        ' While _resolvingContainers is set, additions are ignored and no further resolution is
        ' requested.
        If _resolvingContainers Then
            Return False
        End If
        Dim classificationKey = e.Classification.Key
        ' Only the included, excluded and not-decided-yet keys affect inclusion; any other
        ' classification leaves the state unchanged.
        If Not classificationKey = IncludedClassificationKey AndAlso
            Not classificationKey = ExcludedClassificationKey AndAlso
            Not classificationKey = NotDecidedYetClassificationKey Then
            Return False
        End If

        Dim removedRows As New RowViewCollection
        Dim changedTables As New TableViewCollection

        ' The old flags are kept before they are recomputed, so only a transition (none to some
        ' included rows, or back) triggers the sweep over all tables.
        Dim containedIncluded = _modelViewHasRowsWithIncludedClassification
        Dim containedExcluded = _modelViewHasRowsWithExcludedClassification
        _modelViewHasRowsWithIncludedClassification = ModelView.HasClassifiedRows(
            IncludedClassificationKey)
        _modelViewHasRowsWithExcludedClassification = ModelView.HasClassifiedRows(
            ExcludedClassificationKey)

        ' Example: the first row gains the included classification. Every in-scope not-decided-yet
        ' row outside e.Rows, in every tracked table, is then set to not included.
        If Not containedIncluded AndAlso
            _modelViewHasRowsWithIncludedClassification Then
            ' The model view now has rows with included classification. So we can exclude
            ' all rows that do not have the included classification.
            For Each pair As KeyValuePair(Of Integer, TableViewIncludeStatus) In _tableIncludeExcludeStatusDictionary
                Dim tv As TableView = pair.Value.TableView
                For Each rowView As RowView In tv.InScopeRows
                    ' Rows in e.Rows are skipped here because the second pass below resolves them
                    ' one by one.
                    If Not e.Rows.Contains(rowView) Then
                        If tv.RowClassifications.HasClassification(NotDecidedYetClassification(Cube), rowView) Then
                            ' The row has been affected AND has not just been classified with not decided yet,
                            ' so it can affect the inclusion status of the table view.
                            Dim statusChanged As Boolean = pair.Value.SetIsIncludedElementRow(rowView, False)
                            ' Only rows whose stored status actually flipped are collected and
                            ' reported. Their tables are gathered once each for the event.
                            If statusChanged Then
                                removedRows.Add(rowView)
                                If Not changedTables.Contains(rowView.Table) Then
                                    changedTables.Add(rowView.Table)
                                End If
                            End If
                        End If
                    End If
                Next rowView
            Next pair
            If removedRows.Count > 0 Then
                resolveContainers = True
                RaiseRowViewIncludeStatusChanged(Me, New RowViewIncludeStatusChangedEventArgs(removedRows, changedTables, False))
            End If
        ElseIf Not _modelViewHasRowsWithIncludedClassification AndAlso
            containedIncluded Then
            ' The model view has no rows with included classification. So we can include
            ' all rows that do not have the included classification.
            For Each pair As KeyValuePair(Of Integer, TableViewIncludeStatus) In _tableIncludeExcludeStatusDictionary
                ' Reverse transition: the last included row has lost its classification, so the
                ' same not-decided-yet rows are set to included. The event is raised with True.
                Dim tv As TableView = pair.Value.TableView

                For Each rowView As RowView In tv.InScopeRows
                    If Not e.Rows.Contains(rowView) Then
                        If tv.RowClassifications.HasClassification(NotDecidedYetClassification(Cube), rowView) Then
                            ' The row has been affected AND has not just been classified with not decided yet,
                            ' so it can affect the inclusion status of the table view.
                            Dim statusChanged As Boolean = pair.Value.SetIsIncludedElementRow(rowView, True)
                            If statusChanged Then
                                removedRows.Add(rowView)
                                If Not changedTables.Contains(rowView.Table) Then
                                    changedTables.Add(rowView.Table)
                                End If
                            End If
                        End If
                    End If
                Next rowView
            Next pair
            If removedRows.Count > 0 Then
                resolveContainers = True
                RaiseRowViewIncludeStatusChanged(Me, New RowViewIncludeStatusChangedEventArgs(removedRows, changedTables, True))
            End If
        End If


        ' Second pass: each row in e.Rows is resolved again and compared with its stored status.
        ' changedTables is renewed so this event reports only its own tables.
        Dim newlyIncludedRows As New RowViewCollection
        changedTables = New TableViewCollection
        Dim isIncluded As Boolean
        ' Now check if there are rows that should now be included:
        For Each rowView As RowView In e.Rows
            Dim tableStatus As TableViewIncludeStatus = Nothing
            ' Rows whose table has no entry in the dictionary are skipped.
            If _tableIncludeExcludeStatusDictionary.TryGetValue(rowView.Table.Key.Value, tableStatus) Then
                Dim statusWasIncluded As Boolean = tableStatus.IsIncludedElementRow(rowView)
                ' ResolveIsIncludedElementRow gives the status the row should now have. Only a
                ' difference from the stored value is written back and reported.
                isIncluded = ResolveIsIncludedElementRow(rowView)

                If (statusWasIncluded <> isIncluded) Then
                    tableStatus.SetIsIncludedElementRow(rowView, isIncluded)
                    newlyIncludedRows.Add(rowView)
                    If Not changedTables.Contains(rowView.Table) Then
                        changedTables.Add(rowView.Table)
                    End If
                End If
            End If
        Next rowView

        If newlyIncludedRows.Count > 0 Then
            resolveContainers = True
            ' The flag passed here is isIncluded as left by the last tracked row in e.Rows,
            ' whether or not that row changed.
            RaiseRowViewIncludeStatusChanged(Me, New RowViewIncludeStatusChangedEventArgs(newlyIncludedRows, changedTables, isIncluded))
        End If
        Return resolveContainers
    End Function

#End Region 'Model View Changed - Row Classification Changes

#Region "Model View Changed - Column Classification Changes"


    ''' <summary>
    ''' Sets column inclusion from e.ClassificationWasAdded for every column of a tracked table.
    ''' Then it raises ColumnViewIncludeStatusChanged once for the whole set.
    ''' </summary>
    Private Sub HandleColumnViewClassificationChanged(e As ColumnViewClassificationEventArgs)
        Dim columnView As ColumnView
        Dim changedColumns As ColumnViewCollection
        Dim tableStatus As TableViewIncludeStatus = Nothing
        ' Only the included classification (the one IncludeColumnView adds) controls column inclusion. Adding it includes the
        ' columns and removing it excludes them.
        If e.Classification.Key = IncludedClassification(Cube).Key Then
            changedColumns = New ColumnViewCollection
            Dim changedTables As New List(Of TableView)
            ' SetIsIncludedColumn's result isn't checked, so every column of a tracked table is
            ' reported even if its status didn't change. Columns of untracked tables are skipped.
            For Each columnView In e.Columns
                If _tableIncludeExcludeStatusDictionary.TryGetValue(columnView.Table.Key.Value, tableStatus) Then
                    tableStatus.SetIsIncludedColumn(columnView, e.ClassificationWasAdded)
                    changedColumns.Add(columnView)
                    If Not changedTables.Contains(columnView.Table) Then
                        changedTables.Add(columnView.Table)
                    End If
                End If
            Next columnView
            If changedColumns.Count > 0 Then
                RaiseColumnViewIncludeStatusChanged(Me, New ColumnViewIncludeStatusChangedEventArgs(changedColumns, changedTables, e.ClassificationWasAdded))
            End If
        End If
    End Sub

#End Region 'Model View Changed - Column Classification Changes

#Region "Model View Changed - Columns Added or Removed"

    ''' <summary>
    ''' A new column is loaded into its table's status only when that table is already tracked;
    ''' otherwise the event is ignored.
    ''' </summary>
    Private Sub HandleColumnViewAdded(e As ColumnViewAddedEventArgs)
        Dim Status As TableViewIncludeStatus = Nothing
        If _tableIncludeExcludeStatusDictionary.TryGetValue(e.TableKey.Value, Status) Then
            Status.LoadColumn(e.ColumnKey)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors HandleColumnViewAdded: the column entry is unloaded only for a tracked table.
    ''' </summary>
    Private Sub HandleColumnViewRemoved(e As ColumnViewRemovedEventArgs)
        Dim Status As TableViewIncludeStatus = Nothing
        If _tableIncludeExcludeStatusDictionary.TryGetValue(e.TableKey.Value, Status) Then
            Status.UnloadColumn(e.ColumnKey)
        End If
    End Sub

#End Region 'Model View Changed - Columns Added or Removed

End Class
