' Keeps a set of distinct integer actor key values, taking plain integers as well as Actor3DKey
' and Actor2DKey values, which are reduced to their Value on the way in. Both key kinds share one
' HashSet, so a 3D key and a 2D key with the same Value are stored once and cannot be told apart
' here. The Model passed to the Has, Get and GetActors methods decides, per value, whether it is a
' 3D or 2D key or resolves to an actor. Merge, Subtract and Intersect change the collection in
' place.
Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Identification
Public Class ActorKeyValueCollection
  Implements IEnumerable(Of Integer)

#Region " Member variables "

  ''' <summary>
  ''' HashSet makes Add return False on duplicates; its enumeration order is not defined, so nothing
  ''' here relies on order.
  ''' </summary>
  Private _actorKeyValues As HashSet(Of Integer)

#End Region

#Region " Constructors "

  Public Sub New()

    Me._actorKeyValues = New HashSet(Of Integer)

  End Sub

  ''' <summary>
  ''' A Nothing argument gives an empty set; duplicates collapse, e.g. items {5, 5, 7} give Count 2.
  ''' </summary>
  Public Sub New(ByVal items As IEnumerable(Of Integer))

    If (items Is Nothing) Then
      Me._actorKeyValues = New HashSet(Of Integer)
    Else
      Me._actorKeyValues = New HashSet(Of Integer)(items)
    End If

  End Sub

  Public Sub New(ByVal items As IEnumerable(Of Actor3DKey))
    Me._actorKeyValues = New HashSet(Of Integer)

    If (items IsNot Nothing) Then
      For Each item In items
        Me._actorKeyValues.Add(item.Value)
      Next
    End If
  End Sub

  Public Sub New(ByVal items As IEnumerable(Of Actor2DKey))
    Me._actorKeyValues = New HashSet(Of Integer)

    If (items IsNot Nothing) Then
      For Each item In items
        Me._actorKeyValues.Add(item.Value)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Values from both sequences go into one set, so 3D key 5 plus 2D key 5 give Count 1.
  ''' </summary>
  Public Sub New(ByVal items3D As IEnumerable(Of Actor3DKey), ByVal items2D As IEnumerable(Of Actor2DKey))
    Me._actorKeyValues = New HashSet(Of Integer)

    If (items3D IsNot Nothing) Then
      For Each item In items3D
        Me._actorKeyValues.Add(item.Value)
      Next
    End If

    If (items2D IsNot Nothing) Then
      For Each item In items2D
        Me._actorKeyValues.Add(item.Value)
      Next
    End If
  End Sub

#End Region

#Region " Properties "

  Public ReadOnly Property Count As Integer
    Get
      Return Me._actorKeyValues.Count
    End Get
  End Property

#End Region

#Region " Methods "

#Region " Contains "

  Public Function Contains(ByVal item As Integer) As Boolean

    Return Me._actorKeyValues.Contains(item)

  End Function

  Public Function Contains(ByVal item As Actor3DKey) As Boolean

    Return Me._actorKeyValues.Contains(item.Value)

  End Function

  Public Function Contains(ByVal item As Actor2DKey) As Boolean

    Return Me._actorKeyValues.Contains(item.Value)

  End Function

#End Region

#Region " Clear "

  Public Sub Clear()
    Me._actorKeyValues.Clear()
  End Sub

#End Region

#Region " Clone "

  ''' <summary>
  ''' Me is passed as an IEnumerable(Of Integer), so the values are copied into a new HashSet and
  ''' later changes to either collection do not affect the other.
  ''' </summary>
  Public Function Clone() As ActorKeyValueCollection
    Return New ActorKeyValueCollection(Me)
  End Function

#End Region

#Region " Get Actor3DKeys "

  ''' <summary>
  ''' Stops at the first value the model accepts as a 3D key value; an empty collection returns
  ''' False.
  ''' </summary>
  Public Function HasActor3DKeys(ByVal model As Model) As Boolean

    For Each keyValue In Me._actorKeyValues
      If (model.IsActor3DKeyValue(keyValue) = True) Then
        Return True
      End If
    Next

    Return False

  End Function

  ''' <summary>
  ''' Values the model does not accept as 3D key values are skipped, so the result can hold fewer
  ''' items than Count.
  ''' </summary>
  Public Function GetActor3DKeys(ByVal model As Model) As Actor3DKeyCollection

    Dim data As New Actor3DKeyCollection()

    For Each keyValue In Me._actorKeyValues
      If (model.IsActor3DKeyValue(keyValue) = True) Then
        data.Add(New Actor3DKey(keyValue))
      End If
    Next

    Return data

  End Function

#End Region

