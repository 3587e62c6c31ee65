' Removes row-view groups from a model view's filtered-in set as an undoable command. Only groups
' that are filtered in when the command is built are kept. Execute maps them to their current
' instances through a RowGroupTracker, removes them, and records an AddFilteredInRowViewGroups to
' put them back.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Commands

	Public Class RemoveFilteredInRowViewGroups
		Inherits ModelViewCommandBase

		Private _groups As RowViewGroupCollection
		Private ReadOnly _modelview As ModelView

		Public Sub New(groups As IEnumerable(Of RowViewGroup), modelView As ModelView)

			_groups = New RowViewGroupCollection
			For Each froup As RowViewGroup In groups
				If froup.IsFilteredIn Then
					_groups.Add(froup)
				End If
			Next
			_modelview = modelView

		End Sub

		Public ReadOnly Property Groups As RowViewGroupReadOnlyCollection
			Get
				Return _groups.AsReadOnly
			End Get
		End Property

		Public Overrides ReadOnly Property ModelView As ModelView
			Get
				Return _modelview
			End Get
		End Property

		Friend Function Execute(rowGroupTracker As RowGroupTracker) As Boolean

			' An empty selection returns False before the tracker is consulted, so no undo is
			' made.
			If _groups.Count = 0 Then Return False
			_groups = rowGroupTracker.GetCurrentGroups(_groups, Me.ModelView)
			For Each froup As RowViewGroup In _groups
				Me.ModelView.FilteredInGroups.Remove(froup)
			Next
			' The undo covers every group in the resolved collection, because the return value of
			' Remove is not checked.
			_undo = New AddFilteredInRowViewGroups(_groups, Me.ModelView)
			Return True

		End Function

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property

		Dim _undo As AddFilteredInRowViewGroups
		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return _undo
			End Get
		End Property

	End Class

End Namespace
