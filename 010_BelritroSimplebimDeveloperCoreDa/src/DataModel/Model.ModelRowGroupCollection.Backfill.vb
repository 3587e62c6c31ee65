Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

	''' <summary>
	''' Holds every row group of one model, indexed by instance id and, as a second index, by
	''' classification key. Groups with no classification are filed under ClassificationKey(0),
	''' which is also the key GetUnclassifiedGroups reads. Both indexes must be updated together
	''' when groups are registered or unregistered.
	''' </summary>
	Public Class ModelRowGroupCollection
		Implements IEnumerable(Of RowGroupBase)

		''' <summary>
		''' Backfilling rows into grouppropertycollections
		''' </summary>
		''' <param name="addedRow"></param>
		''' <remarks></remarks>
		Friend Sub BackfillRowGroupMembership(ByVal addedRow As Row)
			' Passes a newly added row to every group so their membership includes it.
			For Each rg In Me
				'This method is merely a backfiller for the serialization process
				rg.InternalRowAdded(addedRow)
			Next
		End Sub

End Class

End Namespace
