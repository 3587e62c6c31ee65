' Manages buckets by identity value and keeps the view on the bucket the engine reports as
' selected. `CreateBucketsForIdentity` adds one bucket for each distinct string value of an
' identity. `UpdateSelectedBucket` moves `locked_idBucket` to `Engine3D.SelectedBucketId`,
' clearing the old bucket's highlight and showing the new bucket's Tag in the status bar.
' `CenterViewOnSelectedBucket` centers on that same engine id.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.LockedBucket from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

	''' <summary>
	''' Tables without a column for the identity, and rows with no string value, are skipped. The
	''' sorted keys give ascending ids starting at the current bucket count: with 3 buckets and
	''' values "B" and "A", "A" gets id 3 and "B" gets id 4.
	''' </summary>
	Private Sub CreateBucketsForIdentity(identity As IdentityBase)
		Dim newBucket As Bucket3D = Nothing
		Dim columnView As ColumnView = Nothing
		Dim listOfKey As New SortedDictionary(Of String, Boolean)
		Dim idBucket As Integer = BucketManager.GetBucketCount()
		Dim key As String

		For Each table As TableView In ModelView.FilteredInTables

			columnView = table.ColumnCollection.GetColumnView(identity)

			If columnView Is Nothing Then
				Continue For
			End If

			For Each rowView As RowView In table.RowCollection
				key = String.Empty

				If Not rowView.ModelRow.RowHelper.TryGetString(columnView.ColumnBase, key) Then
					Continue For
				End If

				If listOfKey.ContainsKey(key) = False Then
					listOfKey.Add(key, False)
				End If
			Next
		Next

		For Each key In listOfKey.Keys
			newBucket = CreateBucket(idBucket, False)
			BucketManager.Add(newBucket)

			newBucket.AddIdentity(identity)
			newBucket.Tag = key
			idBucket += 1
		Next

	End Sub

	Private Sub UpdateSelectedBucket()
		Dim id_selected As Integer
		Dim e_bucket As Bucket3D = Nothing

		If BucketManager.IsEmpty Then
			Return
		End If

		id_selected = Engine3D.SelectedBucketId

		' Nothing happens if the selection has not changed.
		If id_selected = locked_idBucket Then
			Return
		End If

		If BucketManager.TryGetBucket(locked_idBucket, e_bucket) Then

			If e_bucket.IsHighlighted Then
				Engine3D.UpdateBucket(locked_idBucket)
				e_bucket.ClearHighlight()
				Engine3D.RefreshBucket(locked_idBucket)
			End If
		End If

		locked_idBucket = id_selected

		' The status bar is updated only if the new id resolves to a bucket.
		If Not BucketManager.TryGetBucket(id_selected, e_bucket) Then
			Return
		End If

		SetStatusbarSelectionInfo("Selection: " & e_bucket.Tag)
	End Sub

	''' <summary>
	''' The visible extent is preferred, with a fallback to the full bucket extent when it has no
	''' value. The center is the midpoint on each axis, so X from 2 to 10 gives 6.
	''' </summary>
	Private Sub CenterViewOnSelectedBucket()
		Dim idBucket As Integer
		Dim extent As AxisAlignedBoundingBox
		Dim viewboxBucket As AxisAlignedBoundingBox

		idBucket = Engine3D.SelectedBucketId

		Engine3D.UpdateBucket(idBucket)

		extent = BucketManager.GetVisibleBucketExtent(idBucket, Engine3D)

		If Not extent.HasValue Then

			viewboxBucket = BucketManager.GetBucketExtent(idBucket, Engine3D)

			Engine3D.SetViewCenter(viewboxBucket.XMin + (viewboxBucket.XMax - viewboxBucket.XMin) / 2, viewboxBucket.YMin + (viewboxBucket.YMax - viewboxBucket.YMin) / 2, viewboxBucket.ZMin + (viewboxBucket.ZMax - viewboxBucket.ZMin) / 2)
		Else
			Engine3D.SetViewCenter(extent.XMin + (extent.XMax - extent.XMin) / 2, extent.YMin + (extent.YMax - extent.YMin) / 2, extent.ZMin + (extent.ZMax - extent.ZMin) / 2)
		End If

	End Sub

End Class
End Namespace
