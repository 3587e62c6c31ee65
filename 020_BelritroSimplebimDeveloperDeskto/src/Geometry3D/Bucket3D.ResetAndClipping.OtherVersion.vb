Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataTypes
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Runtime

' Members of Bucket3D.ResetAndClipping from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

        ''' <summary>
        ''' Retrieves the grid rows (mother rows) for any selected or highlighted objects
        ''' </summary>
        ''' <param name="motherRows">Collection of mother rows that include any selected or highlighted objects. This reference variable is always set (if it was passed), even if the return was false. Empty if there are no selected or highlighted mother rows</param>
        ''' <returns>True if data grid rows are found for any selected or highlighted objects. False otherwise</returns>
        Public Function TryGetMotherRowsForSelectedAndHighlighted(ByRef motherRows As RowViewCollection) As Boolean

            ' Highlighted objects are used only when nothing is selected, so a selection always
            ' takes precedence.
            If HasSelectedObjects() Then

                Dim selectedRows = CollectionsUtils.FilterCollection(Me.m_Selected, Me.m_Located)
                motherRows = selectedRows

            Else 'in the case where nothing is selected, let's grab the data for the highlighted objects

                motherRows = CollectionsUtils.FilterCollection(Me.m_Highlighted, Me.m_Located)

            End If

            ' motherRows is assigned before this check, so the caller gets the collection even
            ' when the result is False; a Nothing result and an empty one both count as no data.
            If motherRows Is Nothing Then

                'No data in the located collections, so nothing exists for the selected or highlighted objects
                Return False

            ElseIf motherRows.Count > 0 Then

                'There is data for the selected or highlighted objects
                Return True

            Else

                'empty collection, so nothing exists for the selected or highlighted objects
                Return False

            End If


        End Function

        Private Function TryGetMotherRowsInternal(pickSolver As IPickSolver, includeHighlighted As Boolean, ByRef motherRows As RowViewCollection) As Boolean

            Dim selectedRows As RowViewCollection
            Dim motherRowSelection As RowView

            Dim filteredSelected As New RowViewCollection

            For Each motherRowKey As Integer In Me.m_Selected
                motherRowSelection = Me.Field(motherRowKey)
                ' Keys that have no grid row are skipped instead of being passed to the pick
                ' solver.
                If motherRowSelection IsNot Nothing Then
                    filteredSelected.Add(motherRowSelection)
                End If
            Next

            ' With highlighting included, selected rows come first and highlighted rows follow in
            ' the same collection passed to the pick solver.
            If includeHighlighted Then

                For Each key As Integer In Me.m_Highlighted
                    motherRowSelection = Me.Field(key)
                    If motherRowSelection IsNot Nothing Then
                        filteredSelected.Add(motherRowSelection)
                    End If
                Next

            End If

            selectedRows = pickSolver.Resolve(filteredSelected)

            ' When nothing resolves, motherRows is left unassigned and keeps whatever the caller
            ' passed in, unlike the overload without a pick solver.
            If selectedRows.Count > 0 Then
                motherRows = selectedRows
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Removes all entries from the actor properties dictionary
        ''' </summary>
        Public Sub ClearActorProperties()
            Me.m_ActorProperties.Clear()
        End Sub

        ''' <summary>
        ''' If there is an entry with the same key it updates it with the new entry.
        ''' </summary>
        Public Sub UpdatePropertiesForActor(actorkey As Integer, properties As ActorMaterials)
            If Me.m_ActorProperties.ContainsKey(actorkey) Then
                Me.m_ActorProperties(actorkey) = properties
            Else
                Me.m_ActorProperties.Add(actorkey, properties)
            End If
        End Sub

        Public Sub RemoveClippingPlane(clippingPlaneID As String)

            If m_ClippingPlanes IsNot Nothing AndAlso m_ClippingPlanes.ContainsKey(clippingPlaneID) Then
                m_ClippingPlanes.Remove(clippingPlaneID)
                Me.m_Component.RemoveClippingPlane(Me._viewport, clippingPlaneID)
            End If


        End Sub

        Public Function TryGetMotherRowsForSelectedAndHighlighted(ByRef motherRows As RowViewCollection, pickSolver As IPickSolver) As Boolean

            Return Me.TryGetMotherRowsInternal(pickSolver, True, motherRows)

        End Function

        Public Function TryGetMotherRowsForSelected(ByRef motherRows As RowViewCollection, pickSolver As IPickSolver) As Boolean

            Return Me.TryGetMotherRowsInternal(pickSolver, False, motherRows)

        End Function

        ''' <summary>
        ''' THIS METHOD IS ONLY USED BY THE DEBUGGER TO PINPOINT PROBLEMS. IT SHOULD NOT BE USED AT ANY OTHER CASE.
        ''' </summary>
        ''' <returns>Returns the value of the first cell of the header column for the grid row associated with the current bucket. If there is no data, returns String.Empty.</returns>
        Public Function GetLabelPropertyValueString() As String
            Dim motherRow As RowView
            Dim rows As RowViewCollection

            Dim sMotherRowHeader As String
            sMotherRowHeader = String.Empty

            motherRow = New RowViewBucket(String.Empty)

            rows = Me.Field(Me.m_Located)

            ' With no located rows the result is the dictionary string 4000 or "Property", not
            ' String.Empty.
            If rows.Count > 0 Then

                CollectionsUtils.Convert(motherRow, rows)
                sMotherRowHeader = sMotherRowHeader & motherRow.GetValueString(Me.m_bucketIdentifier)

                'now we have the mother row coming from the first located one

            Else
                'Header column is empty in the grid
                Return GlobalStringManager.GetStringFromDictionaryOrDefault(4000, "Property")
            End If

            ' The separator is appended only to a non-empty header; a header value "Wall" becomes
            ' "Wall - " with the default separator.
            If Not String.IsNullOrEmpty(sMotherRowHeader) Then

                sMotherRowHeader = sMotherRowHeader & GlobalStringManager.GetStringFromDictionaryOrDefault(4002, " - ")

            End If

            Return sMotherRowHeader

        End Function

End Class
End Namespace
