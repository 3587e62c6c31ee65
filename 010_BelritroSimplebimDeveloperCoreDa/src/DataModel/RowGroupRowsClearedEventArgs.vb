Imports Belritro.Simplebim.Developer.Core.DataCube.Query


Namespace DataModel

	''' <summary>
	''' EventArgs for the RowGroupRowsCleared events: RowGroup.RowsCleared and Datamodel.RowGroupRowsCleared.
	''' </summary>
	Public Class RowGroupRowsClearedEventArgs
		Inherits RowGroupRowsChangedEventArgsBase


#Region "|  Class CodePart : Constructors  |"

		''' <summary>
		''' Constructor for the RowGroupRowsClearedEventArgs.
		''' </summary>
		Friend Sub New(ByVal group As RowGroupBase, ByVal localRows As RowCollection)
			' Passing Nothing here sends HasRows and Rows to the base's read-only fallback instead
			' of these rows.
			MyBase.New(group, localRows)
		End Sub


#End Region

	End Class

End Namespace
