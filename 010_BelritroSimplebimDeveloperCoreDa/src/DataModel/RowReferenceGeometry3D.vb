Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace DataModel

  ''' <summary>
  ''' Class that represents the three-dimensional geometry of a row. A row can be containing one or several
  ''' actor3Ds or IFCObjectDefinitions.
  ''' </summary>
  Public NotInheritable Class RowReferenceGeometry3D


#Region "Privates"
    Private _rowReference As ReferenceValue
    Private _model As Model

    Private _actorType As ActorType
    Private _actorID As Int32
    Private _actorIDs As List(Of Int32)
    Private _actorIDsHashSet As HashSet(Of Int32)

    Private _isDisposed As Boolean
#End Region


#Region "Init"
    Friend Sub New(ByVal rowReference As ReferenceValue, ByVal model As Model)
      _rowReference = rowReference
      _model = model
      ' Set explicitly because the enum starts at 1, so the default value 0 matches no state and
      ' every Select would fall through to its fallback.
      _actorType = ActorType.None
      ' -1 marks "no single actor"; it can never equal a stored ID because only positive IDs are
      ' accepted.
      _actorID = -1
      _actorIDs = Nothing
      _actorIDsHashSet = Nothing
    End Sub
#End Region

#Region "Actor Properties"

    ''' <summary>
    ''' Returns the number of actors by the row
    ''' </summary>
    Public ReadOnly Property ActorCount As Int32
      Get
        EnsureIsValid()

        Select Case _actorType
          Case ActorType.None
            Return 0
          Case ActorType.SingleActorByValue
            Return 1
          Case ActorType.DiscreteActorsByList
            Return _actorIDs.Count
          Case ActorType.DiscreteActorsByHash
            Return _actorIDsHashSet.Count
        End Select

        Return 0

      End Get
    End Property


    ''' <summary>
    ''' Clears all actors related to this row
    ''' </summary>
    Public Sub ClearActors()
      EnsureIsValid()

      ' ActorKeys builds a new list, so the model is updated from a snapshot before the fields are
      ' reset.
      For Each actorKey As Actor3DKey In ActorKeys
        _model.RemoveActor3DReference(_rowReference, actorKey.Value)
      Next

      _actorType = ActorType.None
      _actorID = -1
      _actorIDs = Nothing
      _actorIDsHashSet = Nothing
    End Sub

    ''' <summary>
    ''' Gets the actor identifier of related actors
    ''' </summary>
    Public ReadOnly Property ActorKeys As ReadOnlyCollection(Of Actor3DKey)
      Get
        EnsureIsValid()

        ' The result is a copy, so later adds or removes do not change a collection already handed
        ' out. In the hash state the order follows the hash set, not insertion.
        Dim keys As New List(Of Actor3DKey)
        Select Case _actorType
          Case ActorType.SingleActorByValue
            Dim actorKey As New Actor3DKey(_actorID)
            keys.Add(actorKey)
          Case ActorType.DiscreteActorsByList
            For Each actorID As Int32 In _actorIDs
              Dim actorKey As New Actor3DKey(actorID)
              keys.Add(actorKey)
            Next
          Case ActorType.DiscreteActorsByHash
            For Each actorID As Int32 In _actorIDsHashSet
              Dim actorKey As New Actor3DKey(actorID)
              keys.Add(actorKey)
            Next
        End Select

        Return keys.AsReadOnly()

      End Get
    End Property


    ''' <summary>
    ''' Gets the actor identifier of related actors as a Actor3DKeyCollection
    ''' </summary>
    Friend ReadOnly Property ActorKeysCollection As Actor3DKeyCollection
      Get

        Select Case _actorType

          Case ActorType.None
            Return New Actor3DKeyCollection()

          Case ActorType.SingleActorByValue
            Dim actorKeys As New Actor3DKeyCollection()
            actorKeys.Add(New Actor3DKey(_actorID))
            Return actorKeys

          Case ActorType.DiscreteActorsByList
            Dim actorKeys As New Actor3DKeyCollection()
            For Each actorID As Int32 In _actorIDs
              actorKeys.Add(New Actor3DKey(actorID))
            Next
            Return actorKeys

          Case ActorType.DiscreteActorsByHash
            Dim actorKeys As New Actor3DKeyCollection()
            For Each actorID As Int32 In _actorIDsHashSet
              actorKeys.Add(New Actor3DKey(actorID))
            Next
            Return actorKeys

          Case Else
            Return New Actor3DKeyCollection()

        End Select

      End Get
    End Property

    ''' <summary>
    ''' Adds an actor Key to a Reference3D and returns a boolean if its added or not.
    ''' </summary>
    ''' <param name="key">Actor3DKey of the Actor.</param>
    Public Function AddActor(ByVal key As Actor3DKey) As Boolean
      Return AddActorViaValue(key.Value)
    End Function


    ''' <summary>
    ''' Adds an actor to a Reference3D and returns a boolean if its added or not.
    ''' </summary>
    ''' <param name="actorID">ID value of the Actor.</param>
    Friend Function AddActorViaValue(ByVal actorID As Int32) As Boolean
      EnsureIsValid()

      ' Only positive IDs are valid
      If actorID <= 0 Then
        Return False
      End If

      ' Check if already added
      If ContainsActorViaValue(actorID) Then
        Return False
      End If

      Select Case _actorType
        Case ActorType.None
          _actorID = actorID
          _actorType = ActorType.SingleActorByValue

        ' The list state always holds at least two IDs; one ID is kept in _actorID instead.
        Case ActorType.SingleActorByValue
          ' From now on, create a list
          _actorIDs = New List(Of Int32)

          ' Add the already added actor ID and the actor which should be added
          _actorIDs.Add(_actorID)
          _actorIDs.Add(actorID)

          ' Clear the single actor ID
          _actorID = -1
          _actorType = ActorType.DiscreteActorsByList

        Case ActorType.DiscreteActorsByList
          ' The list holds at most 10 IDs. The 11th add moves all of them into a hash set, so the
          ' hash state always holds 11 or more. Example: a list of 10 plus one new ID gives a hash
          ' set of 11.
          If _actorIDs.Count < 10 Then
            ' Add to list
            _actorIDs.Add(actorID)
          Else
            ' From now on, use a hashset
            _actorIDsHashSet = New HashSet(Of Int32)

            ' Add the already collected IDs
            For Each element As Int32 In _actorIDs
              _actorIDsHashSet.Add(element)
            Next

            _actorIDsHashSet.Add(actorID)

            _actorIDs = Nothing
            _actorType = ActorType.DiscreteActorsByHash
          End If

        Case ActorType.DiscreteActorsByHash
          ' Add to hash set
          _actorIDsHashSet.Add(actorID)

        Case Else
          Return False
      End Select

      ' Add to model
      _model.AddActor3DReference(_rowReference, actorID)

      Return True
    End Function

    ''' <summary>
    ''' Checks if an Actor3D is present in the Reference3D.
    ''' </summary>
    ''' <param name="key">Actor3DKey.</param>
    Public Function ContainsActor(ByVal key As Actor3DKey) As Boolean
      EnsureIsValid()
      Return ContainsActorViaValue(key.Value)
    End Function

    ''' <summary>
    ''' Checks if an Actor3D is present in the Reference3D.
    ''' </summary>
    ''' <param name="actorID">ID value of the Actor.</param>
    Friend Function ContainsActorViaValue(ByVal actorID As Int32) As Boolean
      EnsureIsValid()

      Select Case _actorType
        Case ActorType.None
          Return False
        Case ActorType.SingleActorByValue
          Return (_actorID = actorID)
        Case ActorType.DiscreteActorsByList
          Return _actorIDs.Contains(actorID)
        Case ActorType.DiscreteActorsByHash
          Return _actorIDsHashSet.Contains(actorID)
      End Select

      ' Should not be reachable
      Return False
    End Function

    ''' <summary>
    ''' Removes an actor from a Reference3D and returns a boolean in case its deleted or not.
    ''' </summary>
    ''' <param name="key">ID value of the Actor.</param>
    Public Function RemoveActor(ByVal key As Actor3DKey) As Boolean
      Return RemoveActorViaValue(key.Value)
    End Function

    ''' <summary>
    ''' Removes an actor from a Reference3D and returns a boolean in case its deleted or not.
    ''' </summary>
    ''' <param name="actorID">ID value of the Actor.</param>
    Friend Function RemoveActorViaValue(ByVal actorID As Int32) As Boolean
      EnsureIsValid()

      ' Only positive IDs are valid
      If actorID <= 0 Then
        Return False
      End If

      Dim result As Boolean

      Select Case _actorType
        ' No actors, nothing to remove
        Case ActorType.None
          result = False

          ' One actor is removed
        Case ActorType.SingleActorByValue

          ' If ID is identical, clear the search field
          If _actorID = actorID Then
            _actorID = -1
            _actorType = ActorType.None
            result = True
          Else
            result = False
          End If

        Case ActorType.DiscreteActorsByList
          Dim wasRemoved As Boolean = _actorIDs.Remove(actorID)
          ' A removal that leaves one ID drops back to the single state, keeping the list minimum
          ' of two.
          If wasRemoved = False Then
            result = False
          Else
            ' If only one element remains switch to SingleActor-state
            If _actorIDs.Count = 1 Then
              _actorID = _actorIDs(0)
              _actorIDs = Nothing
              _actorType = ActorType.SingleActorByValue
            End If
            result = True
          End If

        Case ActorType.DiscreteActorsByHash
          ' Remove the item from the hash
          Dim wasRemoved As Boolean = _actorIDsHashSet.Remove(actorID)
          If wasRemoved = False Then
            result = False
          Else
            ' Ten elements are left in the hashset
            If _actorIDsHashSet.Count = 10 Then

              ' Create a list
              _actorIDs = New List(Of Int32)

              ' Copy hashset into list
              For Each element As Int32 In _actorIDsHashSet
                _actorIDs.Add(element)
              Next

              ' Clear the hashset
              _actorIDsHashSet = Nothing

              ' Set to list-state
              _actorType = ActorType.DiscreteActorsByList
            End If
            result = True
          End If

        Case Else
          result = False

      End Select

      ' Remove geometry reference
      If result Then
        _model.RemoveActor3DReference(_rowReference, actorID)
      End If

      Return result
    End Function

    ''' <summary>
    ''' Merges actors in two Reference3Ds.
    ''' </summary>
    ''' <param name="other">Reference3D of actors.</param>
    Public Sub MergeActors(ByVal other As RowReferenceGeometry3D)
      EnsureIsValid()

      ' Each ID goes through AddActorViaValue, so IDs already present or not positive are skipped
      ' without error. Merging a reference into itself adds nothing, because every ID is already
      ' contained before any change.
      Select Case other._actorType

        Case ActorType.None
          Return

        Case ActorType.SingleActorByValue
          AddActorViaValue(other._actorID)
          Return

        Case ActorType.DiscreteActorsByList
          For Each actorID As Int32 In other._actorIDs
            AddActorViaValue(actorID)
          Next
          Return

        Case ActorType.DiscreteActorsByHash
          For Each actorID As Int32 In other._actorIDsHashSet
            AddActorViaValue(actorID)
          Next
          Return

        Case Else
          Return
      End Select

    End Sub

    ''' <summary>
    ''' Replaces all actors with the baseReference actors.
    ''' </summary>
    ''' <param name="baseReference">Reference whose actors are taken over.</param>
    Friend Sub ReplaceActors(ByVal baseReference As RowReferenceGeometry3D)
      'clear all Actors
      ClearActors()

      'Merge from given reference
      MergeActors(baseReference)

    End Sub


    ''' <summary>
    ''' Represents Actor types of a row.
    ''' </summary>
    Private Enum ActorType
      None = 1
      SingleActorByValue = 2
      DiscreteActorsByList = 3
      DiscreteActorsByHash = 4
    End Enum


    ''' <summary>
    ''' Disposes this geometry reference.
    ''' </summary>
    Friend Sub Dispose()
      ' A second call returns here, so the model references are removed only once.
      If IsDisposed = True Then
        Return
      End If

      ' This must run before _isDisposed is set, because ClearActors calls EnsureIsValid. It must
      ' also run before _model is cleared, because it removes the references through the model.
      ClearActors()
      _model = Nothing
      _isDisposed = True
    End Sub

    ''' <summary>
    ''' Determines whether this geometry reference is disposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean
      Get
        Return _isDisposed
      End Get
    End Property

#End Region

#Region "For Raising Exceptions"
    Private Sub EnsureIsValid()
      If _isDisposed Then
        Throw New ObjectDisposedException(Me.GetType.FullName)
      End If
    End Sub
#End Region


  End Class

End Namespace