#Region " Get Actor2DKeys "

  ''' <summary>
  ''' Same early exit as HasActor3DKeys, checked against 2D key values.
  ''' </summary>
  Public Function HasActor2DKeys(ByVal model As Model) As Boolean

    For Each keyValue In Me._actorKeyValues
      If (model.IsActor2DKeyValue(keyValue) = True) Then
        Return True
      End If
    Next

    Return False

  End Function

  Public Function GetActor2DKeys(ByVal model As Model) As Actor2DKeyCollection

    Dim data As New Actor2DKeyCollection()

    For Each keyValue In Me._actorKeyValues
      If (model.IsActor2DKeyValue(keyValue) = True) Then
        data.Add(New Actor2DKey(keyValue))
      End If
    Next

    Return data

  End Function

#End Region

#Region " Add "

  ''' <summary>
  ''' Returns False and leaves the set unchanged when the value is already present.
  ''' </summary>
  Public Function Add(ByVal item As Integer) As Boolean

    Return Me._actorKeyValues.Add(item)

  End Function

  Public Function Add(ByVal item As Actor3DKey) As Boolean

    Return Me._actorKeyValues.Add(item.Value)

  End Function

  Public Function Add(ByVal item As Actor2DKey) As Boolean

    Return Me._actorKeyValues.Add(item.Value)

  End Function

#End Region

#Region " Remove "

  ''' <summary>
  ''' Returns False when the value was not present.
  ''' </summary>
  Public Function Remove(ByVal item As Integer) As Boolean

    Return Me._actorKeyValues.Remove(item)

  End Function

  Public Function Remove(ByVal item As Actor3DKey) As Boolean

    Return Me._actorKeyValues.Remove(item.Value)

  End Function

  Public Function Remove(ByVal item As Actor2DKey) As Boolean

    Return Me._actorKeyValues.Remove(item.Value)

  End Function

#End Region

#Region " Merge "

  ''' <summary>
  ''' items must not be Nothing here; values already present are ignored.
  ''' </summary>
  Public Sub Merge(ByVal items As IEnumerable(Of Integer))

    For Each key In items
      Me._actorKeyValues.Add(key)
    Next

  End Sub

  Public Sub Merge(ByVal items As IEnumerable(Of Actor3DKey))

    For Each key In items
      Me._actorKeyValues.Add(key.Value)
    Next

  End Sub

  Public Sub Merge(ByVal items As IEnumerable(Of Actor2DKey))

    For Each key In items
      Me._actorKeyValues.Add(key.Value)
    Next

  End Sub

#End Region

#Region " Subtract "

  ''' <summary>
  ''' Values not present are ignored, and items must not be Nothing.
  ''' </summary>
  Public Sub Subtract(ByVal items As IEnumerable(Of Integer))

    For Each key In items
      Me._actorKeyValues.Remove(key)
    Next

  End Sub

  Public Sub Subtract(ByVal items As IEnumerable(Of Actor3DKey))

    For Each key In items
      Me._actorKeyValues.Remove(key.Value)
    Next

  End Sub

  Public Sub Subtract(ByVal items As IEnumerable(Of Actor2DKey))

    For Each key In items
      Me._actorKeyValues.Remove(key.Value)
    Next

  End Sub

#End Region

#Region " Intersect "

  Public Sub Intersect(ByVal items As ActorKeyValueCollection)

    ' Values to drop are gathered first because a HashSet cannot be changed while it is being
    ' enumerated; removing inside the first loop would make the enumerator throw. Example: {1, 2,
    ' 3} intersected with {2, 4} leaves {2}.
    Dim actorKeyValuesToRemove As New List(Of Integer)()

    For Each actorKeyValue In Me._actorKeyValues
      If (items.Contains(actorKeyValue) = False) Then
        actorKeyValuesToRemove.Add(actorKeyValue)
      End If
    Next

    For Each actorKeyValueToRemove In actorKeyValuesToRemove
      Me._actorKeyValues.Remove(actorKeyValueToRemove)
    Next

  End Sub

#End Region

#Region " Get Actors "

  ''' <summary>
  ''' The 3D lookup runs first, so a value that resolves to both kinds yields only the 3D actor, and
  ''' values resolving to neither are dropped; the list is sized to Count as an upper bound.
  ''' </summary>
  Public Function GetActors(ByVal model As Model) As List(Of ActorBase)

    Dim actor3DResult As Actor3D = Nothing
    Dim actor2DResult As Actor2D = Nothing
    Dim data As New List(Of ActorBase)(Me.Count)

    For Each keyValue In Me
      If (model.TryGetActor3DByKeyValue(keyValue, actor3DResult) = True) Then
        data.Add(actor3DResult)
      ElseIf (model.TryGetActor2DByKeyValue(keyValue, actor2DResult) = True) Then
        data.Add(actor2DResult)
      End If
    Next

    Return data

  End Function

#End Region

#End Region

#Region " Interface implementation - IEnumerable "

  Public Function GetEnumerator() As IEnumerator(Of Integer) Implements IEnumerable(Of Integer).GetEnumerator
    Return Me._actorKeyValues.GetEnumerator()
  End Function

  ''' <summary>
  ''' The non-generic enumerator delegates to the generic one, so both walk the same set.
  ''' </summary>
  Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Me.GetEnumerator()
  End Function

#End Region

End Class
End Namespace
