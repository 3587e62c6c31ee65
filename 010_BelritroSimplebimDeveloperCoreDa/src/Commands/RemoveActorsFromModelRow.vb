' Removes 3D actors, given by key, from one model row's reference geometry as an undoable command.
' Execute first re-resolves the row through a RowTracker. It then removes each key and builds an
' AddActorsToModelRow holding only the keys that were actually removed, so undo puts back exactly
' those.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Commands
	Public Class RemoveActorsFromModelRow
		Inherits ModelDataCommandBase

		Private _row As Row
		Private _actors As List(Of Actor3DKey)

		Public Sub New(row As Row, items As IEnumerable(Of Actor3D))

			Me._row = row
			Me._actors = New List(Of Actor3DKey)
			' Only the keys are kept, in a new list that does not depend on the passed sequence.
			For Each a As Actor3D In items
				_actors.Add(a.Key)
			Next

		End Sub

		Public Sub New(row As Row, items As IEnumerable(Of Actor3DKey))

			Me._row = row
			Me._actors = New List(Of Actor3DKey)
			For Each a As Actor3DKey In items
				_actors.Add(a)
			Next

		End Sub

		Public Overrides ReadOnly Property Model As DataModel.Model
			Get
				' The model is derived from the current row, so after Execute replaces the row the
				' model follows it.
				Return Me.Row.Model
			End Get
		End Property

		Public ReadOnly Property Row As Row
			Get
				Return Me._row
			End Get
		End Property

		Public ReadOnly Property Actors As List(Of Actor3DKey)
			Get
				Return Me._actors
			End Get
		End Property

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property

		Friend Function Execute(rowTracker As RowTracker) As Boolean
			Dim removedActorKeys As List(Of Actor3DKey)

			Me._row = rowTracker.GetCurrentRow(Me._row, Me.Model)
			removedActorKeys = New List(Of Actor3DKey)(Me.Actors.Count)
			For Each actorToRemove As Actor3DKey In Me.Actors
				If Me.Row.ReferenceGeometry3D.RemoveActor(actorToRemove) Then
					removedActorKeys.Add(actorToRemove)
				End If
			Next
			' Example: for keys A, B and C where RemoveActor succeeds only for A and C, the undo
			' re-adds A and C and the result is True. If none succeed, no undo is made and False
			' is returned.
			If removedActorKeys.Count <> 0 Then
				Me._undo = New AddActorsToModelRow(Me.Row, removedActorKeys)
			Else
				Return False
			End If
			Return True
		End Function

		Dim _undo As AddActorsToModelRow
		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return _undo
			End Get
		End Property
	End Class
End Namespace
