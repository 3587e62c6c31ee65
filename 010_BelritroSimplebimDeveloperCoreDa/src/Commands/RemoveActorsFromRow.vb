' Removes 3D actors, given by key, from a row's reference geometry as an undoable command. The
' table and model are captured from the row at construction and stay fixed. Execute re-resolves
' the row through a RowTracker using that fixed model, removes each key, and keeps only the
' successful removals for an AddActorsToModelRow undo.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Commands
	Public Class RemoveActorsFromRow
		Inherits ModelDataCommandBase

		Private _row As Row
		Private _table As Table
		Private _actorkeys As List(Of Actor3DKey)
		Private _model As Model

		Public Sub New(row As Row, actors As IEnumerable(Of Actor3DKey))

			_row = row
			_table = _row.Table
			_actorkeys = New List(Of Actor3DKey)(actors)
			_model = _row.Model

		End Sub

		Public ReadOnly Property Row As Row
			Get
				Return _row
			End Get
		End Property

		Public ReadOnly Property Table As Table
			Get
				Return _table
			End Get
		End Property

		Public ReadOnly Property ActorKeys As ObjectModel.ReadOnlyCollection(Of Actor3DKey)
			Get
				' Callers get a read-only view, so the keys to remove can only be set by the
				' constructor.
				Return _actorkeys.AsReadOnly
			End Get
		End Property


		Friend Function Execute(rowTracker As RowTracker) As Boolean

			Dim removedActorKeys As List(Of Actor3DKey)

			Me._row = rowTracker.GetCurrentRow(Me._row, Me.Model)
			removedActorKeys = New List(Of Actor3DKey)
			For Each actorToRemove As Actor3DKey In Me._actorkeys
				If Me._row.ReferenceGeometry3D.RemoveActor(actorToRemove) Then
					removedActorKeys.Add(actorToRemove)
				End If
			Next
			' When nothing was removed, Execute returns False and creates no new undo. Otherwise
			' the undo re-adds just the removed keys.
			If removedActorKeys.Count <> 0 Then
				Me._undo = New AddActorsToModelRow(Me.Row, removedActorKeys)
			Else
				Return False
			End If
			Return True

		End Function

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property

		Dim _undo As AddActorsToModelRow
		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return _undo
			End Get
		End Property

		Public Overrides ReadOnly Property Model As Model
			Get
				Return _model
			End Get
		End Property

	End Class
End Namespace
