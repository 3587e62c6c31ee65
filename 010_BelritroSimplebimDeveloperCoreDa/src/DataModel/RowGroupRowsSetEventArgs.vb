' Carries the event for a group's rows being set, but keeps no rows of its own: both row
' properties read the group's current local rows each time they are accessed.
Imports Belritro.Simplebim.Developer.Core.DataCube.Query


Namespace DataModel

	''' <summary>
	''' EventArgs for the RowGroupRowsSet event: DataModel.RowGroupRowsSet.
	''' </summary>
	Public Class RowGroupRowsSetEventArgs
		Inherits RowGroupRowsChangedEventArgsBase


#Region "|  Class CodePart : Constructors  |"

		''' <summary>
		''' Constructor for the RowGroupRowsSetEventArgs.
		''' </summary>
		Friend Sub New(ByVal group As RowGroupBase)
			' The base receives no row collection, so its stored rows stay Nothing and the
			' overrides below are used instead.
			MyBase.New(group)
		End Sub

#End Region


#Region "|  Class CodePart : Fields / Methods / Properties  |"

		Public Overrides ReadOnly Property HasRows As Boolean
			Get
				Return Group.HasLocalRows
			End Get
		End Property


		''' <summary>
		''' Returns the group's rows as they are when read, not as they were when the event was
		''' raised.
		''' </summary>
		Public Overrides ReadOnly Property Rows As RowReadOnlyCollection
			Get
				Return Group.LocalRows
			End Get
		End Property

#End Region

	End Class

End Namespace
