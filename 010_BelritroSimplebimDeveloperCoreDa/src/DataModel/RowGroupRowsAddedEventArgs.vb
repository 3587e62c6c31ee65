Namespace DataModel

	''' <summary>
	''' EventArgs for the RowGroupRowsAdded events: RowGroup.RowsAdded, DataModel.RowGroupRowsAdded and DataModel.RowGroupRowsReidentified
	''' </summary>
	Public Class RowGroupRowsAddedEventArgs
		Inherits RowGroupRowsChangedEventArgsBase

#Region "|  Class CodePart : Constructors  |"

		''' <summary>
		''' Constructor for the RowGroupRowsAddedEventArgs.
		''' </summary>
		Friend Sub New(ByVal group As RowGroupBase, ByVal rows As Belritro.Simplebim.Developer.Core.DataCube.Query.RowCollection)
			' The added rows go to the base unchanged; Rows exposes them read-only, and HasRows is
			' False for an empty collection.
			MyBase.New(group, rows)
		End Sub

#End Region

	End Class

End Namespace
