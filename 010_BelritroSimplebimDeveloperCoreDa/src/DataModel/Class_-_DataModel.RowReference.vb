' Tracks which actor ids reference one row, identified by a ReferenceValue, and keeps the owning
' Model's reverse index in step: every successful add or remove also calls
' AddRowToReferencingActor or RemoveRowToReferencingActor on the model. Storage changes shape with
' size: nothing, a single integer, a List up to a threshold, then a HashSet, and removals shrink
' it back the same way. Public members taking ActorKey wrap Friend Core methods that take raw
' integers. Most members throw ObjectDisposedException after Dispose, which first clears the
' actors so the model's entries for this row are removed.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel

    Public NotInheritable Class RowReferenceGeometry

        ''' <summary>
        ''' Starts in UndefinedActors with no storage allocated; the reference value and model are
        ''' kept for the model callbacks.
        ''' </summary>
        Friend Sub New(rowReference As ReferenceValue, model As Model)
            _refValue = rowReference
            _model = model
        End Sub

        Private ReadOnly _refValue As ReferenceValue
        Private _model As Model

#Region "Actors"

#Region "Fields"

        ''' <summary>
        ''' Selects which field holds the ids: _actor in OneActor, _actors in FewActors, _actorSet
        ''' in ManyActors. The other two stay at -1 or Nothing.
        ''' </summary>
        Private _state As RRState = RRState.UndefinedActors
        Private _actor As Integer = -1
        Private _actors As List(Of Integer)
        Private _actorSet As HashSet(Of Integer)
        ''' <summary>
        ''' FewActors holds 2 to 10 ids. Adding an 11th copies the list into a HashSet, and removing
        ''' from a set leaves 10 ids, which converts it back to a list.
        ''' </summary>
        Private Const _actorSetThreshold As Integer = 10

        Private Enum RRState
            UndefinedActors = 1
            OneActor = 2
            FewActors = 3
            ManyActors = 4
        End Enum

