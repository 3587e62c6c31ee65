' ReloadModel snapshots the state of the in-scope table views, disposes the groups and table
' views, clears the rows, calls LoadModel on the same Model, and then reapplies the snapshot to
' the new views by matching keys. The snapshot covers row ids, column and row classifications,
' 2D/3D appearance overrides, default column identities, the name column and group keys. Events
' are suspended while rows are cleared and while the model loads and state is restored.
' BeforeModelReload is raised between those two phases. When collectChangeInfo is set, old and new
' row ids are compared so that ModelReloaded can report which tables and rows were added, remained
' or were omitted.
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView
Partial Public MustInherit Class ModelView
    'This part of the model view class contains the functionality that reloads the data model
    'while keeping the state of the table views, their columns, rows, classifications and groups.

#Region "Reload event"

    ''' <summary>
    ''' Reloads the model scope for this model view, for example, after a new grouping has been
    ''' set or the exclude selection has changed. The state of the table views is restored after
    ''' the reload.
    ''' </summary>
    ''' <param name="collectChangeInfo">Boolean parameter that should be true if the tables scope changes
    ''' should be collected and reported in the ModelReloaded event.</param>
    ''' <param name="geometryChanged">Boolean parameter that indicates whether the geometry was changed by the reload.</param>
    ''' <param name="silent">Boolean parameter that should be true if no events are raised after the reload.</param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub ReloadModel(collectChangeInfo As Boolean,
                           Optional geometryChanged As Boolean = True, Optional silent As Boolean = False)

        ' These locals are reused as loop variables and as the ByRef targets of the TryGet calls
        ' later on.
        Dim tV As TableView = Nothing
        Dim colV As ColumnView = Nothing
        Dim rowOverride As RowViewAppearanceOverride = Nothing
        Dim treeItemIdentity As IdentityBase = Nothing
        Dim treeItemColV As ColumnView = Nothing
        Dim rowV As RowView
        Dim added As TableViewsSubscriberInfo

        ' Runs before any state is read or disposed.
        CheckDisposed()

        Debug.Print("model reload start")

        ' Only the steps up to sw.Stop are timed, and the elapsed time goes only to Debug.Print.
        Dim sw As New Stopwatch()
        sw.Start()

        'Row ids of the table views in scope before the reload
        Dim remainingIDs As New Dictionary(Of Integer, HashSet(Of Integer))

        ' Table KeyValue maps to the row KeyValues in scope before the reload. For example, table
        ' 5 with rows {1,2,3} before and {2,3,4} after later reports row 4 as added, rows 2 and 3
        ' as remaining, and row 1 as omitted.
        If collectChangeInfo Then
            For Each tV In InScopeTables
                Dim rowIds As New HashSet(Of Integer)
                remainingIDs.Add(tV.KeyValue, rowIds)
                For Each rowV In tV.InScopeRows
                    rowIds.Add(rowV.KeyValue)
                Next
            Next
        End If

        ' The reference is kept so its content can be copied into TableClassifications after
        ' LoadModel, after which it is disposed.
        Dim oldClassifications As TableViewClassificationCollection = _tableClassifications

        ' States are keyed by TableKey so that each one can be looked up in the rebuilt
        ' InScopeTables.
        Dim classifStates As New Dictionary(Of TableKey, TableViewClassificationState)
        For Each tV In InScopeTables
            Dim classifState As New TableViewClassificationState(tV.ColumnClassifications.getColumnClassificationsDictionary(), tV.RowClassifications.ClassificationDictionary())
            classifStates.Add(tV.Key, classifState)
        Next

        Dim rowOverrides As New Dictionary(Of Integer, RowViewAppearanceOverride)
        For Each tV In InScopeTables
            For Each rowV In tV.InScopeRows
                ' A row is recorded only when it has both a 3D and a 2D override, and only the
                ' appearance keys are kept.
                If rowV.HasAppearance3DOverride AndAlso rowV.HasAppearance2DOverride Then
                    rowOverride = New RowViewAppearanceOverride(rowV.Appearance3DOverride.Key, rowV.Appearance2DOverride.Key)
                    ' Rows of every table share this dictionary, which is keyed by row KeyValue,
                    ' so a row id seen twice makes Add throw.
                    rowOverrides.Add(rowV.KeyValue, rowOverride)
                End If
            Next
        Next

        Dim identityStates As New List(Of TableViewIdentityState)
        Dim treeItemIdentities As New Dictionary(Of Integer, IdentityBase)

        ' The name column is stored by its default identity rather than as a ColumnView, so the
        ' matching column can be found among the recreated columns.
        For Each tV In InScopeTables
            Dim identityState As New TableViewIdentityState(tV.ModelTable.Key)
            For Each colV In tV.InScopeColumns
                identityState.ColumnKeys.Add(colV.Key, colV.DefaultIdentity.Key)
            Next
            identityStates.Add(identityState)
            If tV.NameColumn IsNot Nothing Then
                treeItemIdentities.Add(tV.KeyValue, tV.NameColumn.DefaultIdentity)
            End If
        Next

        Dim addedGroupKeys As New List(Of GroupKey)(InScopeGroups.Count)
        Dim filteredInGroupKeys As New List(Of GroupKey)(FilteredInGroups.Count)

        ' Only the group keys survive the reload, and each in-scope group is disposed after its
        ' key is saved.
        For Each inscopeGroup As RowViewGroup In InScopeGroups
            addedGroupKeys.Add(inscopeGroup.Key)
            inscopeGroup.DisposeInternal()
        Next

        For Each filteredInGroup As RowViewGroup In FilteredInGroups
            filteredInGroupKeys.Add(filteredInGroup.Key)
        Next

        ' Disposal runs over a copy, so the loop is not affected if disposing a view changes
        ' InScopeTables.
        Dim tableViewsCopy As New List(Of TableView)(InScopeTables)
        ' The table views are disposed before Rows is cleared and before LoadModel runs.
        For Each tV In tableViewsCopy
            tV.Dispose()
        Next

        ' Rows are cleared with events suspended, and events are resumed afterwards so that
        ' BeforeModelReload reaches its subscribers.
        SuspendEvents(False)

        Rows.Clear()

        ResumeEvents(False)

        RaiseEvent BeforeModelReload(Me, New EventArgs())

        SuspendEvents(False)

        ' LoadModel rebuilds the scope collections and creates the table views anew.
        LoadModel(Model)

        SuspendEvents(False)

        ' These position maps start empty here and are filled again by SetPositions near the end.
        _tablePositions = New Dictionary(Of Integer, Integer)
        _rowPositions = New Dictionary(Of Integer, Integer)

        'Re-classification of table views:
        TableClassifications.CopyFrom(oldClassifications)
        oldClassifications.Dispose()

        ' InScopeTables returns Nothing for a table that is no longer in scope, and the saved
        ' state for that table is skipped.
        For Each classifEntry In classifStates
            tV = InScopeTables(classifEntry.Key)
            If tV IsNot Nothing Then
                tV.ColumnClassifications.setColumnClassificationsDictionary(classifEntry.Value.ColumnState)
                tV.RowClassifications.Initialize(classifEntry.Value.RowState)
                classifEntry.Value.Dispose()
            End If
        Next

        ' Each override is matched by row KeyValue across all tables, and rows that did not come
        ' back are ignored.
        If rowOverrides.Count > 0 Then
            For Each tV In InScopeTables
                For Each rowV In tV.InScopeRows
                    If rowOverrides.TryGetValue(rowV.KeyValue, rowOverride) Then
                        rowV.SetAppearance3DOverride(rowOverride.Appearance3DKey)
                        rowV.SetAppearance2DOverride(rowOverride.Appearance2DKey)
                    End If
                Next
            Next
            rowOverrides.Clear()
        End If

        For Each identityState In identityStates
            If InScopeTables.TryGetTable(identityState.TableKey, tV) Then
                For Each columnEntry In identityState.ColumnKeys
                    If tV.InScopeColumns.TryGetColumn(columnEntry.Key, colV) Then
                        ' The saved identity key is resolved again through Cube.Identities, and
                        ' columns that are no longer in scope are skipped.
                        colV.SetDefaultIdentity(Cube.Identities.Item(columnEntry.Value))
                    End If
                Next

                ' The name column is restored only if the table had one before and a column with
                ' that identity is in scope now.
                If treeItemIdentities.TryGetValue(tV.KeyValue, treeItemIdentity) AndAlso tV.InScopeColumns.TryGetColumn(treeItemIdentity, treeItemColV) Then
                    tV.NameColumn = treeItemColV
                End If
            End If
        Next

        Dim trGroup As RowGroupBase = Nothing

        Dim rowNodeGroup As RowViewGroup = Nothing

        ' Groups are re-added only if Model.Groups still holds them. The filtered-in loop looks in
        ' InScopeGroups, so it must run after this loop.
        For Each gr In addedGroupKeys
            If Model.Groups.TryGetGroup(gr, trGroup) Then
                InScopeGroups.Add(trGroup)
            End If
        Next

        For Each g In filteredInGroupKeys
            If InScopeGroups.TryGetGroup(g, rowNodeGroup) Then
                FilteredInGroups.Add(rowNodeGroup)
            End If
        Next

        Dim selectedTableKeys As New List(Of TableKey)
        Dim omittedTableKeys As New List(Of TableKey)
        Dim newTvInfo As New List(Of TableViewsSubscriberInfo)
        Dim rowViewsChanged As New List(Of TableViewReloadResult)

        ' Tables in scope both before and after get a per-row diff. Tables that are new to the
        ' scope go to selectedTableKeys, and tables that left the scope go to omittedTableKeys.
        If collectChangeInfo Then
            For Each tV In InScopeTables
                If remainingIDs.ContainsKey(tV.KeyValue) Then
                    added = New TableViewsSubscriberInfo(tV.Key)
                    newTvInfo.Add(added)

                    For Each rowV In tV.InScopeRows
                        If Not remainingIDs(tV.KeyValue).Contains(rowV.KeyValue) Then
                            added.AddedRows.Add(rowV.Key)
                        Else
                            added.RemainingRows.Add(rowV.Key)
                        End If
                    Next

                    ' Omitted rows are rebuilt as RowKey values from the stored integer ids.
                    For Each oldRowId In remainingIDs(tV.KeyValue)
                        If Not tV.InScopeRows.Contains(oldRowId) Then
                            added.OmittedRows.Add(New RowKey(oldRowId))
                        End If
                    Next
                Else
                    selectedTableKeys.Add(tV.Key)
                End If
            Next

            For Each oldTable In remainingIDs
                If Not InScopeTables.Contains(oldTable.Key) Then
                    omittedTableKeys.Add(New TableKey(oldTable.Key))
                End If
            Next

            For Each addedTvInfo In newTvInfo
                rowViewsChanged.Add(New TableViewReloadResult(addedTvInfo))
            Next
        End If

        ' When collectChangeInfo is false, all three lists are empty and only geometryChanged
        ' carries information.
        Dim rtrPrep As New ModelViewReloadEventArgs(selectedTableKeys, omittedTableKeys, rowViewsChanged, geometryChanged)

        sw.Stop()
        Debug.Print("model reload time [ms]:" & sw.ElapsedMilliseconds.ToString())

        ' Positions are recomputed while events are still suspended.
        SetPositions()

        ResumeEvents(False)

        ' When silent is set, both events are skipped, but events have already been resumed by
        ' this point.
        If Not silent Then
            RaiseEvent ModelReloaded(Me, rtrPrep)

            RaiseEvent ConfigurationChanged(Me, New EventArgs())
        End If

    End Sub

#End Region

End Class
End Namespace
