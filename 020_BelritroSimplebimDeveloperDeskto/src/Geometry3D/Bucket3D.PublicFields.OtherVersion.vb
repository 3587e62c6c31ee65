' Decides which model rows belong to this bucket and turns them into the keys of actors that are
' currently rendered. Both fill methods clear the same four key collections, reset the rewinder,
' centre point and drawn flag, and return early if the renderer reports no rendered actors.
' Matching actors are copied into RenderedActorKeyValueCollection, optionally get their properties
' applied, and are reported as link conflicts. One fill method matches rows against
' ThisClassification. The other compares each row's classification item id with
' ClassificationItemId, as IsInMyCulling does.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Runtime.ColorSchemeBase

' Members of Bucket3D.PublicFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

	''' <summary>
	''' A row belongs only when both identity values are set, the row yields an id, and the ids
	''' match after trimming, so " A12 " matches "A12".
	''' </summary>
	Public Function IsInMyCulling(row As RowView) As Boolean

		Dim ClassificationItemstr = String.Empty
		If QualifiedIdentity Is Nothing Then
			Return False
		End If
		If ClassificationItemId Is Nothing Then
			Return False
		End If
		If Not TryGetClassificationItemId(row, ClassificationItemstr) Then
			Return False
		End If
		If Not Trim(ClassificationItemstr) = Trim(ClassificationItemId) Then
			Return False
		End If
		Return True

	End Function

	''' <summary>
	''' Like other buckets, but includes all actors in the mother datamodel as well 
	''' </summary>
	''' <param name="isSpecialNumberOneBucket"></param>
	''' <param name="updateViewport"></param>
	''' <param name="filteredInMotherRows"></param>
	Public Sub FillBucketsBasedOnClassifications(ByVal updateViewport As Boolean, isSpecialNumberOneBucket As Boolean,
		filteredInMotherRows As RowViewCollection)

		Dim sgiSourceActorBases As New RowViewCollection

		PartialCollectionPerPropertyValue.Clear()
		RenderedActorKeyValueCollection.Clear()
		LinkConflictKeyValueCollection.Clear()
		MotherActorKeyValueCollection.Clear()

		' Both fill methods reset the same state, so after an early return IsDrawn is False and
		' the key collections are empty.
		PerformanceRewinder = New Rewinder(10)
		CenterPoint = New Vector3

		IsDrawn = False

		Dim renderedActors As HashSet(Of ActorBase) = Renderer.getRenderedActors()
		If renderedActors Is Nothing Then
			Return
		End If

		Dim ReferenceActor3DCollection As Actor3DCollection = CType(GetReferenceDataModel(), I3DComponent).Actor3DCollection
		Dim ReferenceActor2DCollection As Actor2DCollection = CType(GetReferenceDataModel(), I3DComponent).Actor2DCollection
		Dim LinkConflicts As New HashSet(Of ActorBase)

		If ThisClassification IsNot Nothing Then

			' Step 1: Find the rows that belong to the classification

			For Each row In filteredInMotherRows
				' The special first bucket calls the overload without the extra True argument; the
				' other buckets pass True.
				If isSpecialNumberOneBucket Then
					If Not IsInMyClassification(GetTargetRowFromRowView(row), ThisClassification,
												row) Then
						Continue For
					End If
				Else
					If Not IsInMyClassification(GetTargetRowFromRowView(row), ThisClassification, True,
												row) Then
						Continue For
					End If
				End If
				sgiSourceActorBases.Add(row)
			Next

			' Step 2 Find all rendered actors of the rows

			For Each row In sgiSourceActorBases
				' Direct rows use 3D reference geometry and choice-2D rows use 2D; rows that are
				' neither contribute no actors.
				If row.IsDirectRow Then
					For Each actorKey In CType(row.ModelRow, RowReferenceGeometry3D).ActorKeys
						Dim tmpActor As Actor3D = Nothing
						If Not ReferenceActor3DCollection.TryGetActor(actorKey, tmpActor) Then Continue For
						' Only 3D actors are checked for validity; the 2D loop below has no such
						' check.
						If Not tmpActor.IsValid Then Continue For
						If Not renderedActors.Contains(tmpActor) Then Continue For
						PartialCollectionPerPropertyValue.Add(actorKey)
						LinkConflicts.Add(tmpActor)
					Next actorKey
				ElseIf row.IsChoice2DRow Then

					For Each actorKey2D In CType(row.ModelRow, RowReferenceGeometry2D).ActorKeys

						Dim tmpActor2D As Actor2D = Nothing
						If Not ReferenceActor2DCollection.TryGetActor(actorKey2D, tmpActor2D) Then Continue For
						If Not renderedActors.Contains(tmpActor2D) Then Continue For
						PartialCollectionPerPropertyValue.Add(actorKey2D)
						LinkConflicts.Add(tmpActor2D)
					Next actorKey2D
				End If
			Next

			' Step 3 Rendered actors

			For Each actorKey In PartialCollectionPerPropertyValue
				RenderedActorKeyValueCollection.Add(actorKey)
			Next

			' Step 4 update the viewport

			If updateViewport Then
				For Each actorKey In PartialCollectionPerPropertyValue
					ApplyProperties(actorKey)
				Next
			End If

			' Step 5 sourceref link conflicts

			If LinkConflicts.Count > 0 Then
				' LinkConflicts holds the same actors whose keys were collected, so it is reported
				' only when at least one rendered actor matched.
				ReportLinkConflicts(LinkConflicts)
			End If

		End If

		' This runs even when ThisClassification is Nothing, and then the cleared, empty
		' collection is passed.
		If updateViewport Then
			Renderer.UnloadViewportActors(RenderedActorKeyValueCollection)
		End If

	End Sub

	Public Sub FillBucketsBasedOnProperty(updateViewport As Boolean)

		Dim filteredInRows As New RowViewCollection
		Dim rowsProcessed As New RowViewCollection
		Dim ClassificationItemstr = String.Empty

		PartialCollectionPerPropertyValue.Clear()
		RenderedActorKeyValueCollection.Clear()
		LinkConflictKeyValueCollection.Clear()
		MotherActorKeyValueCollection.Clear()

		PerformanceRewinder = New Rewinder(10)
		CenterPoint = New Vector3

		IsDrawn = False

		Dim renderedActors As HashSet(Of ActorBase) = Renderer.getRenderedActors()
		If renderedActors Is Nothing Then
			Return
		End If

		If QualifiedIdentity IsNot Nothing Then

			' Step 1. Find all rows of the classification item

			filteredInRows = GetFilteredInRows()

			For Each row In filteredInRows
				If Not TryGetClassificationItemId(row, ClassificationItemstr) Then
					Continue For
				End If
				If Not Trim(ClassificationItemstr) = Trim(ClassificationItemId) Then
					Continue For
				End If

				rowsProcessed.Add(row)
			Next

			' Step 2 Collect the rendered actors

			Dim PartialCollectionPerPropertyValueTmp As ActorKeyValueCollection = Nothing
			' Unlike the classification path, the rows are turned into keys in one call, and each
			' key is then tried among the 3D actors and then the 2D actors, with no validity
			' check.
			PartialCollectionPerPropertyValueTmp = GetActorKeyValueCollection(rowsProcessed)
			Dim ReferenceActor3DCollection As Actor3DCollection = CType(GetReferenceDataModel(), I3DComponent).Actor3DCollection
			Dim ReferenceActor2DCollection As Actor2DCollection = CType(GetReferenceDataModel(), I3DComponent).Actor2DCollection
			Dim LinkConflicts As New HashSet(Of ActorBase)

			For Each actorKey In PartialCollectionPerPropertyValueTmp
				Dim tmpActor3D As Actor3D = Nothing
				Dim tmpActor2D As Actor2D = Nothing
				' A key found among the 3D actors but not rendered is not tried among the 2D
				' actors.
				If ReferenceActor3DCollection.TryGetActor(actorKey, tmpActor3D) Then
					If renderedActors.Contains(tmpActor3D) Then
						PartialCollectionPerPropertyValue.Add(actorKey)
						LinkConflicts.Add(tmpActor3D)
					End If
				ElseIf ReferenceActor2DCollection.TryGetActor(actorKey, tmpActor2D) Then
					If renderedActors.Contains(tmpActor2D) Then
						PartialCollectionPerPropertyValue.Add(actorKey)
						LinkConflicts.Add(tmpActor2D)
					End If
				End If
			Next actorKey

			For Each actorKeyVal In PartialCollectionPerPropertyValue
				RenderedActorKeyValueCollection.Add(actorKeyVal)
			Next

			If updateViewport Then
				For Each actorVal In PartialCollectionPerPropertyValue
					ApplyProperties(actorVal)
				Next
			End If

			If LinkConflicts.Count > 0 Then
				ReportLinkConflicts(LinkConflicts)
			End If

		End If

		' As in the classification path, the renderer receives the collection even when
		' QualifiedIdentity is Nothing and the collection is empty.
		If updateViewport Then
			Renderer.UnloadViewportActors(RenderedActorKeyValueCollection)
		End If

	End Sub

End Class
End Namespace
