Imports Belritro.Simplebim.Developer.Core.DataCube.Query


Namespace DataModel

	''' <summary>
	''' Base class to create EventArgs for events occurring in the DataModel.
	''' </summary>
	Public MustInherit Class RowGroupRowsChangedEventArgsBase
		Inherits RowGroupEventArgsBase


#Region "|  Fields / Properties  |"

		Private ReadOnly m_LocalRows As RowCollection

		''' <summary>
		''' Gets a value indicating whether the set of the changed local rows is not empty.
		''' </summary>
		Public Overridable ReadOnly Property HasRows As Boolean
			Get
				Return If(m_LocalRows Is Nothing, m_LocalRowsAsReadOnly.Count, m_LocalRows.Count) > 0
			End Get
		End Property

		Private ReadOnly m_LocalRowsAsReadOnly As RowReadOnlyCollection

		''' <summary>
		''' Gets a read-only collection of the changed local rows.
		''' </summary>
		Public Overridable ReadOnly Property Rows As RowReadOnlyCollection
			Get
				' With no rows from the constructor, the read-only field is used instead.
				If m_LocalRows Is Nothing Then Return m_LocalRowsAsReadOnly
				Return m_LocalRows.AsReadOnly
			End Get
		End Property

#End Region


#Region "|  Class CodePart : Constructors  |"

		''' <summary>
		''' Constructor creating the RowGroupRowsChangedEventArgsBase.
		''' </summary>
		Friend Sub New(ByVal group As RowGroupBase, ByVal rows As RowCollection)
			MyBase.New(group)

			m_LocalRows = rows
		End Sub


		''' <summary>
		''' This leaves the rows as Nothing, so a subclass using it must override HasRows and Rows,
		''' as RowGroupRowsSetEventArgs does.
		''' </summary>
		Friend Sub New(ByVal group As RowGroupBase)
			Me.New(group, Nothing)
		End Sub

#End Region

	End Class

End Namespace
