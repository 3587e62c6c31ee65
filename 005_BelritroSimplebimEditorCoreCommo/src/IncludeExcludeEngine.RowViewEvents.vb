Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Attributes
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Editor.Core.Common.Visualization

Partial Public Class IncludeExcludeEngine

#Region "Shared fields"
#End Region

#Region "Instance fields"

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Event handler for new rows loaded into the MV. Rows that are added as <see cref="RowView"/> after the engine is 
    ''' created, and therefore are not known to it, must be reflected into the engine's internal state.
    ''' </summary>
    ''' <param name="e">
    ''' A <see cref="RowViewAddedEventArgs"/> object containing the affected <see cref="RowView" />.
    ''' </param>
    Private Sub HandleRowViewAdded(e As RowViewAddedEventArgs)
        Dim statusObj As TableViewIncludeStatus = Nothing
        ' Rows of tables without an entry in the status dictionary are ignored, and no
        ' resolution runs for them.
        If _tableIncludeExcludeStatusDictionary.TryGetValue(e.TableKey.Value, statusObj) Then
            statusObj.LoadRow(e.RowKey)
            ' Resolution runs once per added row, so loading n rows resolves n times. Group
            ' events rely on these per-row events instead of resolving themselves.
            ResolveContainersAndModels(True)
        End If
    End Sub

    ''' <summary>
    ''' Event handler for unloaded rows from the MV. Rows that are added as <see cref="RowView"/> after the engine is 
    ''' created, and therefore are not known to it, must be reflected into the engine's internal state.
    ''' </summary>
    ''' <param name="e">
    ''' A <see cref="RowViewRemovedEventArgs"/> object containing the affected <see cref="RowView" />.
    ''' </param>
    Private Sub HandleRowViewRemoved(e As RowViewRemovedEventArgs)
        Dim statusObj As TableViewIncludeStatus = Nothing
        If _tableIncludeExcludeStatusDictionary.TryGetValue(e.TableKey.Value, statusObj) Then
            statusObj.UnloadRow(e.RowKey)
            ' The row is unloaded from its table status before resolution, so the resolved
            ' containers and models no longer see it.
            ResolveContainersAndModels(True)
        End If
    End Sub

    ''' <summary>
    ''' Event handler for RowViewGroupAdded event. Rows that are added as <see cref="RowView"/> after the engine is 
    ''' created, and therefore are not known to it, must be reflected into the engine's internal state.
    ''' </summary>
    ''' <param name="e">
    ''' A <see cref="RowViewGroupAddedEventArgs"/> object containing the affected <see cref="RowViewGroup" />.
    ''' </param>
    Private Sub HandleRowViewGroupAdded(e As RowViewGroupAddedEventArgs)
        '' does not need to be handled as it will be added via the RowViewAdded events of the underlying rows
    End Sub

    ''' <summary>
    ''' Event handler for RowViewGroupRemoved events. Rows that are added as <see cref="RowView"/> after the engine is 
    ''' created, and therefore are not known to it, must be reflected into the engine's internal state.
    ''' </summary>
    ''' <param name="e">
    ''' A <see cref="RowViewGroupRemovedEventArgs"/> object containing the affected <see cref="RowViewGroup" />.
    ''' </param>
    Private Sub HandleRowViewGroupRemoved(e As RowViewGroupRemovedEventArgs)
        '' does not need to be handled as it will be removed via the RowViewRemoved events of the underlying rows
    End Sub

    ''' <summary>
    ''' Event handler for RowViewGroupRowsChanged events.
    ''' </summary>
    ''' <param name="e">
    ''' A <see cref="RowViewGroupRowsChangedEventArgs"/> object containing the affected <see cref="RowViewGroup" />.
    ''' </param>
    Private Sub HandleRowViewGroupRowsChanged(e As RowViewGroupRowsChangedEventArgs)
        '' does not need to be handled as it will just be a subset of the removed and added rows
    End Sub

    ''' <summary>
    ''' Event handler for RowViewGroupFilteredInStatusChanged events.
    ''' </summary>
    ''' <param name="e">
    ''' A <see cref="RowViewGroupFilteredInStatusChangedEventArgs"/> object containing the affected <see cref="RowViewGroup" />.
    ''' </param>
    Private Sub HandleRowViewGroupFilteredInStatusChanged(e As RowViewGroupFilteredInStatusChangedEventArgs)
        ' do not handle this situation as it is just a shortcut for the filter status change
    End Sub

    ''' <summary>
    ''' Event Handler handling the change of a cell value. This normally indicates that an attribute value has changed, which then
    ''' normally affects the mapping of the model to the data cube, and therefore the internal resolution of the mapping collections.
    ''' </summary>
    ''' <param name="e">
    ''' A <see cref="DataModelView.CellValueChangeEventArgs"/> object containing the affected <see cref="Cell"/> row and column references, 
    ''' the old cell value, and the new cell status and value.
    ''' </param>
    Private Sub HandleCellValueChanged(e As DataModelView.CellValueChangeEventArgs)
        Dim oldRowView As RowView = Nothing
        Dim newRowView As RowView = Nothing
        Dim column As ColumnBase = Nothing

        ' Only cells of reference columns (the contains column is one) are of interest.
        If e.ColumnType = ColumnType.Reference Then
            ' All three tests must pass: the column exists in the model, it carries the
            ' contains identity, and the changed row is in scope. The CType requires
            ' column.Identities to be an ItemIdentityCollection or it throws. The in-scope row
            ' is kept in newRowView for use below.
            If _modelView.Model.Tables.TryGetColumn(e.ColumnKey, column) AndAlso
               (CType(column.Identities, ItemIdentityCollection)).Contains(Me._containsIdentity) AndAlso _modelView.TryGetInScopeRow(e.RowReference, newRowView) Then
                ' Column of interest has changed.
                ' Check if the values of this cell are the InScopeRow of another rowview
                ' if yes, then it could be of interest because that rows table is a container table.
                ' In this case we should also check for the values to see if a new ContainerTable has to be tracked now.
                If e.NewStatus = CellStatus.HasValue Then
                    ' When the status is HasValue, NewValue must be a ReferenceValueList;
                    ' CType throws InvalidCastException on any other type. For other statuses
                    ' no table is recorded, but resolution below still runs, and nothing is
                    ' removed from _containerTables.
                    Dim newValue As ReferenceValueList = CType(e.NewValue, ReferenceValueList)
                    For Each refValue As ReferenceValue In newValue
                        ' The table recorded is that of the row whose cell changed
                        ' (newRowView), not that of the referenced row; the lookup only
                        ' requires the referenced row to be in scope, and oldRowView is not
                        ' read afterwards.
                        If _modelView.TryGetInScopeRow(refValue, oldRowView) Then
                            ' Only add containerTables if they are not yet in the list
                            If Not _containerTables.Contains(newRowView.Table) Then
                                _containerTables.Add(newRowView.Table)
                            End If
                            ' Exit after first match as more than one match would double-add TableView to containerTables list.
                            Exit For
                        End If
                    Next
                End If

                ' Resolve all Containers and subsequent Models
                ResolveContainersAndModels(True)
            End If
        End If
    End Sub

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposed
        End Get
    End Property

    Private Sub SetDisposed()
        If Not _disposed Then
            ' The flag is set before anything is released, so a second or re-entrant call does
            ' nothing.
            _disposed = True
            _includedClassificationShared = Nothing
            _excludedClassificationShared = Nothing
            _notDecidedYetClassificationShared = Nothing
            _containsIdentity = Nothing
            _containedByIdentity = Nothing
            _modelView = Nothing
            ReleaseCollections()
        End If
    End Sub

#End Region

End Class
