' Manages how actors look and which ones are selected, visible or peeled in the 3D view. The
' painter and transform methods pass actor keys and values straight to _engine3D. The filtering
' methods keep the sets _selected, _highlighted, _visible, _peeled and _included in step with each
' other. setSelection, ShowAll, Shoot and Peel change those sets and either record a RewindItem on
' _rewinder or delegate to methods that take a record flag. selectHighlighted turns the current
' highlight into selection changes and then empties the highlight.
Imports Belritro.Simplebim.Developer
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Geometry3D
    Partial Public Class Bucket3D


        Private Iw3d As I3DComponent

        Private _ActorList As ActorKeyValueCollection
        Private _HiddenList As ActorKeyValueCollection
        Private _SelectionList As ActorKeyValueCollection
        Private _HighlightedList As ActorKeyValueCollection
        Private _peelBucket As ActorKeyValueCollection

        Private _FilteredBucket As Rewinder


#Region "Painter"
        ''' <summary>
        ''' Sends the color to the engine once per key, using each key's Value, so an empty
        ''' collection changes nothing.
        ''' </summary>
        Protected Friend Sub setColor(ByRef actorKeys As Actor3DKeyCollection, color As Drawing.Color)
            For Each tutul As Actor3DKey In actorKeys
                _engine3D.setColor(tutul.Value, color)
            Next
        End Sub

        Protected Friend Sub setTransparency(ByRef actorKey As Integer, transparency As Double, [override] As Boolean)
            _engine3D.setTransparency(actorKey, transparency, [override])
        End Sub

        ''' <summary>
        ''' Loops over the keys and forwards each Value with the same transparency and override
        ''' flag.
        ''' </summary>
        Protected Friend Sub setTransparency(ByRef actorKeys As Actor3DKeyCollection, transparency As Double, [override] As Boolean)
            For Each tutul As Actor3DKey In actorKeys
                _engine3D.setTransparency(tutul.Value, transparency, [override])
            Next
        End Sub

        Protected Friend Sub setVisibility(ByRef actorKey As Integer, visible As Boolean)
            _engine3D.setVisibility(actorKey, visible)
        End Sub

        ''' <summary>
        ''' Unlike the color and transparency overloads, the whole collection goes to the engine in
        ''' a single call instead of one call per key.
        ''' </summary>
        Protected Friend Sub setVisibility(ByRef actorKeys As ActorKeyValueCollection)
            _engine3D.setVisibility(actorKeys)
        End Sub





        Public Sub setTransformation(viewport As Integer, id As Integer, x As Double, y As Double, z As Double)
            _engine3D.setTransformation(viewport, id, x, y, z)
        End Sub

        ''' <summary>
        ''' Both branches return exactly what the engine gave, so the result is either the engine's
        ''' array or Nothing, and callers must check for Nothing.
        ''' </summary>
        Public Function getTransformation(viewport As Integer, id As Integer) As Double()
            Dim dumpcik As Double()
            Dim lump As Double() = Nothing
            lump = _engine3D.getTransformation(viewport, id)
            If Not lump Is Nothing Then
                dumpcik = lump
            Else
                dumpcik = Nothing
            End If
            Return dumpcik
        End Function

        Public Sub setRotation(viewport As Integer, actorKey As Actor3DKey, x As Double, y As Double, z As Double, angle As Double)
            _engine3D.setRotation(viewport, actorKey.Value, x, y, z, angle)
        End Sub

        ''' <summary>
        ''' Same engine call as the public setTransformation, kept private under the translation
        ''' name.
        ''' </summary>
        Private Sub setTranslation(viewport As Integer, id As Integer, x As Double, y As Double, z As Double)
            _engine3D.setTransformation(viewport, id, x, y, z)
        End Sub

        Private Function getTranslation(viewport As Integer, id As Integer) As Double()
            Return _engine3D.getTransformation(viewport, id)
        End Function

#End Region

