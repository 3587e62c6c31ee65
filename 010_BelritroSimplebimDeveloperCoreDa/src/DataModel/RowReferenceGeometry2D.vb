' Tracks the set of positive integer actor keys attached to one row reference and keeps the model
' in step with it. Every successful add or remove is mirrored on the model through
' AddActor2DReference or RemoveActor2DReference. Storage changes shape with the count: a single
' integer for one key, a list for two to ten keys, and a hash set for eleven or more. MergeActors
' and CopyFrom reuse AddActor, so merged keys follow the same checks and model registration.
' Disposal clears the actors first, which unregisters them from the model, and then drops the
' model.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace DataModel

    ''' <summary>
    ''' A helper class which acts like a set of keys which are marked in an <see cref="RowReference">RowReference</see>.
    ''' </summary>
    Public NotInheritable Class RowReferenceGeometry2D
        'members
        Private ReadOnly rowReference As ReferenceValue
        ''' <summary>
        ''' Needed to register and unregister each key; set to Nothing by _Dispose, after
        ''' ClearActors has used it.
        ''' </summary>
        Private _model As Model
        ''' <summary>
        ''' Decides which storage field is live: None uses none, Cells uses actorSingleKey, Row uses
        ''' actorListKeys and Column uses actorHashKeys; the unused fields hold -1 or Nothing.
        ''' </summary>
        Private referenceMode As ReferenceModes
        Private actorSingleKey As Integer
        Private actorListKeys As List(Of Integer)
        Private actorHashKeys As HashSet(Of Integer)
        Private _isDisposed As Boolean

        Private Enum ReferenceModes
            None = 1
            Cells = 2
            Row = 3
            Column = 4
        End Enum

        'construction and initialization
        Friend Sub New(rowReference As ReferenceValue, model As Model)
            Me.rowReference = rowReference
            _model = model
            referenceMode = ReferenceModes.None
            actorSingleKey = -1
            actorListKeys = Nothing
            actorHashKeys = Nothing
        End Sub

        ''' <summary>
        ''' Reads the number of actors in this geometry
        ''' </summary>
        Public ReadOnly Property ActorCount As Integer
            Get
                ' Cells mode holds exactly one key by construction, and None falls through to 0.
                _CheckDisposed()
                Select Case referenceMode
                    Case ReferenceModes.Cells
                        Return 1

                    Case ReferenceModes.Row
                        Return actorListKeys.Count

                    Case ReferenceModes.Column
                        Return actorHashKeys.Count
                End Select
                Return 0
            End Get
        End Property

        'methods

        ''' <summary>
        ''' Clears the actors in this geometry
        ''' </summary>
        Public Sub ClearActors()
            ' ActorKeys builds a separate snapshot list, so the loop does not read the fields that
            ' are reset afterwards; each key is unregistered from the model before the local state
            ' is emptied.
            _CheckDisposed()
            For Each key As Actor2dKey In ActorKeys
                _model.RemoveActor2DReference(rowReference, key.Value)
            Next
            referenceMode = ReferenceModes.None
            actorSingleKey = -1
            actorListKeys = Nothing
            actorHashKeys = Nothing
        End Sub

        ''' <summary>
        ''' Reads the where this reference is referenced in cells
        ''' </summary>
        Public ReadOnly Property ActorKeys As ReadOnlyCollection(Of Actor2dKey)
            Get
                ' Builds a new list on every call, so callers cannot change the internal storage;
                ' in Column mode the order follows HashSet enumeration, not insertion order.
                _CheckDisposed()
                Dim result = New List(Of Actor2dKey)()
                Dim actor As Actor2dKey
                Select Case referenceMode
                    Case ReferenceModes.Cells
                        result.Add(New Actor2dKey(actorSingleKey))
                        Exit Select

                    Case ReferenceModes.Row
                        Dim actorKey As Integer
                        For Each actorKey In actorListKeys
                            actor = New Actor2dKey(actorKey)
                            result.Add(actor)
                        Next
                        Exit Select

                    Case ReferenceModes.Column
                        Dim actorKey As Integer
                        For Each actorKey In actorHashKeys
                            actor = New Actor2dKey(actorKey)
                            result.Add(actor)
                        Next
                        Exit Select
                End Select
                Return result.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Returns the same keys as ActorKeys but as an Actor2dKeyCollection and without the
        ''' disposed check; None mode yields an empty collection rather than Nothing.
        ''' </summary>
        Friend ReadOnly Property Actor2DKeys As Actor2dKeyCollection
            Get
                Dim result As Actor2dKeyCollection = Nothing
                Select Case referenceMode
                    Case ReferenceModes.Cells
                        result = New Actor2dKeyCollection()
                        result.Add(New Actor2dKey(actorSingleKey))
                        Return result

                    Case ReferenceModes.Row
                        result = New Actor2dKeyCollection()
                        For Each id In actorListKeys
                            result.Add(New Actor2dKey(id))
                        Next
                        Return result

                    Case ReferenceModes.Column
                        result = New Actor2dKeyCollection()
                        For Each id In actorHashKeys
                            result.Add(New Actor2dKey(id))
                        Next
                        Return result

                    Case Else
                        Return New Actor2dKeyCollection()
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Adds a new actor by key to this geometry
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns>Returns if the operation was successful - it fails if the key is not positive or already present</returns>
        Public Function AddActor(key As Actor2dKey) As Boolean
            Return AddActor(key.Value)
        End Function

        Friend Function AddActor(key As Integer) As Boolean
            _CheckDisposed()
            ' Rejects zero and negative keys, which also keeps the -1 placeholder in
            ' actorSingleKey from ever being stored as a real key.
            If Not key > 0 Then
                Return False
            End If
            ' Duplicates are rejected before any state changes, so the model is never asked to
            ' register the same key twice from here.
            If ContainsActor(key) Then
                Return False
            End If
            ' Example: adding 5 gives Cells with 5; adding 8 gives Row [5, 8]; the list grows to
            ' ten keys; the eleventh key moves all eleven into a hash set and switches to Column.
            Select Case referenceMode
                Case ReferenceModes.None
                    'this is the first entry...
                    actorSingleKey = key
                    referenceMode = ReferenceModes.Cells
                    Exit Select

                Case ReferenceModes.Cells
                    'upgrade to a row
                    'first collect the keys
                    actorListKeys = New List(Of Integer)()
                    actorListKeys.Add(actorSingleKey)
                    actorListKeys.Add(key)
                    actorSingleKey = -1
                    referenceMode = ReferenceModes.Row
                    Exit Select

                Case ReferenceModes.Row
                    Dim listLength As Integer = actorListKeys.Count
                    ' The list may hold at most ten keys; the count is checked before the add, so
                    ' the eleventh key triggers the switch to a hash set.
                    If listLength < 10 Then
                        actorListKeys.Add(key)
                    Else
                        'upgrade to columns...
                        actorHashKeys = New HashSet(Of Integer)()
                        For Each k As Integer In actorListKeys
                            actorHashKeys.Add(k)
                        Next
                        actorHashKeys.Add(key)
                        actorListKeys = Nothing
                        referenceMode = ReferenceModes.Column
                    End If
                    Exit Select

                Case ReferenceModes.Column
                    actorHashKeys.Add(key)
                    Exit Select

                ' Reached only if the mode holds an unexpected value; it returns False without
                ' telling the model.
                Case Else
                    Return False
            End Select
            ' The model is notified only after the local state has been updated and only on
            ' success.
            _model.AddActor2DReference(rowReference, key)
            Return True
        End Function

        ''' <summary>
        ''' Validates if a key is present in this geometry
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        Public Function ContainsActor(key As Actor2dKey) As Boolean
            _CheckDisposed()
            Return ContainsActor(key.Value)
        End Function

        ''' <summary>
        ''' Row mode does a linear search, which stays short because the list is capped at ten
        ''' entries; Column mode uses a hash lookup.
        ''' </summary>
        Friend Function ContainsActor(key As Integer) As Boolean
            _CheckDisposed()
            Select Case referenceMode
                Case ReferenceModes.None
                    Return False

                Case ReferenceModes.Cells
                    Return (actorSingleKey = key)

                Case ReferenceModes.Row
                    Return actorListKeys.Contains(key)

                Case ReferenceModes.Column
                    Return actorHashKeys.Contains(key)
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Removes an actor from the geometry. This fails if the key is not present in the geometry...
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        Public Function RemoveActor(key As Actor2dKey) As Boolean
            Return RemoveActor(key.Value)
        End Function

        Friend Function RemoveActor(key As Integer) As Boolean
            _CheckDisposed()
            ' Non-positive keys can never be stored, so they are rejected without searching.
            If Not key > 0 Then
                Return False
            End If
            Dim retVal As Boolean
            Select Case referenceMode
                Case ReferenceModes.None
                    'nothing to remove
                    retVal = False
                    Exit Select

                Case ReferenceModes.Cells
                    If key = actorSingleKey Then
                        actorSingleKey = -1
                        referenceMode = ReferenceModes.None
                        retVal = True
                    Else
                        retVal = False
                    End If
                    Exit Select

                Case ReferenceModes.Row
                    'remove from collection..
                    Dim ok As Boolean = actorListKeys.Remove(key)
                    If ok Then
                        'it existed...
                        If actorListKeys.Count = 1 Then
                            'switch the mode...
                            actorSingleKey = actorListKeys(0)
                            actorListKeys = Nothing
                            referenceMode = ReferenceModes.Cells
                        End If
                        retVal = True
                    Else
                        retVal = False
                    End If
                    Exit Select

                Case ReferenceModes.Column
                    'remove from collection
                    Dim ok As Boolean = actorHashKeys.Remove(key)
                    If ok Then
                        'it existed...
                        If actorHashKeys.Count = 10 Then
                            'switch the mode...
                            'collect the keys
                            actorListKeys = New List(Of Integer)()
                            For Each k As Integer In actorHashKeys
                                actorListKeys.Add(k)
                            Next
                            actorHashKeys = Nothing
                            referenceMode = ReferenceModes.Row
                        End If
                        retVal = True
                    Else
                        retVal = False
                    End If
                    Exit Select

                Case Else
                    retVal = False
            End Select
            ' The model is updated only when a key was actually removed, which mirrors AddActor.
            If retVal Then
                _model.RemoveActor2DReference(rowReference, key)
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Merges the current actors of another geometry into this one (without clearing this geometrie's actors)
        ''' </summary>
        ''' <param name="other"></param>
        Public Sub MergeActors(other As RowReferenceGeometry2D)
            ' The other geometry's private fields are read directly and left unchanged; each key
            ' goes through AddActor, so keys already present are skipped silently and each new key
            ' is registered with the model.
            _CheckDisposed()
            Select Case other.referenceMode
                Case ReferenceModes.None
                    'nothing to do

                Case ReferenceModes.Cells
                    AddActor(other.actorSingleKey)

                Case ReferenceModes.Row
                    Dim key As Integer
                    For Each key In other.actorListKeys
                        AddActor(key)
                    Next
                    Exit Select

                Case ReferenceModes.Column
                    Dim key As Integer
                    For Each key In other.actorHashKeys
                        AddActor(key)
                    Next
            End Select
        End Sub

        ''' <summary>
        ''' Clearing first unregisters the old keys from the model before the other geometry's keys
        ''' are added and registered.
        ''' </summary>
        Friend Sub CopyFrom(other As RowReferenceGeometry2D)
            ClearActors()
            MergeActors(other)
        End Sub

        'dispose logic
        Friend Sub _Dispose()
            ' A second dispose returns early, so ClearActors is not called on an already disposed
            ' object, where it would throw.
            If IsDisposed Then
                Return
            End If
            ' Must run before _model is set to Nothing, because ClearActors needs the model to
            ' unregister each key.
            ClearActors()
            _model = Nothing
            _isDisposed = True
        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Called by the public and friend members that read or change state; Actor2DKeys and
        ''' IsDisposed do not call it.
        ''' </summary>
        Private Sub _CheckDisposed()
            If _isDisposed Then
                Throw New ObjectDisposedException(Me.[GetType]().FullName)
            End If
        End Sub
    End Class
End Namespace
