' Turns changes to column and row classifications, row views, appearance overrides and row view
' groups into this class's events. Each handler builds its event args and then takes one of three
' paths: it raises the event at once, queues the args while events are suspended and collected, or
' returns while events are suspended and not collected. Adding or removing a row view also checks
' the two actor reference sets. That tells subscribers whether the row takes part in the 2D and 3D
' geometry. Most handlers test suspension through IsSuspendedEvents.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView


Partial Public MustInherit Class ModelView
    Implements IDisposable, Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.IWithAppearance3D,
                                             Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.IWithAppearance2D,
                                             IComparable(Of ModelView)

    ''' <summary>
    ''' Holds 3D actor key values paired with row view key values through Add. OnRowViewAdded uses
    ''' the Boolean that Add returns, and OnRowViewRemoved queries the set with Contains on a row
    ''' key value. mActor2DReferences plays the same role for 2D actors.
    ''' </summary>
    Private mActor3DReferences As New ActorReferenceSet
    Private mActor2DReferences As New ActorReferenceSet
    ' The notices below follow ModelView.EventSuspension.vb's suspension: while events are suspended,
    ' _suspendedEventsCollected False drops each change and True queues its event args in
    ' _modelViewChangeEvents (SuspendEvents(True) creates it), which ResumeEvents raises.

#Region "ModelView Collection change event arguments"

    Friend Sub OnColumnClassificationAdded(ByVal c As ClassificationBase, ByVal columns As ColumnViewCollection)
        If IsSuspendedEvents Then
            If _suspendedEventsCollected Then _modelViewChangeEvents.Add(New ColumnViewClassificationEventArgs(c, columns, True))
            Return
        End If
        RaiseEvent ColumnClassificationAdded(Me, New ColumnViewClassificationEventArgs(c, columns, True))
    End Sub

    ''' <summary>
    ''' Wraps the single column in a new one-item collection, so subscribers always receive a
    ''' ColumnViewCollection. It then hands off to the collection overload, which handles
    ''' suspension.
    ''' </summary>
    Friend Sub OnColumnClassificationAdded(ByVal c As ClassificationBase, ByVal column As ColumnView)
        Dim lColumns As ColumnViewCollection
        lColumns = New ColumnViewCollection
        lColumns.Add(column)
        OnColumnClassificationAdded(c, lColumns)
    End Sub

    Friend Sub OnColumnClassificationRemoved(ByVal c As ClassificationBase, ByVal columns As ColumnViewCollection)
        If IsSuspendedEvents Then
            If _suspendedEventsCollected Then _modelViewChangeEvents.Add(New ColumnViewClassificationEventArgs(c, columns, False))
            Return
        End If
        RaiseEvent ColumnClassificationRemoved(Me, New ColumnViewClassificationEventArgs(c, columns, False))
    End Sub

    Friend Sub OnRowViewAdded(ByVal rowView As RowView)
        Dim lIsFilteredIn As Boolean
        Dim lIsIn3D As Boolean
        Dim lIsIn2D As Boolean
        Dim lRowViewArgs As RowViewAddedEventArgs
        Dim lRow As Row = rowView.ModelRow

        ' The actor bookkeeping runs before the suspension check, so the reference sets are
        ' updated even when the event is later dropped. The loop never exits early, so every actor
        ' key is passed to Add. For example, if Add returns False for key 5 and True for key 7,
        ' lIsIn2D still ends True.
        If lRow.HasActors2D Then
            For Each lActor2DKey As Actor2DKey In lRow.ReferenceGeometry2D.ActorKeys
                If IsActorReferenced(lActor2DKey.Value, rowView, mActor2DReferences) Then lIsIn2D = True
            Next
        End If
        If lRow.HasActors3D Then
            For Each lActor3DKey As Actor3DKey In lRow.ReferenceGeometry3D.ActorKeys
                If IsActorReferenced(lActor3DKey.Value, rowView, mActor3DReferences) Then lIsIn3D = True
            Next
        End If
        lRow = Nothing

        ' In the drop case the method returns before IsFilteredIn is read and before any args
        ' object is allocated.
        If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return

        ' The filter state is captured now and stored in the args. A queued event therefore
        ' replays the value from the time of the add, not the value at resume.
        lIsFilteredIn = rowView.IsFilteredIn
        lRowViewArgs = New RowViewAddedEventArgs(rowView, lIsFilteredIn, lIsIn3D, lIsIn2D)

        If IsSuspendedEvents Then
            _modelViewChangeEvents.Add(lRowViewArgs)
            Return
        End If

        RaiseEvent RowViewAdded(Me, lRowViewArgs)

    End Sub

    ''' <summary>
    ''' True when the row view is the one that references the actor in the given set (the first
    ''' row view added for that actor is recorded as its mother row).
    ''' </summary>
    Private Function IsActorReferenced(ByVal actorKeyValue As Integer, ByVal rowView As RowView, ByVal references As ActorReferenceSet) As Boolean
        ' Returns exactly what ActorReferenceSet.Add returns. Each call also records the pair, so
        ' this is not a side-effect-free query.
        Return references.Add(actorKeyValue, rowView.KeyValue)
    End Function

    ''' <summary>
    ''' The event carries the reference's table and row keys, not a RowView.
    ''' </summary>
    Friend Sub OnRowViewRemoved(ByVal reference As ReferenceValue, ByVal wasFilteredIn As Boolean)
        ' Both lookups use the reference's row key value and run before the suspension check.
        Dim lWasIn2D As Boolean = mActor2DReferences.Contains(reference.RowKeyValue)
        Dim lWasIn3D As Boolean = mActor3DReferences.Contains(reference.RowKeyValue)
        If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return
        ' wasFilteredIn comes from the caller unchanged. This handler does not read any filter
        ' state itself.
        Dim lEventArgs As New RowViewRemovedEventArgs(reference.TableKey, reference.RowKey, wasFilteredIn, lWasIn3D, lWasIn2D)
        If IsSuspendedEvents Then
            _modelViewChangeEvents.Add(lEventArgs)
            Return
        End If
        RaiseEvent RowViewRemoved(Me, lEventArgs)
    End Sub

    ''' <summary>
    ''' Row classification added and removed share RowViewClassificationEventArgs. The Boolean True
    ''' or False passed to it is what tells the two apart, as in the column handlers.
    ''' </summary>
    Friend Sub OnRowClassificationAdded(ByVal c As ClassificationBase, ByVal rows As RowViewCollection)
        If IsSuspendedEvents Then
            If _suspendedEventsCollected Then _modelViewChangeEvents.Add(New RowViewClassificationEventArgs(c, rows, True))
            Return
        End If
        RaiseEvent RowClassificationAdded(Me, New RowViewClassificationEventArgs(c, rows, True))
    End Sub

    Friend Sub OnRowClassificationRemoved(ByVal c As ClassificationBase, ByVal rows As RowViewCollection)
        If IsSuspendedEvents Then
            If _suspendedEventsCollected Then _modelViewChangeEvents.Add(New RowViewClassificationEventArgs(c, rows, False))
            Return
        End If
        RaiseEvent RowClassificationRemoved(Me, New RowViewClassificationEventArgs(c, rows, False))
    End Sub

    Friend Sub OnRowViewAppearance3DOverrideChanged(ByVal app3D As Appearance3D, ByVal rows As RowViewCollection)
        ' The two appearance handlers test _eventsSuspended directly, while the other handlers go
        ' through IsSuspendedEvents.
        If _eventsSuspended Then
            ' As in the other handlers, a True _suspendedEventsCollected queues the args and a
            ' False one drops the change. Either way the method returns without raising.
            If _suspendedEventsCollected Then _modelViewChangeEvents.Add(New RowViewAppearance3DOverrideEventArgs(app3D, rows))
            Return
        End If
        RaiseEvent RowViewAppearance3DOverrideChanged(Me, New RowViewAppearance3DOverrideEventArgs(app3D, rows))
    End Sub

    ''' <summary>
    ''' Raises RowViewAppearance2DOverrideChanged with 2D override args, even though the method name
    ''' has no 2D in it.
    ''' </summary>
    Friend Sub OnRowViewAppearanceOverrideChanged(ByVal app2D As Appearance2D, ByVal rows As RowViewCollection)
        If _eventsSuspended Then
            If _suspendedEventsCollected Then _modelViewChangeEvents.Add(New RowViewAppearance2DOverrideEventArgs(app2D, rows))
            Return
        End If
        RaiseEvent RowViewAppearance2DOverrideChanged(Me, New RowViewAppearance2DOverrideEventArgs(app2D, rows))
    End Sub

    Friend Sub OnRowViewGroupAdded(ByVal group As RowViewGroup)
        Dim args As RowViewGroupAddedEventArgs = Nothing
        If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return
        ' The args are created only after the drop check. The same instance is then either queued
        ' or raised.
        args = New RowViewGroupAddedEventArgs(group)

        If IsSuspendedEvents Then
            _modelViewChangeEvents.Add(args)
            Return
        End If
        RaiseEvent RowViewGroupAdded(Me, args)
    End Sub

    Friend Sub OnRowViewGroupRemoved(ByVal group As RowViewGroup, ByVal permanently As Boolean)
        Dim args As RowViewGroupRemovedEventArgs = Nothing
        If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return
        ' The permanently flag is passed through to the args without being interpreted here.
        args = New RowViewGroupRemovedEventArgs(group, permanently)
        If IsSuspendedEvents Then
            _modelViewChangeEvents.Add(args)
            Return
        End If
        RaiseEvent RowViewGroupRemoved(Me, args)
    End Sub

    Friend Sub OnRowViewGroupsCleared()
        Dim eventArgs As RowViewGroupsClearedEventArgs = Nothing
        ' FilteredInGroups is cleared before the suspension check. The clear therefore happens
        ' even when the notification itself is discarded.
        FilteredInGroups.Clear()
        If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return
        eventArgs = New RowViewGroupsClearedEventArgs
        If IsSuspendedEvents Then
            _modelViewChangeEvents.Add(eventArgs)
            Return
        End If
        RaiseEvent RowViewGroupsCleared(Me, eventArgs)
    End Sub

    Friend Sub OnRowViewGroupFilteredInStatusChanged(ByVal group As RowViewGroup,
                                                       ByVal filteredIn As Boolean)
        Dim eventArgs As RowViewGroupFilteredInStatusChangedEventArgs = Nothing
        If IsSuspendedEvents AndAlso Not _suspendedEventsCollected Then Return
        ' The filteredIn value is carried as given, without comparing it to the group's previous
        ' status. Whether an event fires for an unchanged status depends on the callers.
        eventArgs = New RowViewGroupFilteredInStatusChangedEventArgs(group, filteredIn)

        If IsSuspendedEvents Then
            _modelViewChangeEvents.Add(eventArgs)
            Return
        End If
        RaiseEvent RowViewGroupFilteredInStatusChanged(Me, eventArgs)
    End Sub


#End Region

#Region "RowViewGroup, ColumnViewGroup, CellValueGroup managed collections"

#End Region

End Class

End Namespace