#Region "Filtering Methods"

        ''' <summary>
        ''' Removes the currently selected actors from the filter list and leaves the selection
        ''' empty.
        ''' </summary>
        Public Sub Shoot()
            ' The selection is copied first because ClearSelection empties _selected before
            ' the filter is changed.
            Dim newList As ActorKeyValueCollection
            newList = New ActorKeyValueCollection
            For Each volovBuba As Integer In Me._selected
                newList.Add(volovBuba)
            Next
            Me.ClearSelection(True, True)
            Me.RemoveFromFilterList(newList, True)
        End Sub

        Public Sub SelectAll()
            ' Asks for every actor in _visible, and setSelection still drops any that are not
            ' visible.
            setSelection(_visible)
        End Sub

        Public Sub ShowAll()
            Dim newList As New ActorKeyValueCollection
            ' Worked case: _included {1,2,3}, _peeled {2}, _visible {1} gives newList {3}, and
            ' only actor 3 is restyled and shown.
            For Each buba As Integer In Me._included
                ' Peeled actors are skipped. Only actors that are in Included and are not yet in
                ' _visible are added there, restyled and made visible.
                If Not _peeled.Contains(buba) Then
                    ' An actor must be in both _included and Included to be shown again.
                    If Me.Included.Contains(buba) Then
                        If Not _visible.Contains(buba) Then
                            _visible.Add(buba)
                            newList.Add(buba)
                            Me.ApplyProperties(buba)
                            setVisibility(buba, True)
                        End If
                    End If
                End If
            Next

            ' The rewind item is recorded even when newList is empty.
            _rewinder.add(New RewindItem(Me, newList, VisualizationType.addToIsolation))
        End Sub

        Public Sub Peel()
            ' Builds the union of selected and highlighted keys without duplicates, e.g. selected
            ' {4,5} plus highlighted {5,6} gives {4,5,6}.
            Dim newPeelList As New ActorKeyValueCollection

            For Each volovBuba As Integer In Me._selected
                newPeelList.Add(volovBuba)
            Next

            For Each volovBuba As Integer In Me._highlighted
                If Not newPeelList.Contains(volovBuba) Then
                    newPeelList.Add(volovBuba)
                End If
            Next

            ' Selection and highlight are cleared whether or not anything is visible. Actors enter
            ' _peeled only when there are visible objects.
            _selected.Clear()
            _highlighted.Clear()

            If HasVisibleObjects() Then
                Me.RemoveFromFilterList(newPeelList, True)

                For Each volovBuba As Integer In newPeelList
                    ' The Contains check keeps each key only once in _peeled across repeated
                    ' peels.
                    If Not _peeled.Contains(volovBuba) Then
                        _peeled.Add(volovBuba)
                    End If
                Next
            End If
        End Sub

        Public Sub ClearPeeling()

        End Sub




        ''' <summary>
        ''' changes the selection list
        ''' </summary>
        Public Sub selectHighlighted()
            ' Becomes True at the first highlighted actor that is not yet selected, and the scan
            ' stops there.
            Dim hasUnselected As Boolean = False
            If HasHighlightedObjects() Then
                For Each volovBuba As Integer In _highlighted
                    If Not _selected.Contains(volovBuba) Then
                        hasUnselected = True
                        Exit For
                    End If
                Next

                ' With Ctrl held the highlight toggles: if any highlighted actor is unselected,
                ' all are added; if all are already selected, they are removed.
                If Control.ModifierKeys = Keys.Control Or Control.ModifierKeys = Keys.ControlKey Then
                    If hasUnselected Then
                        AddToSelection(_highlighted, True)
                    Else
                        RemoveFromSelectionList(_highlighted, True)
                    End If
                Else
                    ' Without Ctrl the selection is replaced by the highlight, but only when that
                    ' brings in something new, so re-clicking an already selected highlight leaves
                    ' the selection as it is.
                    If hasUnselected Then
                        setSelection(_highlighted)
                    End If
                End If

                ' The highlight is consumed in every branch where it existed.
                _highlighted.Clear()
            Else
                ' With nothing highlighted, the whole selection is cleared.
                ClearSelection(True, True)
            End If
        End Sub

        ''' <summary>
        ''' Applies the new selection as a difference from the current one. Example: selected {1,2}
        ''' and a fully visible request {2,3} give remove {1} and add {3}, so actor 2 is left
        ''' untouched.
        ''' </summary>
        Public Sub setSelection(ByRef newSelectionbucket As ActorKeyValueCollection)

            Dim newRemoveBucket As ActorKeyValueCollection
            Dim newAddBucket As ActorKeyValueCollection

            Dim filteredBucket As ActorKeyValueCollection

            newRemoveBucket = New ActorKeyValueCollection

            newAddBucket = New ActorKeyValueCollection

            filteredBucket = New ActorKeyValueCollection

            '//if this element is in the meantime filtered, then do not include it in the selection
            For Each volovBuba As Integer In newSelectionbucket
                If IsVisibleActor(volovBuba) Then
                    filteredBucket.Add(volovBuba)
                End If
            Next

            ' Anything now selected that is not in the filtered request is removed, including
            ' actors that were dropped because they are not visible.
            For Each actor As Integer In Me._selected
                If Not filteredBucket.Contains(actor) Then
                    newRemoveBucket.Add(actor)
                End If
            Next

            For Each actor As Integer In filteredBucket
                If Not Me._selected.Contains(actor) Then
                    newAddBucket.Add(actor)
                End If
            Next

            ' Both calls pass False, and the change is recorded as a single rewind item below
            ' rather than by these calls.
            Me.RemoveFromSelectionList(newRemoveBucket, False)
            Me.AddToSelection(newAddBucket, False)

            ' A request identical to the current selection records nothing, so no empty undo step
            ' is added.
            If newAddBucket.Count > 0 Or newRemoveBucket.Count > 0 Then
                _rewinder.add(New RewindItem(Me, newRemoveBucket, newAddBucket, VisualizationType.setSelection))
            End If

        End Sub

#End Region

    End Class
End Namespace