#End Region

        ''' <summary>
        ''' Counts from whichever storage the current state uses, giving 0 in UndefinedActors.
        ''' </summary>
        Public ReadOnly Property ActorCount As Integer
            Get
                CheckDisposed()
                Select Case _state
                    Case RRState.OneActor
                        Return 1
                    Case RRState.FewActors
                        Return _actors.Count
                    Case RRState.ManyActors
                        Return _actorSet.Count
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        Public Sub ClearActors()
            CheckDisposed()
            ' Runs before the fields are reset because ActorKeys reads the current storage; each
            ' id's reverse link in the model is removed one by one.
            For Each a In ActorKeys
                _model.RemoveRowToReferencingActor(_refValue, a.Value)
            Next
            _state = RRState.UndefinedActors
            _actor = -1
            _actors = Nothing
            _actorSet = Nothing
        End Sub

        ''' <summary>
        ''' Builds a new list of ActorKey on each call from the active storage, then passes it with
        ''' its count and first item to ChainedReadOnlyCollection. With no actors the list is empty
        ''' and the first item is Nothing. In ManyActors the order follows HashSet enumeration.
        ''' </summary>
        Public ReadOnly Property ActorKeys As Collections.ChainedReadOnlyCollection(Of Identification.ActorKey)
            Get
                CheckDisposed()
                Dim firstCount As Integer
                Dim firstItem As Identification.ActorKey
                Dim _bulkActors As New List(Of Identification.ActorKey)
                Select Case _state
                    Case RRState.OneActor
                        firstCount = 1
                        firstItem = New Identification.ActorKey(_actor)
                        _bulkActors.Add(firstItem)
                    Case RRState.FewActors
                        For Each itm In _actors
                            Dim actorKey As Identification.ActorKey = New Identification.ActorKey(itm)
                            _bulkActors.Add(actorKey)
                        Next
                        firstCount = _bulkActors.Count
                        firstItem = _bulkActors.First
                    Case RRState.ManyActors
                        For Each itm In _actorSet
                            Dim actorKey As Identification.ActorKey = New Identification.ActorKey(itm)
                            _bulkActors.Add(actorKey)
                        Next
                        firstCount = _bulkActors.Count
                        firstItem = _bulkActors.First
                    Case Else
                        firstCount = 0
                        firstItem = Nothing
                End Select
                Return New Collections.ChainedReadOnlyCollection(Of Identification.ActorKey)(_bulkActors, firstCount, firstItem)
            End Get
        End Property

        ''' <summary>
        ''' Gives the same ids as ActorKeys but as a Query.ActorKeyCollection, and it does not check
        ''' for disposal.
        ''' </summary>
        Friend ReadOnly Property QueryActorKeys As Query.ActorKeyCollection
            Get
                Dim result As Query.ActorKeyCollection
                Select Case _state
                    Case RRState.OneActor
                        result = New Query.ActorKeyCollection
                        result.Add(New Identification.ActorKey(_actor))
                        Return result
                    Case RRState.FewActors
                        result = New Query.ActorKeyCollection
                        For Each a In _actors
                            result.Add(New Identification.ActorKey(a))
                        Next
                        Return result
                    Case RRState.ManyActors
                        result = New Query.ActorKeyCollection
                        For Each a In _actorSet
                            result.Add(New Identification.ActorKey(a))
                        Next
                        Return result
                    Case Else
                        Return New Query.ActorKeyCollection()
                End Select
            End Get
        End Property

        Public Function AddActor(key As Identification.ActorKey) As Boolean
            Return AddActorCore(key.Value)
        End Function

        ''' <summary>
        ''' Returns False without touching state or the model for ids of zero or below, because -1
        ''' marks "no actor", and for ids already present. For example, in OneActor holding 5,
        ''' adding 7 gives list [5, 7] and FewActors.
        ''' </summary>
        Friend Function AddActorCore(a As Integer) As Boolean
            CheckDisposed()
            If a <= 0 Then Return False
            If ContainsActorCore(a) Then Return False
            Select Case _state
                Case RRState.UndefinedActors
                    _actor = a
                    _state = RRState.OneActor
                Case RRState.OneActor
                    _actors = New List(Of Integer)
                    _actors.Add(_actor)
                    _actors.Add(a)
                    ' Cleared so only the list carries ids in FewActors.
                    _actor = -1
                    _state = RRState.FewActors
                Case RRState.FewActors
                    If _actors.Count < _actorSetThreshold Then
                        _actors.Add(a)
                    Else
                        ' Reached when the list already holds 10 ids. Every id is copied into the
                        ' set together with the new one, and the list is dropped.
                        _actorSet = New HashSet(Of Integer)
                        For Each itm In _actors
                            _actorSet.Add(itm)
                        Next
                        _actorSet.Add(a)
                        _actors = Nothing
                        _state = RRState.ManyActors
                    End If
                Case RRState.ManyActors
                    _actorSet.Add(a)
                Case Else
                    Return False
            End Select
            ' The model is notified only after the local storage accepts the new id.
            _model.AddRowToReferencingActor(_refValue, a)
            Return True
        End Function

        Public Function ContainsActor(key As Identification.ActorKey) As Boolean
            CheckDisposed()
            Return ContainsActorCore(key.Value)
        End Function

        ''' <summary>
        ''' Checks the active storage. The list scan is bounded by the threshold, and the set lookup
        ''' is by hash.
        ''' </summary>
        Friend Function ContainsActorCore(a As Integer) As Boolean
            CheckDisposed()
            Select Case _state
                Case RRState.UndefinedActors
                    Return False
                Case RRState.OneActor
                    Return _actor = a
                Case RRState.FewActors
                    Return _actors.Contains(a)
                Case RRState.ManyActors
                    Return _actorSet.Contains(a)
                Case Else
                    Return False
            End Select
        End Function

        Public Function RemoveActor(key As Identification.ActorKey) As Boolean
            Return RemoveActorCore(key.Value)
        End Function

        ''' <summary>
        ''' Mirrors AddActorCore. Non-positive or absent ids return False, and the model is notified
        ''' only after an id is actually removed.
        ''' </summary>
        Friend Function RemoveActorCore(a As Integer) As Boolean
            CheckDisposed()
            If a <= 0 Then Return False
            Select Case _state
                Case RRState.UndefinedActors
                    Return False
                Case RRState.ManyActors
                    If Not _actorSet.Remove(a) Then Return False
                    ' Example: 11 ids, remove one, and 10 remain, so the set turns back into a
                    ' list. This matches the point where AddActorCore grows into a set.
                    If _actorSet.Count = _actorSetThreshold Then
                        ' From HashSet back to List
                        _actors = New List(Of Integer)
                        For Each itm In _actorSet
                            _actors.Add(itm)
                        Next
                        _actorSet = Nothing
                        _state = RRState.FewActors
                    End If
                    _model.RemoveRowToReferencingActor(_refValue, a)
                    Return True
                Case RRState.FewActors
                    If Not _actors.Remove(a) Then Return False
                    ' FewActors always holds at least two ids, so a single removal can leave one
                    ' but never zero.
                    If _actors.Count = 1 Then
                        ' From List back to single item
                        _actor = _actors(0)
                        _actors = Nothing
                        _state = RRState.OneActor
                    End If
                    _model.RemoveRowToReferencingActor(_refValue, a)
                    Return True
                Case RRState.OneActor
                    If _actor <> a Then Return False
                    _actor = -1
                    _state = RRState.UndefinedActors
                    _model.RemoveRowToReferencingActor(_refValue, a)
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Reads the other instance's private storage directly and adds each id through
        ''' AddActorCore. Duplicates and non-positive ids are skipped, and each newly added id is
        ''' registered with the model. A disposed other is in UndefinedActors, so it contributes
        ''' nothing.
        ''' </summary>
        Public Sub MergeActors(other As RowReferenceGeometry)
            CheckDisposed()
            Select Case other._state
                Case RRState.UndefinedActors

                Case RRState.OneActor
                    AddActorCore(other._actor)
                Case RRState.FewActors
                    For Each itm In other._actors
                        AddActorCore(itm)
                    Next
                Case RRState.ManyActors
                    For Each itm In other._actorSet
                        AddActorCore(itm)
                    Next
            End Select
        End Sub

        ''' <summary>
        ''' Clearing first means this instance ends up holding exactly the other's actors. The model
        ''' sees all removals before the additions.
        ''' </summary>
        Friend Sub ReplaceActors(a As RowReferenceGeometry)
            ClearActors()
            MergeActors(a)
        End Sub

#End Region

#Region "Identity"
        ''' <summary>
        ''' ClearActors runs while _model is still set, because it calls into the model, and before
        ''' _disposed is set, so its own disposal checks pass. Later calls do nothing.
        ''' </summary>
        Friend Sub Dispose()
            If Not IsDisposed Then
                ClearActors()
                _model = Nothing
                _disposed = True
            End If
        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Called at the start of most public and Friend members, so any use after Dispose fails
        ''' here instead of reaching a missing model.
        ''' </summary>
        Private Sub CheckDisposed()
            If _disposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

        Private _disposed As Boolean = False

#End Region

    End Class

End Namespace
