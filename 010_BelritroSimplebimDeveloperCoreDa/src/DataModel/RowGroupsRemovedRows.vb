' Maps each row group to a read-only collection of rows.
Imports Belritro.Simplebim.Developer.Core.DataCube.Query


Namespace DataModel

	Public Class RowGroupsRemovedRows
		Inherits Dictionary(Of RowGroupBase, RowReadOnlyCollection)

	End Class

End Namespace
