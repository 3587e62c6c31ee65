Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification


Namespace Commands
	''' <summary>
	''' Command to set a <see cref="CellValueBase"/> for
	''' a <see cref="IdentityBase"/> of <see cref="RowGroupProperty"/>.
	''' </summary>
	Public Class SetRowGroupPropertyValue
		Inherits ModelDataCommandBase

		Public Sub New(ByVal group As RowGroupBase, ByVal propertyIdentity As IdentityBase, ByVal value As CellValueBase)
			m_Group = group
			m_PropertyIdentity = propertyIdentity
			m_Value = value
			m_Model = group.Model
		End Sub

		''' <summary>
		''' <see cref="RowGroupBase"/> of the 
		''' </summary>
		Public ReadOnly Property Group As RowGroupBase
			Get
				Return m_Group
			End Get
		End Property

		Private m_Group As RowGroupBase

		Public ReadOnly Property PropertyIdentity As IdentityBase
			Get
				Return m_PropertyIdentity
			End Get
		End Property

		Private m_PropertyIdentity As IdentityBase

		Public ReadOnly Property Value As CellValueBase
			Get
				Return m_Value
			End Get
		End Property

		Private m_Value As CellValueBase

		Private m_Model As DataModel.Model

		Private m_Undo As SetRowGroupPropertyValue

		''' <summary>
		''' Create or update the cubes data.
		''' </summary>
		''' <param name="service">Cube service.</param>
		''' <returns>Boolean indicating whether action was successful.</returns>
		Friend Function DoIt(service As DataService) As Boolean
			' Replace the stored group with the instance resolved in this command's model.
			m_Group = service.ResolveRowGroup(m_Group, Me.Model)

			Dim prop As RowGroupProperty = Me.Group.GroupProperties(Me.PropertyIdentity)

			' If the group has no property with this identity, the command reports False and
			' leaves Undo as Nothing.
			If prop Is Nothing Then Return False

			' A Nothing value clears the property, so there is only work to do when the property
			' currently has a value.
			If Value Is Nothing Then
				If prop.HasValue = False Then Return False
			ElseIf prop.HasValue = True Then
				' This compares with CellValueBase's = operator. A new value for a property
				' without one always counts as a change.
				If prop.Value = Value Then Return False
			End If

			' The undo takes the property's value as read before the write.
			m_Undo = New SetRowGroupPropertyValue(m_Group, PropertyIdentity, prop.Value)
			' The result of TrySetValue is returned as the command's result.
			Return Me.Group.GroupProperties.TrySetValue(Me.PropertyIdentity, Me.Value)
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
