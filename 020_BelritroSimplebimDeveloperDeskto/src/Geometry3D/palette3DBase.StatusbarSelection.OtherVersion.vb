' Drives zone selection between the 3D view, a zone combobox and the status bar. populateCmbZone
' fills the combobox with one row per pick solver and enables or disables the zone panels.
' selectComboZone moves the combobox to a solver by its key. SelectBucket forwards to selectZone,
' which zooms to and highlights the hovered bucket's zone objects or clears the zone selection.
' showContextMenu shows information for the hovered bucket and keeps the menu inside the control.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.StatusbarSelection from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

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
            ' The bucket comes from the hovered bucket ID, not from index; index is used only to
            ' step to the next zone when nothing matches.
            bucketID = m_viewControl.HoveredBucketID

            If Not bucketCollection.TryGetBucket(bucketID, selBucket) Then
                Exit Sub
            End If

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

                    ' Keeps only the zone's actor keys that the bucket also holds; if none match,
                    ' nothing is highlighted.
                    For Each key As Integer In zoneObjects
                        If selBucket.Contains(key) Then
                            OriginalSelection.Add(key)
                        End If
                    Next
                End If

                If OriginalSelection.Count > 0 Then
                    Engine3D.Zoom(bucketID)
                    selBucket.AddToHighlight(OriginalSelection)
                    ' The undo edit is opened before setZoneSelected changes the zone.
                    UndoManager.BeginEdit("changed the current zone")
                    setZoneSelected(selZone, True, pListOfZones)
                    m_viewControl.Refresh()
                ElseIf isFromComboBox Then
                    ' Recursion through SelectBucket advances only while index is below
                    ' Zones.Count - 1; with three zones, a call at index 0 can go on to 1 and then
                    ' 2, where it stops.
                    If index < ModelPlayer.Model.Zones.Count - 1 Then
                        SelectBucket(index + 1, setCurrent)
                    End If
                End If
            Else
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

            ' The zone panels are enabled and the list rebuilt only when there are two or more
            ' pick solvers.
            _usb3DPalette.Panels("SlZones").Enabled = True
            _usb3DPalette.Panels("SetCurrentZone").Enabled = True

            pSelectionList = New Dictionary(Of String, ValueListItem)
            ' Data-source rows are cleared and re-added one per solver; the grid row with the same
            ' index then gets the solver as its Tag and the solver's description as its tooltip,
            ' which relies on the grid rows following the data-source rows in order.
            dsZones.Rows.Clear()

            For Each solver As IPickSolver In ModelView.PickSolvers
                key = solver.Key
                dataRow = CType(dsZones.Rows.Add(), UltraDataRow)
                dataRow("") = key

                Dim gridRow As UltraGridRow = cmbSelectLDP.Rows(dataRow.Index)
                gridRow.Tag = solver
                gridRow.ToolTipText = solver.Description
            Next

            populateCurrentObject()
            ' Rows(0) exists here because at least two solvers were added.
            cmbSelectLDP.SelectedRow = cmbSelectLDP.Rows(0)
            ignoreComboSelectionChange = False
        End Sub

        ''' <summary>
        ''' Selects the row of the given zone in the zone selection combobox.
        ''' </summary>
        Private Sub selectComboZone(ByVal selectionUid As String)
            Dim rows As RowEnumerator
            Dim row As UltraGridRow

            ' A null or empty uid, or one that trims to "0", selects the first row and clears the
            ' ignore flag.
            If String.IsNullOrEmpty(selectionUid) OrElse selectionUid.Trim() = "0" Then
                cmbSelectLDP.SelectedRow = cmbSelectLDP.Rows(0)
                ignoreComboSelectionChange = False
                Exit Sub
            End If

            rows = CType(cmbSelectLDP.Rows.GetEnumerator(), RowEnumerator)
            Do While rows.MoveNext()
                row = CType(rows.Current, UltraGridRow)

                ' Rows without a Tag are skipped; the first row whose solver key equals the uid is
                ' selected and the flag is set to True. If no row matches, the selection and the
                ' flag are left unchanged.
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

        ''' <summary>
        ''' Shows the context menu.
        ''' </summary>
        Protected Overridable Sub showContextMenu()
            Dim location As Drawing.Point = Nothing
            Dim bucketID As Integer

            bucketID = m_viewControl.HoveredBucketID
            showBucketInfo(bucketID)

            location = Me.PointToClient(Cursor.Position)

            ' The menu is centred on the cursor X only when the cursor lies at least 90 pixels
            ' from both edges; otherwise it is pinned to the nearer edge. Example: with a control
            ' width of 800 and a menu width of 180, X 400 gives 310, X 50 gives 0 and X 750 gives
            ' 620.
            If location.X - 90 >= 0 Then
                If location.X + 90 <= Me.Size.Width Then
                    location.X = location.X - CInt(_contextMenu.Size.Width / 2)
                Else
                    location.X = Me.Size.Width - _contextMenu.Size.Width
                End If
            Else
                location.X = 0
            End If

            ' Vertically, half the menu height is the margin: with a control height of 600 and a
            ' menu height of 100, Y 300 gives 250, Y 30 gives 0 and Y 580 gives 500.
            If location.Y - CInt(_contextMenu.Size.Height / 2) >= 0 Then
                If location.Y + CInt(_contextMenu.Size.Height / 2) <= Me.Size.Height Then
                    location.Y = location.Y - CInt(_contextMenu.Size.Height / 2)
                Else
                    location.Y = Me.Size.Height - _contextMenu.Size.Height
                End If
            Else
                location.Y = 0
            End If

            _contextMenu.Location = location
        End Sub

        Private Sub showBucketInfo(ByVal ID As Integer)
            Dim bucket As Bucket3D

            bucket = Nothing
            ' The return value is ignored; bucket stays Nothing when the ID is unknown, which
            ' leads to the hide branch.
            bucketCollection.TryGetBucket(ID, bucket)

            If bucket IsNot Nothing AndAlso bucket.HasObjects Then
                _contextMenu.Show()
                showBucketObjects(bucket)

                ' The caption names the zone or level number; a bucket that is neither is also
                ' brought to the front.
                If bucket.IsZone Then
                    _contextMenu.Text = String.Format("", My.Resources.ZoneLabel, bucket.ZoneNumber)
                ElseIf bucket.IsLevel Then
                    _contextMenu.Text = String.Format("", My.Resources.LevelLabel, bucket.LevelNumber)
                Else
                    _contextMenu.BringToFront()
                    _contextMenu.Text = "Showing " & My.Resources.LevelLabel
                End If
            Else
                _contextMenu.Hide()
                _contextMenu.Text = "Showing " & My.Resources.LevelLabel
            End If
        End Sub

End Class
End Namespace
