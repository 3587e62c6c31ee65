Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.22 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        ''' Selects the zone in 3D view and in the zone selection combobox.
        ''' </summary>
        ''' <param name="isFromComboBox">True if the zone was selected using the zone selection combobox.</param>
        ''' <param name="index">Index of the selected zone in bucket collection.</param>
        ''' <param name="setCurrent">True to set the selection as current selection.</param>
        Private Sub selectZone(ByVal isFromComboBox As Boolean, ByVal index As Integer, setCurrent As Boolean)
            Dim OriginalSelection As New ActorKeyValueCollection
            Dim selFilter As IPickSolver
            Dim zoneObjects As ActorKeyValueCollection
            Dim bucketID As Integer
            Dim selBucket As Bucket3D

            selBucket = Nothing
            ' The bucket comes from the hovered ID; index is only used to step on to the next zone
            ' below.
            bucketID = m_viewControl.HoveredBucketID

            ' With no bucket under the cursor, nothing changes, including the current-zone state.
            If Not bucketCollection.TryGetBucket(bucketID, selBucket) Then
                Exit Sub
            End If

            ' The current zone is set or reset only on the combo path, and before any
            ' highlighting.
            If isFromComboBox Then
                If setCurrent Then
                    setCurrentZone()
                Else
                    resetCurrentZone()
                End If
            End If

            If selBucket.IsZone Then
                selFilter = getCbActiveDocumentIndex()
                selZone = CType(ModelView.FindObject(selBucketID.ToString(), selFilter), DataModelView.RowView)

                If selZone IsNot Nothing Then
                    ' Zone selected
                    pListOfZones = CType(ModelView.GetChildrenObjects(selZone, selFilter), DataModelView.RowViewCollection)
                    zoneObjects = CType(ModelView.GetActorKeys(pListOfZones), ActorKeyValueCollection)

                    ' Only actor keys that also lie in the hovered bucket are kept for
                    ' highlighting.
                    For Each key As Integer In zoneObjects
                        If selBucket.Contains(key) Then
                            OriginalSelection.Add(key)
                        End If
                    Next
                End If

                ' Zoom, highlight and the undo edit all happen before the zone is marked selected
                ' and the view is refreshed.
                If OriginalSelection.Count > 0 Then
                    Engine3D.Zoom(bucketID)
                    selBucket.AddToHighlight(OriginalSelection)
                    UndoManager.BeginEdit("changed the current zone")
                    setZoneSelected(selZone, True, pListOfZones)
                    m_viewControl.Refresh()
                ElseIf isFromComboBox Then
                    ' When no objects match, the next index is tried, stopping at Zones.Count - 1.
                    ' With 3 zones, index 0 leads to calls with 1 and then 2.
                    If index < ModelPlayer.Model.Zones.Count - 1 Then
                        SelectBucket(index + 1, setCurrent)
                    End If
                End If
            Else
                ' A hovered bucket that is not a zone clears the zone selection.
                selZone = Nothing
                clearZoneSelection(True)
            End If
        End Sub

        ''' <summary>
        ''' Populates the zones in combobox.
        ''' </summary>
        Private Sub populateCmbZone()
            Dim key As String
            Dim dataRow As UltraDataRow

            If Player Is Nothing OrElse Player.Model Is Nothing Then
                Exit Sub
            End If

            'check for single zone in building
            If ModelView.PickSolvers.Count = 1 Then
                _usb3DPalette.Panels("SlZones").Enabled = False
                _usb3DPalette.Panels("SetCurrentZone").Enabled = False
                cmbSelectLDP.SelectedRow = Nothing
                Exit Sub
            End If

            'check for the case that there is no zone
            If ModelView.PickSolvers Is Nothing OrElse ModelView.PickSolvers.Count = 0 Then
                _usb3DPalette.Panels("SlZones").Enabled = False
                _usb3DPalette.Panels("SetCurrentZone").Enabled = False
                Exit Sub
            End If

            _usb3DPalette.Panels("SlZones").Enabled = True
            _usb3DPalette.Panels("SetCurrentZone").Enabled = True

            ' The dictionary and rows are rebuilt from scratch on every call.
            pSelectionList = New Dictionary(Of String, ValueListItem)
            dsZones.Rows.Clear()

            For Each solver As IPickSolver In ModelView.PickSolvers
                key = solver.Key
                dataRow = CType(dsZones.Rows.Add(), UltraDataRow)
                dataRow("") = key

                ' This assumes the combo rows mirror dsZones in the same order.
                Dim gridRow As UltraGridRow = cmbSelectLDP.Rows(dataRow.Index)
                ' The Tag holds the solver, and selectComboZone matches rows by its Key.
                gridRow.Tag = solver
                gridRow.ToolTipText = solver.Description
            Next

            populateCurrentObject()
            cmbSelectLDP.SelectedRow = cmbSelectLDP.Rows(0)
            ignoreComboSelectionChange = False
        End Sub

        ''' <summary>
        ''' Selects the row of the given zone in the zone selection combobox.
        ''' </summary>
        Private Sub selectComboZone(ByVal selectionUid As String)
            Dim rows As RowEnumerator
            Dim row As UltraGridRow

            ' An empty uid or "0" falls back to the first row.
            If String.IsNullOrEmpty(selectionUid) OrElse selectionUid.Trim() = "0" Then
                cmbSelectLDP.SelectedRow = cmbSelectLDP.Rows(0)
                ignoreComboSelectionChange = False
                Exit Sub
            End If

            rows = CType(cmbSelectLDP.Rows.GetEnumerator(), RowEnumerator)
            Do While rows.MoveNext()
                row = CType(rows.Current, UltraGridRow)

                ' Rows without a Tag are skipped. If nothing matches, the selection and the flag
                ' stay unchanged.
                If row.Tag IsNot Nothing AndAlso CType(row.Tag, IPickSolver).Key = selectionUid Then
                    cmbSelectLDP.SelectedRow = row
                    ignoreComboSelectionChange = True
                    Exit Sub
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Selects bucket by index.
        ''' </summary>          
        ''' <param name="index">Index of the bucket in the collection.</param>
        ''' <param name="setCurrent">True to set the selection as current selection.</param>
        Friend Sub SelectBucket(index As Integer, setCurrent As Boolean)
            selectZone(True, index, setCurrent)
        End Sub

End Class
End Namespace
