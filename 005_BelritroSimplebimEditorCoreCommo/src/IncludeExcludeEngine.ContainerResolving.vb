' Works out which container rows and which space rows of a model view count as included, and
' reacts to model view events by reloading the engine, releasing it or forwarding the change.
' ResolveContainersAndModels drives each pass: it resets the shared _containerRows set and has
' ResolveContainerIncludeExclude walk down from every root container through
' IsContainerIncludedRecursive. It then reconciles the rows of the Spaces table against their
' assigned elements. Every step stores statuses through the per-table objects in
' _tableIncludeExcludeStatusDictionary and appends changed rows and their tables to the same four
' collections. Those collections are finally announced as at most two events.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Changes
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Partial Public Class IncludeExcludeEngine


#Region "Field"

    ' caching properties, required for resolving the container and containment structure


#End Region

#Region "property"


    ''' <summary>
    ''' Runs one full container pass. Included changes are raised before excluded ones, each as a
    ''' single event carrying all affected rows and tables. With raiseEvents False the statuses are
    ''' still stored, but nothing is raised.
    ''' </summary>
    Private Sub ResolveContainersAndModels(ByVal raiseEvents As Boolean)

        ' The flag is cleared only in the Finally below, after the event handlers have run, so
        ' code reached from those handlers still sees it set.
        _resolvingContainers = True

        ' A fresh set for each pass, so container keys from an earlier pass do not linger; the
        ' walk adds the key of every container and looked-through space it visits.
        _containerRows = New HashSet(Of Integer)

        Dim tableView As TableView = Nothing
        Dim includeExcludeStatus As TableViewIncludeStatus = Nothing

        Dim rows As RowCollection = Nothing
        Dim rowView As RowView = Nothing

        Dim partOf As Boolean
        Dim assignsToContainer As Boolean


        Dim rowViewsIncluded As New RowViewCollection
        Dim rowViewsExcluded As New RowViewCollection
        Dim tableViewsIncluded As New TableViewCollection
        Dim tableViewsExcluded As New TableViewCollection

        ' The four collections are empty at this point, so afterwards they hold only the container
        ' walk's changes; the space pass then appends its own changes to the same collections.
        ResolveContainerIncludeExclude(rowViewsIncluded,
                                           rowViewsExcluded,
                                           tableViewsIncluded,
                                           tableViewsExcluded)

        tableView = Nothing
        rows = Nothing

        includeExcludeStatus = Nothing

        ' Only an in-scope table named "Spaces" is reconciled. Without one, the events below carry
        ' container changes alone.
        If _modelView.InScopeTables.TryGetTable("Spaces", tableView) Then

            includeExcludeStatus = _tableIncludeExcludeStatusDictionary(tableView.Key.Value)

            For Each rowView In tableView.InScopeRows
                ' partOf is the space's current model inclusion. It is compared with whether any
                ' assigned row is an included element to decide whether a change is needed.
                partOf = includeExcludeStatus.IsIncludedModelRow(rowView)

                assignsToContainer = False
                ' check if there is also a container in each space that the product is assigned to
                If rowView.ModelRow.Helper.TryGetReferencedRows("AssignsToSpace",
                                                                rows) Then

                    ' Referenced rows that are out of scope are dropped here, so they can never
                    ' keep a space included.
                    Dim inscopeRows As RowViewCollection = _modelView.GetInScopeRowCollection(rows)

                    If inscopeRows.Count > 0 Then
                        For Each assignedRowView As RowView In inscopeRows
                            ' find a spcae that contains the product
                            If IsElementRow(assignedRowView) AndAlso Me.IsRowViewIncludedAsElement(assignedRowView) Then
                                assignsToContainer = True
                                ' One included element is enough. Only the not-included case
                                ' leaves early, because that one hit already decides the space
                                ' must be included. For an included space the later iterations
                                ' cannot reset assignsToContainer to False.
                                If Not partOf Then Exit For
                            End If
                        Next
                    End If

                End If

                ' --------------------------------------------------
                ' exclude the product if it shouldn't be included
                ' --------------------------------------------------
                If partOf AndAlso Not assignsToContainer Then
                    ' Only a mismatch changes anything. An included space with no included element
                    ' is excluded here, and an excluded space with one is included below; matching
                    ' states are left untouched and are not reported.
                    includeExcludeStatus.SetIsIncludedModelRow(rowView, False)
                    rowViewsExcluded.Add(rowView)

                    ' The table is recorded once however many of its rows change, since the event
                    ' args carry rows and tables as separate collections.
                    If Not tableViewsExcluded.ContainsKey(tableView.Key) Then
                        tableViewsExcluded.Add(tableView)
                    End If
                    ' --------------------------------------------------
                    ' include the product if it should be included
                    ' --------------------------------------------------
                ElseIf Not partOf AndAlso assignsToContainer Then
                    includeExcludeStatus.SetIsIncludedModelRow(rowView, True)
                    rowViewsIncluded.Add(rowView)
                    If Not tableViewsIncluded.ContainsKey(tableView.Key) Then
                        tableViewsIncluded.Add(tableView)
                    End If
                End If

            Next
        End If

        ' Only the event raising is guarded, so the resolving flag is reset even when a subscriber
        ' throws.
        Try
            ' -----------------------------------------
            ' adapt the child model view
            ' -----------------------------------------
            If rowViewsIncluded.Count > 0 Then

                ' Handlers receive all included rows at once. Because the resolving flag is still
                ' set, they run while the pass is still marked as under way.
                If raiseEvents Then RaiseRowViewIncludeStatusChanged(Me,
                                                                         New RowViewIncludeStatusChangedEventArgs(rowViewsIncluded,
                                                                        tableViewsIncluded,
                                                                         True))
            End If
            If rowViewsExcluded.Count > 0 Then
                If raiseEvents Then RaiseRowViewIncludeStatusChanged(Me,
                                                                        New RowViewIncludeStatusChangedEventArgs(rowViewsExcluded,
                                                                        tableViewsExcluded,
                                                                        False))
            End If
        Finally
            _resolvingContainers = False
        End Try


    End Sub

    ''' <summary>
    ''' This method handles the actual resolving of the container structure, starting from the root ContainerViews
    ''' </summary>
    ''' <returns>Indicates if a row view was included or excluded</returns>
    Private Function ResolveContainerIncludeExclude(ByVal includedRowViews As RowViewCollection,
                                               ByVal excludedRowViews As RowViewCollection,
                                               ByVal affectedTableViewsInclude As TableViewCollection,
                                               ByVal affectedTableViewsExclude As TableViewCollection) As Boolean

        ' --------------------------------------------------------------------------
        ' get the include status of the tables
        '
        ' --------------------------------------------------------------------------

        Dim included As Boolean

        ' Each root starts its own walk, so a nested container reachable from several roots is
        ' evaluated once per root.
        For Each rowView As RowView In _containerRootRows

            Dim includeExcludeStatus As TableViewIncludeStatus = _tableIncludeExcludeStatusDictionary(rowView.Table.Key.Value)
            ' The root key is recorded up front, so it is in _containerRows even when the walk
            ' below records nothing else.
            _containerRows.Add(rowView.Key.Value)

            included = IsContainerIncludedRecursive(rowView, includedRowViews, excludedRowViews, affectedTableViewsInclude, affectedTableViewsExclude)


            ' The recursive call has already passed this same value for the root. The row is added
            ' to the collections only when SetIsIncludedContainerRow returns True.
            If includeExcludeStatus.SetIsIncludedContainerRow(rowView, included) Then
                If included Then
                    includedRowViews.Add(rowView)
                    If Not affectedTableViewsInclude.ContainsKey(rowView.TableKey) Then
                        affectedTableViewsInclude.Add(rowView.Table)
                    End If
                Else
                    excludedRowViews.Add(rowView)
                    If Not affectedTableViewsExclude.ContainsKey(rowView.TableKey) Then
                        affectedTableViewsExclude.Add(rowView.Table)
                    End If
                End If
            End If

        Next

        ' True when either collection holds any row, including rows the caller placed there before
        ' the call; the only caller in this file ignores the result.
        Return (includedRowViews.Count > 0 OrElse excludedRowViews.Count > 0)

    End Function

    ''' <summary>
    ''' Decides whether container rv is included, stores that status and records it if it changed.
    ''' The loop over contained rows has no early exit, so every nested container in the subtree is
    ''' evaluated and stored even after rv is already known to be included.
    ''' </summary>
    Private Function IsContainerIncludedRecursive(ByVal rv As RowView,
                                              ByVal includedRowViews As RowViewCollection,
                                              ByVal excludedRowViews As RowViewCollection,
                                              ByVal affectedTableViewsInclude As TableViewCollection,
                                              ByVal affectedTableViewsExclude As TableViewCollection
                                              ) As Boolean


        Dim includeExcludeStatus As TableViewIncludeStatus = _tableIncludeExcludeStatusDictionary(rv.Table.Key.Value)

        Dim includedResult As Boolean = False

        Dim columnView As ColumnView = Nothing

        ' ---------------------------------------------------------------------------
        ' if the row is a containerTypeRow, set the include exclude status based
        ' on the property in the cartRowClassification
        ' ---------------------------------------------------------------------------
        columnView = rv.Table.InScopeColumns(_containsIdentity)
        ' Requires rv's table to have an in-scope column with _containsIdentity, whose cell holds
        ' the contained rows as a ReferenceValueList.
        Dim cell As Cell = rv.Cells(columnView.Key)

        ' ---------------------------------------------
        ' get the rows in scope with a classification
        ' ---------------------------------------------
        If Not cell.HasValue Then
            ' A container holding nothing is included only through the included classification;
            ' the excluded classification is not consulted on this branch.
            If rv.Table.RowClassifications.HasClassification(IncludedContainerClassification(Cube),
                                                             rv) Then
                includedResult = True
            End If

        Else
            ' ---------------------------------------------
            ' get all containers recursivly 
            ' ---------------------------------------------
            For Each refval As ReferenceValue In DirectCast(cell.Value, ReferenceValueList)

                Dim cellValueRow As RowView = Nothing

                ' Contained references that do not resolve to an in-scope row are skipped and
                ' cannot affect the result.
                If _modelView.TryGetInScopeRow(refval, cellValueRow) Then
                    ' ---------------------------------------------
                    ' Check if the container belongs to a structure
                    ' instance with a space in it. Only in aggregated
                    ' models with multiple sub-projects
                    ' ---------------------------------------------
                    If cellValueRow.HasReferenceGeometry Then
                        ' An included element with reference geometry includes rv, unless rv's own
                        ' table carries the space identity.
                        If Me.IsRowViewIncludedAsElement(cellValueRow) Then
                            If Not rv.Table.Identities.Contains(_spaceIdentity) Then
                                includedResult = True
                            End If
                        Else
                            ' A contained space that is not itself included as an element is
                            ' looked through one level. Example: container C holds space S, and S
                            ' holds an included element E, so C becomes included.
                            If cellValueRow.Table.Identities.Contains(_spaceIdentity) Then
                                Dim columnView1 As ColumnView = Nothing
                                columnView1 = cellValueRow.Table.InScopeColumns(_containsIdentity)
                                Dim cell1 As Cell = cellValueRow.Cells(columnView1.Key)
                                If cell1.HasValue Then
                                    ' The space is recorded as a container row even though it is
                                    ' recursed into only if its table is also in _containerTables.
                                    _containerRows.Add(cellValueRow.Key.Value)
                                    For Each item As ReferenceValue In DirectCast(cell1.Value, ReferenceValueList)
                                        Dim rowview As RowView = Nothing
                                        If Me.ModelView.TryGetInScopeRow(item, rowview) Then
                                            If Me.IsRowViewIncludedAsElement(rowview) Then
                                                includedResult = True
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                    ' This check is independent of the geometry check above, so one contained row
                    ' can both include rv directly and be walked into.
                    If _containerTables.Contains(cellValueRow.Table) Then

                        _containerRows.Add(cellValueRow.Key.Value)

                        ' The nested container's status is stored and recorded before this row's,
                        ' so children enter the collections ahead of their parents.
                        If IsContainerIncludedRecursive(cellValueRow,
                                                       includedRowViews,
                                                       excludedRowViews,
                                                       affectedTableViewsInclude,
                                                       affectedTableViewsExclude) Then
                            includedResult = True
                        End If
                    End If
                End If
            Next
            ' The excluded classification overrides any inclusion found through contents, but only
            ' for containers that hold something.
            If includedResult AndAlso rv.Table.RowClassifications.HasClassification(ExcludedContainerClassification(Cube),
                                                                                    rv) Then
                includedResult = False
            End If

        End If

        ' The same recording rule as for roots: rows and tables are collected only when the setter
        ' returns True.
        If includeExcludeStatus.SetIsIncludedContainerRow(rv, includedResult) Then
            If includedResult Then
                includedRowViews.Add(rv)
                If Not affectedTableViewsInclude.ContainsKey(rv.TableKey) Then
                    affectedTableViewsInclude.Add(rv.Table)
                End If
            Else
                excludedRowViews.Add(rv)
                If Not affectedTableViewsExclude.ContainsKey(rv.TableKey) Then
                    affectedTableViewsExclude.Add(rv.Table)
                End If
            End If
        End If

        Return includedResult

    End Function


    ''' <summary>
    ''' A ConfigurationChanged that follows ModelReloaded skips one reload, because the engine was
    ''' just loaded. The flag is cleared either way, so later configuration changes reload again.
    ''' </summary>
    Private Sub _modelView_ConfigurationChanged(ByVal source As DataModelView.ModelView, ByVal e As EventArgs) Handles _modelView.ConfigurationChanged
        If Not Me._modelJustReloaded Then
            Me.Load(Guid.Empty)
        End If
        Me._modelJustReloaded = False
    End Sub

    Private Sub _modelView_ModelReloaded(ByVal source As DataModelView.ModelView, ByVal e As DataModelView.ModelViewReloadEventArgs) Handles _modelView.ModelReloaded
        ' This is the only reload that passes the event's guid; the others pass Guid.Empty.
        Load(e.EventGuid)
        ' Set after Load, so that only the next ConfigurationChanged is suppressed.
        _modelJustReloaded = True
        ' Raised after Load, so subscribers see the reloaded engine state.
        RaiseEvent ModelViewReloaded(Me, e)
    End Sub

    Private Sub _modelView_ConnectedToDifferentModel(ByVal source As DataModelView.ModelView, ByVal e As EventArgs) Handles _modelView.ConnectedToDifferentModel
        Load(Guid.Empty)
    End Sub

    Private Sub _modelView_Disposed(ByVal sender As DataModelView.ModelView, ByVal e As EventArgs) Handles _modelView.Disposed
        ' Disposal of the watched model view releases this engine from it.
        Me.ReleaseEngine(Me._modelView)
    End Sub

    Private Sub _modelView_ModelViewChanged(ByVal source As DataModelView.ModelView, ByVal e As DataModelView.ModelViewChangeEventArgs) Handles _modelView.ModelViewChanged
        ' This and each handler below hand the change to HandleModelViewChanged. This one passes
        ' the event list, while the others pass their event args directly.
        Me.HandleModelViewChanged(e.ModelViewChangeEvents)
    End Sub

    Private Sub _modelView_RowClassificationAdded(ByVal source As DataModelView.ModelView, ByVal e As RowViewClassificationEventArgs) Handles _modelView.RowClassificationAdded
        Me.HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_ColumnClassificationAdded(ByVal source As DataModelView.ModelView, ByVal e As ColumnViewClassificationEventArgs) Handles _modelView.ColumnClassificationAdded
        Me.HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_ColumnClassificationRemoved(ByVal source As DataModelView.ModelView, ByVal e As ColumnViewClassificationEventArgs) Handles _modelView.ColumnClassificationRemoved
        Me.HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_ColumnViewAdded(ByVal sender As DataModelView.ModelView, ByVal e As ColumnViewAddedEventArgs) Handles _modelView.ColumnViewAdded
        Me.HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_ColumnViewRemoved(ByVal sender As DataModelView.ModelView, ByVal e As ColumnViewRemovedEventArgs) Handles _modelView.ColumnViewRemoved
        Me.HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewAdded(ByVal sender As DataModelView.ModelView, ByVal e As RowViewAddedEventArgs) Handles _modelView.RowViewAdded
        Me.HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewRemoved(ByVal sender As DataModelView.ModelView, ByVal e As RowViewRemovedEventArgs) Handles _modelView.RowViewRemoved
        Me.HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewGroupAdded(ByVal sender As DataModelView.ModelView, ByVal e As DataModelView.RowViewGroupAddedEventArgs) Handles _modelView.RowViewGroupAdded
        Me.HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewGroupRemoved(ByVal sender As DataModelView.ModelView, ByVal e As DataModelView.RowViewGroupRemovedEventArgs) Handles _modelView.RowViewGroupRemoved
        Me.HandleModelViewChanged(e)
    End Sub

    Private Sub _modelView_RowViewGroupFilteredInStatusChanged(ByVal sender As DataModelView.ModelView, ByVal e As DataModelView.RowViewGroupFilteredInStatusChangedEventArgs) Handles _modelView.RowViewGroupFilteredInStatusChanged
        Me.HandleModelViewChanged(e)
    End Sub


#End Region

End Class
