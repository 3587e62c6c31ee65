Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView

    ''' <summary>
    ''' This modelview is suitable for two dimensional table views.
    ''' </summary>
    Partial Public MustInherit Class ModelView
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IWithAppearance2D
        Implements IComparable(Of ModelView)

#Region "Privates"
        ' The handlers follow ModelView.EventSuspension.vb's suspension (_suspendedEventsCollected, _modelViewChangeEvents).
#End Region

#Region "Events"

        ''' <summary>
        ''' Event code propagation
        ''' </summary>
        ''' <param name="e"></param>
        Friend Sub OnColumnConverted(e As DataModel.ColumnConvertedEventArgs)
            ' Retrieve the table view
            Dim _tv As TableView = Nothing
            Dim _cv As ColumnView = Nothing
            If Not _inScopeTables.TryGetTable(e.Column.Table, _tv) Then Return
            ' A False result from the update stops here, so no column view is refreshed and no
            ' event is raised.
            If Not _tv.RefreshColumnView(e.Column) Then Return

            ' Retrieve the column view, which RefreshColumnView has just replaced.
            _tv.InScopeColumns.TryGetColumn(e.Column, _cv)

            ' The column view was already refreshed above, so the view stays current even when
            ' this check drops the event. When the property reports suspension but this instance's
            ' flag is not set, the change is neither raised nor queued.
            If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return

            ' Notify that conversion is done.
            Dim _convertArgs As New ColumnViewConvertedEventArgs(_cv, e.ConvertedFrom, e.ConvertedTo)
            ' While suspended, the arguments are queued in the change event for later; otherwise
            ' they are raised at once.
            If IsSuspendedEvents Then
                _modelViewChangeEvents.Add(_convertArgs)
            Else
                RaiseEvent ColumnViewConverted(Me, _convertArgs)
            End If
        End Sub

        ''' <summary>
        ''' The event association to the modelviews.
        ''' </summary>
        ''' <param name="column"></param>
        Private Sub handleColumnTypeChanged(column As DataModel.ColumnBase)
            ' Find the table view that contains the column view
            Dim _tv As TableView = Nothing
            ' Columns of tables outside the scope are ignored.
            If Not InScopeTables.TryGetTable(column.Table, _tv) Then Return

            Dim isInScope As Boolean = _tv.CanCreateColumnView(column)
            Dim isContained As Boolean = _tv.InScopeColumns.Contains(column)

            ' This keeps InScopeColumns in step with IsInScope: a column is added when it is in
            ' scope and missing, and removed by Id when it is out of scope but still held.
            ' Otherwise nothing changes.
            If isInScope Then
                If Not isContained Then _tv.AddColumnView(column)
            ElseIf isContained Then
                _tv.InScopeColumns.Remove(column.KeyValue)
            End If
        End Sub

        Friend Sub OnRowAdded(row As DataModel.Row)
            ' Find the table view that contains the row
            Dim _tv As TableView = InScopeTables.Item(row.Table.KeyValue)
            ' Rows of tables that are not in scope are ignored.
            If _tv IsNot Nothing Then _tv.AddRowView(row)
        End Sub

        Friend Sub OnRowRemoved(val As DataModel.CellValues.ReferenceValue)
            Dim _tv As TableView = InScopeTables.Item(val.TableKeyValue)

            If _tv IsNot Nothing Then _tv.RemoveRowView(val.RowKeyValue)
        End Sub

        ''' <summary>
        ''' Retrieve the modelview and append to the collection.
        ''' </summary>
        ''' <param name="e"></param>
        Friend Sub OnCellValueChanged(e As DataModel.CellValueChangeEventArgs)
            Dim _tv As TableView = Nothing
            Dim cv As ColumnView = Nothing
            Dim rv As RowView = Nothing
            Dim args As CellValueChangeEventArgs = Nothing

            ' Retrieve the table view that contains the cell value.
            If Not InScopeTables.TryGetTable(e.TableKey, _tv) Then Return

            ' Retrieve the scoped column view 
            If Not _tv.InScopeColumns.TryGetColumn(e.ColumnKey, cv) Then Return

            ' Retrieve the scoped row view
            If Not _tv.InScopeRows.TryGetRow(e.RowKey, rv) Then Return

            ' The column view is told about the change before the suspension check, so its state
            ' follows the model even when no event goes out. The call is reached only when the
            ' table, the column and the row are all in scope.
            cv.OnCellValueChange(e)

            If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return

            ' The arguments carry whether the row view is filtered in next to the model change.
            args = New CellValueChangeEventArgs(e, rv.IsFilteredIn)

            If IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent CellValueChanged(Me, args)
            End If
        End Sub


        Friend Sub modelview_rowgroupnamechanged(e As DataModel.RowGroupNameChangedEventArgs)
            ' The suspension check comes before the group lookup, so a dropped event costs no
            ' lookup.
            If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return

            ' Retrieve the group view and create a new event argument.
            Dim gv As RowViewGroup = Nothing
            If Not InScopeGroups.TryGetGroup(e.Group, gv) Then Return
            Dim args As New RowViewGroupNameChangedEventArgs(e.OldName, gv)

            If IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent RowViewGroupNameChanged(Me, args)
            End If
        End Sub

        Friend Sub modelview_rowgroupclassificationchanged(e As DataModel.RowGroupClassificationChangedEventArgs)
            If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return

            ' Retrieve the group view and create a new event argument.
            Dim gv As RowViewGroup = Nothing
            If Not InScopeGroups.TryGetGroup(e.Group, gv) Then Return
            Dim args As New RowViewGroupClassificationChangedEventArgs(e.OldClassification, gv)

            If IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent RowViewGroupClassificationChanged(Me, args)
            End If
        End Sub

        Friend Sub modelview_rowgroupPropertyvaluechanged(e As DataModel.RowGroupPropertyValueChangeEventArgs)
            If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return

            ' Retrieve the group view and create a new event argument.
            Dim gv As RowViewGroup = Nothing
            If Not InScopeGroups.TryGetGroup(e.Group, gv) Then Return
            Dim args As New RowViewGroupPropertyValueChangeEventArgs(gv, e.Property, e.OldValue)

            If IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent RowViewGroupPropertyValueChanged(Me, args)
            End If
        End Sub

        Friend Sub ModelView_RowGroupRuleChanged(e As DataModel.RowGroupRuleChangedEventArgs)
            If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return

            ' Retrieve the group view and create a new event argument.
            Dim gv As RowViewGroup = Nothing
            If Not InScopeGroups.TryGetGroup(e.Group, gv) Then Return
            Dim args As New RowViewGroupRuleChangedEventArgs(gv)

            If IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent RowViewGroupRuleChanged(Me, args)
            End If
        End Sub

        Friend Sub OnRowGroupReplaced(e As DataModel.RowGroupReplacedEventArgs)
            ' Retrieve the group view and attach the new group.
            Dim gv As RowViewGroup = Nothing
            ' The group view is matched by key and bound to the new group object. A replacement
            ' raises no view event.
            If Not InScopeGroups.TryGetGroup(e.Group.Key, gv) Then Return
            gv.SetModelGroup(e.Group)

        End Sub

        ''' <summary>
        ''' Removing a group raises no view event.
        ''' </summary>
        Friend Sub OnRowGroupRemoved(e As DataModel.RowGroupRemovedEventArgs)
            ' Remove the row group.
            InScopeGroups.Remove(e.Key)
        End Sub

        Friend Sub ModelView_RowGroupRowsChanged(e As DataModel.RowGroupRowsChangedEventArgsBase)
            Dim gv As RowViewGroup = Nothing
            Dim rows As RowViewCollection = Nothing
            Dim type As RowViewGroupChangeType = RowViewGroupChangeType.Unknown

            If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return

            ' Retrieve the rowview group 
            If Not InScopeGroups.TryGetGroup(e.Group, gv) Then Return

            ' An empty group is reported as Cleared with an empty row collection, whatever the
            ' event subtype. This case also skips the in-scope row filtering.
            If e.Group.Rows.Count = 0 Then
                ' The group has no rows left.
                rows = New RowViewCollection
                type = RowViewGroupChangeType.Cleared
            Else
                ' Retrieve the set of involved rows.
                rows = GetInScopeRowCollection(e.Rows)
                ' If none of the changed rows is in scope, nothing is raised.
                If rows.Count <= 0 Then Return

                ' Determine the change type.
                If TypeOf e Is Belritro.Simplebim.Developer.Core.DataCube.DataModel.RowGroupRowsAddedEventArgs Then
                    type = RowViewGroupChangeType.Added
                ElseIf TypeOf e Is Belritro.Simplebim.Developer.Core.DataCube.DataModel.RowGroupRowsRemovedEventArgs Then
                    type = RowViewGroupChangeType.Removed
                ElseIf TypeOf e Is Belritro.Simplebim.Developer.Core.DataCube.DataModel.RowGroupRowsClearedEventArgs Then
                    type = RowViewGroupChangeType.Cleared
                ElseIf TypeOf e Is Belritro.Simplebim.Developer.Core.DataCube.DataModel.RowGroupRowsSetEventArgs Then
                    type = RowViewGroupChangeType.[Set]
                End If
            End If

            ' An event subtype not listed above leaves the type Unknown, and the change is
            ' dropped.
            If type = RowViewGroupChangeType.Unknown Then Return

            ' Raise the event.
            Dim args As New RowViewGroupRowsChangedEventArgs(gv, type, rows)
            If IsSuspendedEvents Then
                _modelViewChangeEvents.Add(args)
            Else
                RaiseEvent RowViewGroupRowsChanged(Me, args)
            End If
        End Sub

#End Region

    End Class

End Namespace
