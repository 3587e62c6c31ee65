' Controls which actors of the bucket are shown, hidden, isolated, ghosted or made opaque.
' Requests are first narrowed to ids in _included and then passed to shared helpers:
' RemoveFromFilterList for hiding, AddtoFilter for showing and setFilter for isolating.
' setVisibility and setTransparency do the per-actor work. Hiding keeps _visible and _selected in
' step with what is drawn and, when asked, records one RewindItem per call that holds only the ids
' actually hidden. Where both could apply, the selection takes priority over the highlight.
Imports Belritro.Simplebim.Common
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Runtime

Namespace Geometry3D

    Partial Public Class Bucket3D

#Region "Fields"
        Dim _hiddenShapes As ActorKeyValueCollection
        ''' <summary>
        ''' This holds all objects which are on the stage.
        ''' </summary>
        Dim _vizShapes As ActorKeyValueCollection

        ''' <summary>
        ''' Holds the list of highlighted 
        ''' </summary>
        Dim _highlightedActors As ActorKeyValueCollection

        ''' <summary>
        ''' Holds the list of selected
        ''' </summary> 
        Dim _selectedActors As ActorKeyValueCollection

        Dim _actorMaterials As Dictionary(Of Integer, ActorMaterials)

        ''' <summary>
        ''' Records the whole-stage transparency mode last applied: Ghost after GhostAll and
        ''' Selection after OpaqueAll. The per-actor Ghost and Opaque calls leave it unchanged.
        ''' </summary>
        Dim _transparentRepresentation As RepresentationStyleType
#End Region

        ''' <summary>
        ''' Hides each id of bucket that is currently visible and removes it from _visible and
        ''' _selected, leaving _highlighted untouched. With setRewinder True, one
        ''' removeFromIsolation step is recorded holding just the ids that were hidden, and none is
        ''' recorded when nothing was visible. Example: for bucket {3, 8} with only 8 visible, 8 is
        ''' hidden and a step for {8} is recorded.
        ''' </summary>
        Public Sub RemoveFromFilterList(ByRef bucket As ActorKeyValueCollection, ByVal setRewinder As Boolean)
            Dim filter As ActorKeyValueCollection

            filter = New ActorKeyValueCollection

            ' Only ids in _visible are acted on, and each one is removed from it. Repeating
            ' the call with the same ids therefore changes nothing and records no step.
            For Each id As Integer In bucket
                If _visible.Contains(id) Then
                    setVisibility(id, False)

                    filter.Add(id)

                    _visible.Remove(id)
                    _selected.Remove(id)
                End If
            Next

            If setRewinder Then

                If filter.Count > 0 Then
                    _rewinder.Add(New RewindItem(Me, filter, VisualizationType.removeFromIsolation))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Ids outside _included are skipped. Null or empty input, or input with no included ids,
        ''' does nothing, so AddtoFilter is never called with an empty collection.
        ''' </summary>
        Public Sub Show(actors As ActorKeyValueCollection)
            Dim actorsToCheck As ActorKeyValueCollection
            Dim id As Integer

            If actors IsNot Nothing Then
                If actors.Count > 0 Then

                    actorsToCheck = New ActorKeyValueCollection

                    For Each id In actors
                        If _included.Contains(id) Then
                            actorsToCheck.Add(id)
                        End If
                    Next

                    If actorsToCheck.Count > 0 Then
                        AddtoFilter(actorsToCheck, False)
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Isolates the selection if there is one, otherwise the highlight, and with neither
        ''' nothing changes. _selected is handed to setFilter as it is, without the _included check
        ''' that Isolate applies.
        ''' </summary>
        Public Sub IsolateSelected()
            If HasSelectedObjects() Then
                setFilter(_selected)
            ElseIf HasHighlightedObjects() Then
                setFilter(_highlighted)
            End If
        End Sub

        ''' <summary>
        ''' Only ids in _included are isolated. If none of the given ids qualify, setFilter is not
        ''' called, so the current filter stays as it was instead of being replaced by an empty one.
        ''' </summary>
        Public Sub Isolate(actors As ActorKeyValueCollection)
            Dim id As Integer
            Dim filter As ActorKeyValueCollection

            If actors IsNot Nothing AndAlso actors.Count > 0 Then

                filter = New ActorKeyValueCollection

                For Each id In actors
                    If _included.Contains(id) Then
                        filter.Add(id)
                    End If
                Next

                If filter.Count > 0 Then
                    setFilter(filter)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Hides every visible actor and records a single removeFromIsolation step for all of them,
        ''' so one rewind covers the whole batch.
        ''' </summary>
        Public Sub HideAll()
            Dim filter As ActorKeyValueCollection
            Dim id As Integer

            filter = New ActorKeyValueCollection

            For Each id In _visible
                setVisibility(id, False)

                filter.Add(id)
            Next

            ' The collections are cleared only after the loop, because _visible is being
            ' enumerated above. Selection and highlight are cleared too, so no hidden actor is
            ' left selected or highlighted.
            _visible.Clear()
            _selected.Clear()
            _highlighted.Clear()

            If filter.Count > 0 Then
                _rewinder.Add(New RewindItem(Me, filter, VisualizationType.removeFromIsolation))
            End If

        End Sub

        ''' <summary>
        ''' Hides the selection, or the highlight when nothing is selected. A rewind step is always
        ''' requested.
        ''' </summary>
        Public Sub HideSelected()
            Dim delList As ActorKeyValueCollection

            delList = New ActorKeyValueCollection

            If HasSelectedObjects() Then

                ' The ids are copied first because RemoveFromFilterList removes each id from
                ' _selected while it loops over its argument. Passing _selected itself
                ' would change that collection during the loop.
                For Each id As Integer In _selected
                    delList.Add(id)
                Next

                ' The selection is cleared before hiding, so the removals from _selected inside
                ' RemoveFromFilterList find nothing left to remove.
                ClearSelection(True, True)

                RemoveFromFilterList(delList, True)

            Else
                If HasHighlightedObjects() Then

                    ' The highlight is copied before ClearHighLight runs, so the ids that get
                    ' hidden do not depend on what that call leaves in _highlighted.
                    For Each id As Integer In _highlighted
                        delList.Add(id)
                    Next

                    ClearHighLight()

                    RemoveFromFilterList(delList, True)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Hides the given actors that are in _included. setRewinder is passed straight through, so
        ''' the caller decides whether the step can be rewound.
        ''' </summary>
        Public Sub Hide(actors As ActorKeyValueCollection, setRewinder As Boolean)

            Dim filter As ActorKeyValueCollection

            If (actors IsNot Nothing) AndAlso actors.Count > 0 Then

                filter = New ActorKeyValueCollection

                For Each id As Integer In actors
                    If _included.Contains(id) Then
                        filter.Add(id)
                    End If
                Next

                If filter.Count > 0 Then
                    RemoveFromFilterList(filter, setRewinder)
                End If


            End If

        End Sub


        ''' <summary>
        ''' Restores each included actor that has a _colors entry to its stored transparency, or to
        ''' 1.0 when its ActorMaterials holds none. Example: an actor with no stored value gets 1.0,
        ''' and one storing 0.5 gets 0.5. Actors without a _colors entry are left alone.
        ''' </summary>
        Public Sub OpaqueAll()

            Dim opacity As Double

            For Each id As Integer In _included
                Dim materials As ActorMaterials = Nothing

                If _colors.TryGetValue(id, materials) Then

                    opacity = 0.0

                    If materials.TryGetTransparency(opacity) Then

                        setTransparency(id, opacity, False)

                    Else

                        setTransparency(id, 1.0, False)

                    End If
                End If
            Next


            _transparentRepresentation = RepresentationStyleType.Selection

        End Sub

        ''' <summary>
        ''' Applies the same restore as OpaqueAll, limited to the given ids that are in both _colors
        ''' and _included. _transparentRepresentation stays as it was.
        ''' </summary>
        Public Sub Opaque(actors As ActorKeyValueCollection)

            If actors IsNot Nothing AndAlso actors.Count > 0 Then

                Dim opacity As Double
                For Each id As Integer In actors
                    If _colors.ContainsKey(id) Then


                        If _included.Contains(id) Then

                            opacity = 0.0

                            If _colors(id).TryGetTransparency(opacity) Then

                                setTransparency(id, opacity, False)

                            Else

                                setTransparency(id, 1.0, False)

                            End If
                        End If

                    End If
                Next

            End If

        End Sub


        ''' <summary>
        ''' Sets each included actor that has a _colors entry to 0.1 transparency, passing True
        ''' where the opaque calls pass False. Selected actors are skipped, so they keep their
        ''' current look.
        ''' </summary>
        Public Sub GhostAll()

            For Each id As Integer In _included
                If _colors.ContainsKey(id) Then
                    If Not _selected.Contains(id) Then
                        setTransparency(id, 0.1, True)
                    End If
                End If
            Next

            _transparentRepresentation = RepresentationStyleType.Ghost
        End Sub
        ''' <summary>
        ''' Per-actor form of GhostAll with the same three checks. The representation mode is not
        ''' changed.
        ''' </summary>
        Public Sub Ghost(actors As ActorKeyValueCollection)
            If actors IsNot Nothing AndAlso actors.Count > 0 Then
                For Each id As Integer In actors
                    If _colors.ContainsKey(id) Then
                        If Not _selected.Contains(id) Then
                            If _included.Contains(id) Then
                                setTransparency(id, 0.1, True)
                            End If
                        End If
                    End If
                Next

            End If
        End Sub

    End Class

End Namespace
