Namespace DataModel

	''' <summary>
	''' Base class to create EventArgs for events occurring in the DataModel.
	''' </summary>
	Public MustInherit Class RowGroupEventArgsBase
		Inherits EventArgs


#Region "|  Fields / Properties  |"

		''' <summary>
		''' Gets the RowGroup to which this EventArgs refers to.
		''' </summary>
		Public ReadOnly Property Group As RowGroupBase

#End Region


#Region "|  Class CodePart : Constructors  |"

		''' <summary>
		''' Constructor creating the RowGroupEventArgsBase.
		''' </summary>
		Friend Sub New(ByVal group As RowGroupBase)
			MyBase.New()

			' The group is stored as given with no Nothing check, so every derived args type
			' reports whatever group its caller supplied.
			Me.Group = group
		End Sub

#End Region

	End Class

End Namespace
