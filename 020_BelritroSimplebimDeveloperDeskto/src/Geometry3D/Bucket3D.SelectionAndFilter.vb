' Tracks which ids are selected or revealed (_selected) and which pass the filter (_visible), and
' pushes each change to the 3D engine one id at a time. Each add or remove method walks its input
' and skips ids whose state would not change. It updates the shared set and the engine for each
' remaining id, and collects the changed ids in a new collection. Several methods add a RewindItem
' to _rewinder, tagged with the operation, when setRewinder is True and that collection is not
' empty. Selection and reveal both use _selected, and AddToSelection only accepts ids already in
' _visible, so ids must pass the filter before they can be selected.
Option Strict On
Option Explicit On
Option Infer On

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Runtime.CompilerServices


Namespace Geometry3D

    Partial Public Class Bucket3D
        Dim theComponent As I3DComponent

        Private _allObjects As Identification.ActorKeyValueCollection
        Private _filter As Identification.ActorKeyValueCollection
        Private _selection As Identification.ActorKeyValueCollection

        Private rewindEventQueue As Rewinder

        ''' <summary>
        ''' Read by AddToSelection: in Ghost style, newly selected ids are also shown through
        ''' showObject.
        ''' </summary>
        Private _style As RepresentationStyleType

        ''' <summary>
        ''' Read by AddToSelection: REVEALOBJECTS mode makes newly selected ids get shown, as Ghost
        ''' style does.
        ''' </summary>
        Private _currentSelectionMode As SelectionMode

        ''' <summary>
        ''' Passed as the material override for every id that AddToSelection adds.
        ''' </summary>
        Private _highlightColor As Double()

        ''' <summary>
        ''' Example: bucket {5,6,7}, _visible {5,6}, _selected {6}: only 5 is added, highlighted and
        ''' recorded; 6 is already selected and 7 is outside the filter.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub AddToSelection(ByRef bucket As Identification.ActorKeyValueCollection, ByVal setRewinder As Boolean)

            'For rewinding management BEGIN
            Dim _rewindBucket As Identification.ActorKeyValueCollection
            _rewindBucket = New Identification.ActorKeyValueCollection
            'For rewinding management END
            Dim currentobjectId As Integer

            For Each currentobjectId In bucket
                ' Selection is limited to ids in the current filter, so an id hidden by the filter
                ' cannot be selected until the filter includes it.
                If Not _visible.Contains(currentobjectId) Then Continue For
                If _selected.Contains(currentobjectId) Then Continue For

                _rewindBucket.Add(currentobjectId)
                _selected.Add(currentobjectId)

                ' In any other style or mode the object's display is left as it is, and it only
                ' gets the highlight override below.
                If _style = RepresentationStyleType.Ghost Then
                    _engine3D.showObject(currentobjectId, 1, True)
                ElseIf _currentSelectionMode = SelectionMode.REVEALOBJECTS Then
                    _engine3D.showObject(currentobjectId, 1, True)
                End If

                _engine3D.setMaterialOverride(currentobjectId, _highlightColor, True)

            Next

            ' The rewind item holds only the ids this call actually added, so ids that were
            ' already selected are not part of it.
            If setRewinder = True Then
                'Rewinding management functions
                If _rewindBucket.Count > 0 Then
                    _rewinder.Add(New RewindItem(Me, _rewindBucket, VisualizationType.addToSelection))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Every selected id is recorded and the set is emptied. With setToEngine False the set is
        ''' cleared but ResetMaterialOverrides is not called for any id.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub ClearSelection(ByVal setRewinder As Boolean, ByVal setToEngine As Boolean)
            'For rewinding management BEGIN
            Dim _rewindBucket As Identification.ActorKeyValueCollection
            _rewindBucket = New Identification.ActorKeyValueCollection

            'For rewinding management END
            Dim currentClashId As Integer

            For Each currentClashId In _selected
                _rewindBucket.Add(currentClashId)

                If setToEngine Then
                    ResetMaterialOverrides(currentClashId)
                End If
            Next

            _selected.Clear()

            If setRewinder = True Then
                'Rewinding management functions
                If _rewindBucket.Count > 0 Then
                    ' Recorded with the same removeFromSelection type that RemoveFromSelectionList
                    ' uses.
                    _rewinder.Add(New RewindItem(Me, _rewindBucket, VisualizationType.removeFromSelection))
                End If

            End If

            'For rewinding management END
        End Sub

        ''' <summary>
        ''' Unlike ClearSelection, this always resets material overrides for the removed ids. Ids
        ''' that are not selected are skipped and not recorded.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub RemoveFromSelectionList(ByVal rowstobeRemovedbucket As Identification.ActorKeyValueCollection, ByVal setRewinder As Boolean)


            'For rewinding management BEGIN
            Dim _rewindBucket As Identification.ActorKeyValueCollection
            _rewindBucket = New Identification.ActorKeyValueCollection
            'For rewinding management END

            Dim currentobjectid As Integer

            For Each currentobjectid In rowstobeRemovedbucket

                If _selected.Contains(currentobjectid) Then

                    _rewindBucket.Add(currentobjectid)

                    _selected.Remove(currentobjectid)

                    ResetMaterialOverrides(currentobjectid)

                End If

            Next

            If setRewinder = True Then
                'Rewinding management functions
                If _rewindBucket.Count > 0 Then
                    _rewinder.Add(New RewindItem(Me, _rewindBucket, VisualizationType.removeFromSelection))
                End If

            End If


        End Sub

        ''' <summary>
        ''' Makes _selected equal to newSelectionbucket by applying only the difference. Example:
        ''' _selected {1,2} and new {2,3} removes {1} through RemoveFromReveal and adds {3} through
        ''' AddToReveal.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub setReveal(ByRef newSelectionbucket As Identification.ActorKeyValueCollection)

            Dim rewindAddBucket As Identification.ActorKeyValueCollection
            Dim rewindRemoveBucket As Identification.ActorKeyValueCollection

            Dim currentActor As Integer
            Dim currentobjectid As Integer

            rewindRemoveBucket = New Identification.ActorKeyValueCollection

            rewindAddBucket = New Identification.ActorKeyValueCollection

            ' Collects the removals first, before either sub-call changes _selected, so both
            ' differences are taken from the same starting state.
            For Each currentActor In _selected
                If newSelectionbucket.Contains(currentActor) Then Continue For
                rewindRemoveBucket.Add(currentActor)
            Next

            For Each currentobjectid In newSelectionbucket
                If _selected.Contains(currentobjectid) Then Continue For

                rewindAddBucket.Add(currentobjectid)

            Next

            ' Both calls pass False, so no rewind information is recorded. The two buckets are
            ' disjoint, so the order of the calls changes only the order of engine calls, not the
            ' final set.
            RemoveFromReveal(rewindRemoveBucket, False)
            AddToReveal(rewindAddBucket, False)

            If rewindAddBucket.Count > 0 Or rewindRemoveBucket.Count > 0 Then
            End If

        End Sub


        ''' <summary>
        ''' Unlike AddToSelection, this does not check _visible, so it accepts ids outside the
        ''' filter. New ids get ApplyProperties with 1 and False.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub AddToReveal(ByRef bucket As Identification.ActorKeyValueCollection, ByVal setRewinder As Boolean)
            'For rewinding management BEGIN
            Dim _rewindBucket As Identification.ActorKeyValueCollection
            _rewindBucket = New Identification.ActorKeyValueCollection


            'For rewinding management END
            Dim currentobjectid As Integer

            For Each currentobjectid In bucket

                If Not _selected.Contains(currentobjectid) Then
                    _rewindBucket.Add(currentobjectid)
                    _selected.Add(currentobjectid)

                    ApplyProperties(currentobjectid, 1, False)
                End If
            Next
            If setRewinder = True Then
                'Rewinding management functions
                If _rewindBucket.Count > 0 Then
                End If
            End If
        End Sub

        ''' <summary>
        ''' Every id in _selected is passed to ApplyProperties with 0.1 and True, the same call
        ''' RemoveFromReveal makes, and then the set is emptied.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub ClearReveal(ByVal setRewinder As Boolean)
            'For rewinding management BEGIN

            Dim _rewindBucket As Identification.ActorKeyValueCollection
            _rewindBucket = New Identification.ActorKeyValueCollection
            'For rewinding management END
            Dim currentClashId As Integer

            For Each currentClashId In _selected

                _rewindBucket.Add(currentClashId)

                ApplyProperties(currentClashId, 0.1, True)

            Next


            _selected.Clear()

            If setRewinder = True Then
                'Rewinding management functions
                If _rewindBucket.Count > 0 Then
                    ' Recorded as removeFromSelection, the same type ClearSelection uses.
                    _rewinder.Add(New RewindItem(Me, _rewindBucket, VisualizationType.removeFromSelection))
                End If
            End If

            'For rewinding management END

        End Sub

        ''' <summary>
        ''' Ids that are not in _selected are skipped, so passing an id twice or passing an id that
        ''' is not revealed changes nothing.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub RemoveFromReveal(ByVal rowstobeRemovedbucket As Identification.ActorKeyValueCollection, ByVal setRewinder As Boolean)


            'For rewinding management BEGIN
            Dim _rewindBucket As Identification.ActorKeyValueCollection
            _rewindBucket = New Identification.ActorKeyValueCollection
            'For rewinding management END

            Dim currentobjectid As Integer
            For Each currentobjectid In rowstobeRemovedbucket

                If _selected.Contains(currentobjectid) Then
                    _rewindBucket.Add(currentobjectid)
                    _selected.Remove(currentobjectid)

                    ApplyProperties(currentobjectid, 0.1, True)
                End If

            Next

            If setRewinder = True Then
                'Rewinding management functions
                If _rewindBucket.Count > 0 Then
                End If
            End If

            'For rewinding management END
        End Sub

        ''' <summary>
        ''' Replaces the filter with the given set by applying only the difference. Example: filter
        ''' {1,2,3} and new set {2,3,4}, with 4 in _included, removes {1} and adds {4}; ids not in
        ''' _included are ignored.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub setFilter(ByVal newIsolationBucket As Identification.ActorKeyValueCollection)
            Dim addToFilterBucket As Identification.ActorKeyValueCollection
            Dim removeFromFilterBucket As Identification.ActorKeyValueCollection

            Dim currentEntityId As Integer
            Dim newEntityId As Integer

            addToFilterBucket = New Identification.ActorKeyValueCollection

            removeFromFilterBucket = New Identification.ActorKeyValueCollection

            ' Every visible id missing from the new set is removed, whether or not it is in
            ' _included.
            For Each currentEntityId In _visible
                If newIsolationBucket.Contains(currentEntityId) Then Continue For
                removeFromFilterBucket.Add(currentEntityId)
            Next

            For Each newEntityId In newIsolationBucket
                If Not _included.Contains(newEntityId) Then Continue For
                ' Ids that are already visible are not put in the add bucket, so that bucket holds
                ' only real changes.
                If Not _visible.Contains(newEntityId) Then
                    addToFilterBucket.Add(newEntityId)
                End If
            Next

            ' Both sub-calls pass False, so the change is recorded below as a single setIsolation
            ' item that holds both buckets, not as two separate items.
            RemoveFromFilterList(removeFromFilterBucket, False)
            AddtoFilter(addToFilterBucket, False)

            If addToFilterBucket.Count > 0 Or removeFromFilterBucket.Count > 0 Then

                'create rewinding information
                _rewinder.Add(New RewindItem(Me, removeFromFilterBucket, addToFilterBucket, VisualizationType.setIsolation))
            End If
        End Sub

        ''' <summary>
        ''' Only ids not yet in the filter are made visible and recorded. Visibility is set before
        ''' the id joins _visible.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub AddtoFilter(ByRef rowstobeShownbucket As Identification.ActorKeyValueCollection, ByVal setRewinder As Boolean)

            'For rewinding management BEGIN
            Dim _rewindBucket As Identification.ActorKeyValueCollection
            _rewindBucket = New Identification.ActorKeyValueCollection
            'For rewinding management END
            Dim currentobjectid As Integer
            ' Example: _visible {1} and input {1,2}: only 2 is made visible, recorded and added.
            For Each currentobjectid In rowstobeShownbucket
                If Not _visible.Contains(currentobjectid) Then
                    setVisibility(currentobjectid, True)
                    _rewindBucket.Add(currentobjectid)
                    _visible.Add(currentobjectid)
                End If
            Next

            If setRewinder = True Then
                ' When nothing changed, no rewind item is added.
                If _rewindBucket.Count = 0 Then Exit Sub
                _rewinder.Add(New RewindItem(Me, _rewindBucket, VisualizationType.addToIsolation))
            End If
        End Sub
    End Class

End Namespace
