Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace DataModel

	''' <summary>
	''' EventArgs for the RowGroupAdded events: Row.RowGroupAdded, DataModel.RowGroupAdded and RowGroup.RowGroupAdded.
	''' </summary>
	Public Class RowGroupAddedEventArgs
		Inherits RowGroupEventArgsBase

#Region "|  Class CodePart : Constructors  |"

		''' <summary>
		''' Constructor for the RowGroupAddedEventArgs.
		''' </summary>
		Friend Sub New(ByVal group As RowGroupBase)
			' Only the group is passed on; these args carry no rows, key or parent, so handlers
			' read everything from Group.
			MyBase.New(group)
		End Sub

#End Region

	End Class

End Namespace
