Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands
	''' <summary>
	''' Command to classify a <see cref="RowGroupBase"/>.
	''' </summary>
	Public Class SetRowGroupClassification
		Inherits ModelDataCommandBase

		''' <summary>
		''' The model is taken from the group passed in here, and DoIt later resolves the group
		''' against it.
		''' </summary>
		Public Sub New(ByVal group As RowGroupBase, ByVal classification As ClassificationBase)
			m_Group = group
			m_Classification = classification
			m_Model = group.Model
		End Sub

		''' <summary>
		''' <see cref="RowGroupBase"/> that will be classified. 
		''' </summary>
		Public ReadOnly Property Group As RowGroupBase
			Get
				Return m_Group
			End Get
		End Property

		Private m_Group As RowGroupBase

		''' <summary>
		''' <see cref="ClassificationBase"/> to add to the given <see cref="RowGroupBase"/>.
		''' </summary>
		Public ReadOnly Property Classification As ClassificationBase
			Get
				Return m_Classification
			End Get
		End Property

		Private m_Classification As ClassificationBase

		Private m_Model As DataModel.Model

		Private m_Undo As SetRowGroupClassification

		''' <summary>
		''' Create or update the cubes data.
		''' </summary>
		''' <param name="service">Cube service.</param>
		''' <returns>Boolean indicating whether action was successful.</returns>
		Friend Function DoIt(service As DataService) As Boolean
			' Replace the stored group with the instance resolved in this command's model, so the
			' change and its undo both act on that instance.
			m_Group = service.ResolveRowGroup(m_Group, Me.Model)
			Dim value As ClassificationBase = Nothing
			value = CType(Group.Classification, ClassificationBase)

			' If the group has no classification and none is requested, report no change and leave
			' Undo as Nothing.
			If Classification Is Nothing And value Is Nothing Then Return False

			If Not Classification Is Nothing And Not value Is Nothing Then
				' This compares with ClassificationBase's = operator. A change between Nothing and
				' a classification always counts.
				If Classification = value Then Return False
			End If

			Me.m_Group.Classification = Me.m_Classification
			' The undo re-applies the classification read before the write. If that was Nothing,
			' undo clears it again.
			m_Undo = New SetRowGroupClassification(m_Group, value)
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
