' Turns picks in the 3D view into highlights and selections, and decides the effect of drags over
' the palette. Engine3D_Highlight resolves a pick ID into a row, a row set and actor keys. It then
' highlights or selects those keys that the bucket for Engine3D.ID contains. pickSelect applies a
' list of picked IDs to that bucket's selection according to the modifier keys.
' palette3DBase_DragOver sets the drag effect for DragDropWrapper payloads. Between calls,
' Engine3D_Highlight keeps its state in currentHiliteRow, currentColection, lastHilitedActorKVC
' and IDPick.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop.Dialog
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Run

' Members of palette3DBase.HighlightFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

	''' <summary>
	''' A negative pickID means nothing is pointed at, and every highlight is cleared; zero and
	''' above resolve a row.
	''' </summary>
	Private Sub Engine3D_Highlight(ByVal pickID As Integer)
		Dim solver As IPickSolver
		Dim actKeys, selKVC As ActorKeyValueCollection
		Dim bucket As Bucket3D
		Dim Iid As Integer
		Dim hilited As Boolean
		Dim selSolver As PickSolver

		selKVC = New ActorKeyValueCollection()
		bucket = Nothing
		hilited = False
		Iid = Engine3D.ID
		If Not pickBucketManager.TryGetBucket(Iid, bucket) Then Exit Sub

		If pickID >= 0 Then
			solver = GetPickSolver()
			currentHiliteRow = CType(PickRowProvider.GetRowByPick(pickID, solver), DataModelView.RowView)
			currentColection = Nothing
			actKeys = Nothing

			If currentHiliteRow IsNot Nothing Then
				' For a PickSolver, keys are gathered only when the row is within the solver's
				' Scope; other solvers skip that test. With SingleRow the row's own 3D or 2D
				' geometry actor keys are used; otherwise the keys of the whole row set are used.
				If TypeOf solver Is PickSolver Then
					selSolver = CType(solver, PickSolver)
					If PickRowProvider.IsRowInScope(currentHiliteRow, selSolver.Scope) Then
						If currentHiliteRow IsNot Nothing Then
							If selSolver.SingleRow Then
								If currentHiliteRow.Is3D Then
									actKeys = New ActorKeyValueCollection(CType(currentHiliteRow.ModelRow.Geometry3DReference, DataModel.RowReferenceGeometry3D).ActorKeys)
								Else
									actKeys = New ActorKeyValueCollection(CType(currentHiliteRow.ModelRow.Geometry2DReference, DataModel.RowReferenceGeometry2D).ActorKeys)
								End If
							Else
								currentColection = CType(PickRowProvider.GetRowSet(currentHiliteRow, solver), DataModelView.RowViewCollection)
								actKeys = CType(PickRowProvider.GetActorKeys(currentColection), ActorKeyValueCollection)
							End If
						End If
					End If
				Else
					currentColection = CType(PickRowProvider.GetRowSet(currentHiliteRow, solver), DataModelView.RowViewCollection)
					If solver.SingleRow Then
						If currentHiliteRow.Is3D Then
							actKeys = New ActorKeyValueCollection(CType(currentHiliteRow.ModelRow.Geometry3DReference, DataModel.RowReferenceGeometry3D).ActorKeys)
						Else
							actKeys = New ActorKeyValueCollection(CType(currentHiliteRow.ModelRow.Geometry2DReference, DataModel.RowReferenceGeometry2D).ActorKeys)
						End If
					Else
						actKeys = CType(PickRowProvider.GetActorKeys(currentColection), ActorKeyValueCollection)
					End If
				End If
			End If

			If actKeys IsNot Nothing Then
				If actKeys.Count > 0 Then
					For Each cactor As Integer In actKeys
						If bucket.IsHighlighted(cactor) Then
							' The method returns without redrawing or updating IDPick when any key
							' is already highlighted and the key count equals the previous one.
							' For example, keys {4,9} with 4 highlighted and a previous count of 2
							' return here.
							If actKeys.Count = lastHilitedActorKVC Then Exit Sub
						End If
					Next
					lastHilitedActorKVC = actKeys.Count

					' Keys that the bucket does not contain are dropped; if none remain, nothing
					' is highlighted on this path.
					For Each actor As Integer In actKeys
						If bucket.Contains(actor) Then
							selKVC.Add(actor)
						End If
					Next

					If selKVC.Count > 0 Then
						Label1.Text = ""
						' In pick-select mode the keys are added to the selection instead of the
						' highlight.
						If IsPickSelectMode() Then
							bucket.AddToSelection(selKVC, False)
						Else
							bucket.AddToHighlight(selKVC)
						End If
						hilited = True
						SetRowHighlight(currentHiliteRow, True, currentColection)
						Engine3D.UpdateBucket(Iid)
					End If
				End If
			End If

			' When no row-level highlight was made, the row is looked up by actor instead and only
			' the picked ID is semi-highlighted.
			If currentHiliteRow Is Nothing OrElse Not hilited Then
				currentColection = Nothing
				Label1.Text = ""
				currentHiliteRow = CType(PickRowProvider.GetRowByActor(pickID), DataModelView.RowView)
				If currentHiliteRow IsNot Nothing Then
					If IsPickSelectMode() Then
						bucket.AddToSelection(selKVC, False)
					Else
						bucket.AddToSemiHighlight(pickID)
					End If
					SetRowHighlight(currentHiliteRow, False, Nothing)
					Engine3D.UpdateBucket(Iid)
				End If
			End If

			IDPick = pickID
		Else
			currentHiliteRow = Nothing
			SetPickInfoVisible(False)
			Engine3D.ResetHighlight(Iid)
			bucket.ClearHighlight()
			Engine3D.UpdateBucket(Iid)
		End If
	End Sub

	Private Sub pickSelect(ByVal bois As Integer())
		Dim bucket As Bucket3D
		Dim bucketID As Integer
		Dim selKVC, cardinalBoisKVC As ActorKeyValueCollection

		bucket = Nothing
		selKVC = New ActorKeyValueCollection()
		' The key collection is built from bois before the Nothing check below.
		cardinalBoisKVC = New ActorKeyValueCollection(bois)
		bucketID = Engine3D.ID
		If Not pickBucketManager.TryGetBucket(bucketID, bucket) Then Exit Sub

		' When bois is Nothing, the highlight is cleared and a change is notified, but the
		' selection is not touched.
		If bois Is Nothing Then
			SetPickInfoVisible(True)
			bucket.ClearHighlight()
			NotifySelectionChanged()
			Engine3D.UpdateBucket(bucketID)
			Exit Sub
		End If

		For Each fPick As Integer In cardinalBoisKVC
			If bucket.Contains(fPick) Then
				selKVC.Add(fPick)
			End If
		Next

		If selKVC.Count > 0 Then
			Label1.Appearance.BackColor = Color.FromArgb(255, 255, 192)
			' Control adds to the selection, Shift removes from it, and any other key state
			' replaces it.
			If ModifierKeys = Keys.Control Or ModifierKeys = Keys.ControlKey Then
				bucket.AddToSelection(selKVC, True)
			ElseIf ModifierKeys = Keys.Shift Or ModifierKeys = Keys.ShiftKey Then
				bucket.RemoveFromSelection(selKVC, True)
			Else
				bucket.setSelection(selKVC)
			End If
			NotifySelectionChanged()
			Engine3D.UpdateBucket(bucketID)
		End If

	End Sub

	Private Sub palette3DBase_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

		' GetData gives Nothing when the payload is not a DragDropWrapper, and that case gets no
		' drop effect.
		Dim ea As DragDropWrapper = e.Data.GetData(GetType(DragDropWrapper))
		Dim dragGuid As Guid

		If ea Is Nothing Then
			e.Effect = System.Windows.Forms.DragDropEffects.None
			Exit Sub
		End If

		' While buckets exist and the landing zone is enabled, the effect is always None. The
		' landing zone is shown only for GEOM_ACTOR payloads with actors or rows, or for import or
		' link data.
		If pickBucketManager.HasBuckets Then
			If _showLandingZone Then
				dragGuid = ea.SourceID

				If dragGuid.Equals(IDactor) Then
					e.Effect = System.Windows.Forms.DragDropEffects.None
					Exit Sub
				End If

				If ea.Format = "GEOM_ACTOR" Then
					If ea.ContainsActors OrElse ea.ContainsRows Then
						e.Effect = System.Windows.Forms.DragDropEffects.None
						If _showLandingZone Then
							ShowLandingZone()
						End If
					End If
					Exit Sub
				End If

				If ea.GetImportOrLinkData Then
					e.Effect = System.Windows.Forms.DragDropEffects.None
					If _showLandingZone Then
						ShowLandingZone()
					End If
				End If
				Exit Sub
			End If
		End If

		' Otherwise Link is allowed for GEOM_ACTOR payloads holding actors or rows and for import
		' or link data, and None is set for anything else.
		If ea.Format = "GEOM_ACTOR" Then
			If ea.ContainsActors Then
				e.Effect = System.Windows.Forms.DragDropEffects.Link
			ElseIf ea.ContainsRows Then
				e.Effect = System.Windows.Forms.DragDropEffects.Link
			Else
				e.Effect = System.Windows.Forms.DragDropEffects.None
			End If
		ElseIf ea.GetImportOrLinkData Then
			e.Effect = System.Windows.Forms.DragDropEffects.Link
		Else
			e.Effect = System.Windows.Forms.DragDropEffects.None
		End If

	End Sub

End Class
End Namespace
