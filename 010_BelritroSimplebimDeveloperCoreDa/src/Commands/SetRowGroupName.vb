Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Commands
	''' <summary>
	''' Command to set the name of a <see cref="RowGroupBase"/>.
	''' </summary>
	Public Class SetRowGroupName
		Inherits ModelDataCommandBase

		Public Sub New(ByVal group As RowGroupBase, ByVal name As String)
			m_Group = group
			m_Name = name
			m_Model = group.Model
		End Sub

		''' <summary>
		''' <see cref="RowGroupBase"/> to set the <see cref="Name"/>
		''' to.
		''' </summary>
		Public ReadOnly Property Group As RowGroupBase
			Get
				Return m_Group
			End Get
		End Property

		Private m_Group As RowGroupBase

		''' <summary>
		''' <see cref="RowGroupBase.Name"/> for <see cref="Group"/> to set.
		''' </summary>
		Public ReadOnly Property Name As String
			Get
				Return m_Name
			End Get
		End Property

		Private m_Name As String

		Private m_Model As DataModel.Model

		Private m_Undo As SetRowGroupName

		''' <summary>
		''' Create or update the cubes data.
		''' </summary>
		''' <param name="service">Cube service.</param>
		''' <returns>Boolean indicating whether action was successful.</returns>
		Friend Function DoIt(service As DataService) As Boolean
			' Replace the stored group with the instance resolved in this command's model.
			m_Group = service.ResolveRowGroup(m_Group, Me.Model)

			Dim name As String = Nothing
			name = Me.m_Group.Name
			' VB string = treats Nothing and an empty string as equal, so switching between them
			' is reported as no change.
			If name = Me.m_Name Then Return False
			' The undo keeps the old name, read before the write.
			m_Undo = New SetRowGroupName(m_Group, name)
			Me.m_Group.Name = Me.m_Name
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
