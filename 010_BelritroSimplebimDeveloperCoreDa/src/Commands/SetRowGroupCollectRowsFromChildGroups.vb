Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Commands
	''' <summary>
	''' Command to set the <see cref="CollectRowsFromChildGroups"/> property of
	''' a <see cref="RowGroupBase"/>.
	''' </summary>
	Public Class SetRowGroupCollectRowsFromChildGroups
		Inherits ModelDataCommandBase

		''' <summary>
		''' The model is read from this group now, and DoIt resolves the group against it.
		''' </summary>
		Public Sub New(ByVal group As RowGroupBase, ByVal collectRowsFromChildGroups As Boolean)
			m_Group = group
			m_CollectRowsFromChildGroups = collectRowsFromChildGroups
			m_Model = group.Model
		End Sub

		''' <summary>
		''' Target <see cref="RowGroupBase"/>.
		''' </summary>
		Public ReadOnly Property Group As RowGroupBase
			Get
				Return m_Group
			End Get
		End Property

		Private m_Group As RowGroupBase

		''' <summary>
		''' <see cref="RowGroupBase.CollectRowsFromChildGroups"/>.
		''' </summary>
		Public ReadOnly Property CollectRowsFromChildGroups As Boolean
			Get
				Return m_CollectRowsFromChildGroups
			End Get
		End Property

		Private m_CollectRowsFromChildGroups As Boolean

		Private m_Model As DataModel.Model

		Private m_Undo As SetRowGroupCollectRowsFromChildGroups

		''' <summary>
		''' Create or update the cubes data.
		''' </summary>
		''' <param name="service">Cube service.</param>
		''' <returns>Boolean indicating whether action was successful.</returns>
		Friend Function DoIt(service As DataService) As Boolean
			' Replace the stored group with the instance resolved in this command's model.
			m_Group = service.ResolveRowGroup(m_Group, Me.Model)

			' Setting the flag it already has is not a change, so no undo is made and False is
			' returned.
			If Me.m_Group.CollectRowsFromChildGroups = CollectRowsFromChildGroups Then Return False

			' The undo is built from the current flag before it is overwritten, so undoing
			' restores the old value.
			m_Undo = New SetRowGroupCollectRowsFromChildGroups(m_Group, m_Group.CollectRowsFromChildGroups)

			Group.CollectRowsFromChildGroups = CollectRowsFromChildGroups
			Return True
		End Function

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Reference to the <see cref="DataModel.Model"/> instance
		''' the command is executed on.
		''' </summary>
		Public Overrides ReadOnly Property Model As DataModel.Model
			Get
				Return m_Model
			End Get
		End Property

		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return m_Undo
			End Get
		End Property

	End Class
End Namespace
