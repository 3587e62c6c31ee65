Imports Belritro.simplebim.Developer.Core.Application.Commands
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification


Namespace Commands

	''' <summary>
	'''   Command to remove a set of <see cref="RowViewGroup" /> from the <see cref="ModelView" /> in-scope.
	''' </summary>
	''' <seealso cref="ModelViewCommandBase" />
	Public Class RemoveInScopeRowViewGroups
		Inherits ModelViewCommandBase

		Dim _groups As DataModelView.RowViewGroupCollection

		Dim _modelView As DataModelView.ModelView

		''' <summary>
		''' Nothing until Execute has run.
		''' </summary>
		Dim _undoCommand As ModelViewCommandGroup

		''' <summary>
		'''   Construct a <see cref="RemoveInScopeRowViewGroups" /> {Command}
		''' </summary>
		''' <param name="groups">The group collection.</param>
		''' <param name="modelView">The current ModelView instance.</param>
		Public Sub New(ByVal groups As IEnumerable(Of RowViewGroup), ByVal modelView As DataModelView.ModelView)
			MyBase.New()
			Me._groups = New RowViewGroupCollection()

			Dim i As RowViewGroup
			For Each i In groups
				Me._groups.Add(i)
			Next
			_modelView = modelView
		End Sub

		''' <summary>
		'''   Gets the groups which are removed.
		''' </summary>
		''' <value>
		'''   Returns a <see cref="RowViewGroupReadOnlyCollection" /> instance.
		'''   </value>
		Public ReadOnly Property Groups As RowViewGroupReadOnlyCollection
			Get
				Return Me._groups.AsReadOnly()
			End Get
		End Property

		''' <summary>
		'''   Gets the ModelView for the Command.
		''' </summary>
		''' <value>A <see cref="ModelView"></see> instance.</value>
		Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
			Get
				Return Me._modelView
			End Get
		End Property

		''' <summary>
		'''   Execute the command.
		''' </summary>
		''' <param name="controller">The instance of the ApplicationController which executes
		'''   the command.</param>
		Friend Function Execute(ByVal controller As ApplicationController) As Boolean
			' Swap in the controller's current instances of the groups first, so the undo record
			' and the removal below both act on the groups the view actually holds.
			Me._groups = controller.GetCurrentGroups(Me._groups, Me.ModelView)
			' save all undoable data for the undo
			Me._undoCommand = New ModelViewCommandGroup(Me)
			' The undo restores in-scope membership first and the filtered-in state second, in the
			' order the commands are added.
			Me._undoCommand.Commands.Add(New AddInScopeRowViewGroups(Me._groups.ModelGroups, Me.ModelView))
			Dim filteredInGroups As New DataModelView.RowViewGroupCollection()
			Dim group As RowViewGroup
			For Each group In Me._groups
				' IsFilteredIn is read here, before any group leaves the in-scope set, so the undo
				' captures the state from before this command ran.
				If group.IsFilteredIn Then filteredInGroups.Add(group)
			Next
			' Only add a filter-restoring step when at least one group was filtered in.
			If filteredInGroups.Count > 0 Then
				Me._undoCommand.Commands.Add(New AddFilteredInRowViewGroups(filteredInGroups, Me.ModelView))
			End If
			Dim removedGroup As RowViewGroup
			For Each removedGroup In Me._groups
				Me.ModelView.InScopeGroups.Remove(removedGroup)
			Next
			' Always reports success, even when none of the groups was in scope.
			Return True
		End Function

		''' <summary>
		'''   Gets if the command is undoable.
		''' </summary>
		''' <value>Returns a <see cref="Boolean" />.</value>
		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		'''   Gets the undo command for the command.
		''' </summary>
		''' <value>A <see cref="CommandBase" /> instance.</value>
		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return Me._undoCommand
			End Get
		End Property
	End Class
End Namespace
