Imports Belritro.Simplebim.Developer.Core.DataCube.Query


Namespace DataModel

	''' <summary>
	''' EventArgs for the RowGroupRowsRemoved events: RowGroup.RowsRemoved and DataModel.RowGroupRowsRemoved.
	''' </summary>
	Public Class RowGroupRowsRemovedEventArgs
		Inherits RowGroupRowsChangedEventArgsBase

#Region "|  Class CodePart : Constructors  |"

		''' <summary>
		''' Constructor for the RowGroupRowsRemovedEventArgs.
		''' </summary>
		Friend Sub New(ByVal group As RowGroupBase, ByVal rows As Belritro.Simplebim.Developer.Core.DataCube.Query.RowCollection)
			' The removed rows go to the base unchanged; Rows exposes them read-only, and HasRows
			' is False when none were removed.
			MyBase.New(group, rows)
		End Sub

#End Region

	End Class

End Namespace
