' Keeps bucket viewports in step with classification changes in the model view. Each event handler
' forwards only when bucketing is enabled. The reduce and finalize routines turn row views into
' actor keys, find the bucket for the classification and then its viewport, and make that viewport
' active. Then they add the keys (reduced) or remove them (finalized), update the bucket label and
' refresh that viewport. The active viewport must be set before the bucket changes. Two helpers
' build classifications and buckets from the manager's current parent classification.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Infragistics.Win.FormattedLinkLabel

' Members of Palette3DBase.LabelFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' Shows the buckets, then the row views carried by the event, then refreshes the whole engine
    ''' once.
    ''' </summary>
    Private Sub RowView3DAppearanceOverride(sender As ModelView, e As Developer.Core.DataCube.DataModelView.RowViewAppearance3DOverrideEventArgs)

        If Me.isBucketingEnabled() Then
            Me._bucketManager.showBuckets(Me.Engine3D, True)
            Me.showRowViews(e.RowViews)
            Me.Engine3D.refresh()
        End If

    End Sub

    Private Sub RowViewClassificationReduced(sender As ModelView, e As Developer.Core.DataCube.DataModelView.RowViewClassificationEventArgs)

        If Me.isBucketingEnabled() Then
            onClassificationReduced(e)
        End If

    End Sub

    Private Sub RowViewClassificationFinalized(sender As ModelView, e As Developer.Core.DataCube.DataModelView.RowViewClassificationEventArgs)

        If Me.isBucketingEnabled() Then
            onClassificationFinalized(e)
        End If

    End Sub

    ''' <summary>
    ''' Function to do the bucketing in windows
    ''' </summary>
    Private Sub onMultipleClassificationsChanged(reduced As Boolean, classifications As Dictionary(Of Developer.Core.DataCube.Identification.ClassificationBase, Developer.Core.DataCube.DataModelView.RowViewCollection))

        ' lvp is reused for each pair and holds a meaningful viewport index only after
        ' TryGetViewport succeeds.
        Dim lvp As Integer

        For Each pair In classifications

            Dim bucket As Bucket3D = Nothing
            If (Me._bucketManager.TryGetBucketForClassification(pair.Key, bucket)) Then

                If (Me._bucketManager.TryGetViewport(bucket.BucketNumber, lvp)) Then

                    Dim actorKeys As New ActorKeyValueCollection

                    ' With _bucketAsset set, keys come from each row's own geometry: its 3D keys
                    ' if it has any, otherwise its 2D keys. For example, a row with 3D keys A and
                    ' B plus a row with only 2D key C gives A, B, C. Without _bucketAsset, the
                    ' model view resolves the keys.
                    If (Me._bucketAsset) Then
                        ' Collect the actor keys of the rows directly.
                        For Each item In pair.Value
                            If (item.HasReferenceGeometry3D) Then
                                For Each actorKey In item.ModelRow.ReferenceGeometry3D.ActorKeys
                                    actorKeys.Add(actorKey)
                                Next
                            ElseIf (item.HasReferenceGeometry2D) Then
                                For Each actorKey In item.ModelRow.ReferenceGeometry2D.ActorKeys
                                    actorKeys.Add(actorKey)
                                Next
                            End If
                        Next
                    Else
                        actorKeys = Me._modelView.GetActorsReferencedByRows(pair.Value)
                    End If

                    ' Set active viewport
                    Me._engine3D.setActiveViewPort(lvp)

                    ' A reduced classification adds keys to its bucket, with the same True flag
                    ' used by onClassificationReduced. Any other change removes them.
                    If (reduced) Then

                        ' Add actors to bucket.
                        bucket.AddToBucket(actorKeys, True)
                    Else
                        ' Remove actors from bucket.
                        bucket.RemoveFromBucket(actorKeys)
                    End If

                    'set up label
                    If Me._showLabels Then
                        ' _labels is indexed by viewport number, not by bucket number.
                        Me._labels(lvp).Text = bucket.GetLabelPropertyValueString()
                    End If

                End If

            End If

        Next

        ' set up titles.
        If Me._showTitles Then
            ' Titles are reconfigured once after all pairs. Unlike the single-classification
            ' routines, no viewport is refreshed here.
            Me.ConfigureBucketViewPorts()
        End If

    End Sub

    Private Sub onClassificationReduced(e As Developer.Core.DataCube.DataModelView.RowViewClassificationEventArgs)

        Dim _bucket As Bucket3D = Nothing
        ' Keys are collected before the bucket lookup, so the work is discarded when the
        ' classification has no bucket or viewport.
        Dim actorKeys As New ActorKeyValueCollection
        Dim lvp As Integer

        ' Manage the bucket asset here as well
        If (Me._bucketAsset) Then

            ' Collect the actor keys of the rows directly.
            For Each item In e.RowViews
                If (item.HasReferenceGeometry3D) Then
                    For Each actorKey In item.ModelRow.ReferenceGeometry3D.ActorKeys
                        actorKeys.Add(actorKey)
                    Next
                ElseIf (item.HasReferenceGeometry2D) Then
                    For Each actorKey In item.ModelRow.ReferenceGeometry2D.ActorKeys
                        actorKeys.Add(actorKey)
                    Next
                End If
            Next
        Else
            actorKeys = Me._modelView.GetActorsReferencedByRows(e.RowViews)
        End If

        If (Me._bucketManager.TryGetBucketForClassification(e.Classification, _bucket)) Then

            If (Me._bucketManager.TryGetViewport(_bucket.BucketNumber, lvp)) Then

                Me._engine3D.setActiveViewPort(lvp)
                _bucket.AddToBucket(actorKeys, True)

                'set up label
                If Me._showLabels Then
                    Me._labels(lvp).Text = _bucket.GetLabelPropertyValueString()
                End If

                ' Only the affected viewport is redrawn, not the whole engine.
                Me._engine3D.refreshViewport(lvp)

            End If

        End If

        ' set up titles.
        If Me._showTitles Then
            Me.ConfigureBucketViewPorts()
        End If

    End Sub

    Private Sub onClassificationFinalized(e As Developer.Core.DataCube.DataModelView.RowViewClassificationEventArgs)

        Dim _bucket As Bucket3D = Nothing
        Dim actorKeys As New ActorKeyValueCollection
        Dim lvp As Integer

        ' Manage the bucket asset here as well
        If (Me._bucketAsset) Then

            ' Collect the actor keys of the rows directly.
            For Each item In e.RowViews
                If (item.HasReferenceGeometry3D) Then
                    For Each actorKey In item.ModelRow.ReferenceGeometry3D.ActorKeys
                        actorKeys.Add(actorKey)
                    Next
                ElseIf (item.HasReferenceGeometry2D) Then
                    For Each actorKey In item.ModelRow.ReferenceGeometry2D.ActorKeys
                        actorKeys.Add(actorKey)
                    Next
                End If
            Next

        Else
            actorKeys = Me._modelView.GetActorsReferencedByRows(e.RowViews)
        End If

        If (Me._bucketManager.TryGetBucketForClassification(e.Classification, _bucket)) Then

            If (Me._bucketManager.TryGetViewport(_bucket.BucketNumber, lvp)) Then

                Me._engine3D.setActiveViewPort(lvp)
                ' This mirrors onClassificationReduced line for line, except that the keys are
                ' removed from the bucket.
                _bucket.RemoveFromBucket(actorKeys)

                'set up label
                If Me._showLabels Then
                    Me._labels(lvp).Text = _bucket.GetLabelPropertyValueString()
                End If

                Me._engine3D.refreshViewport(lvp)

            End If

        End If

        ' set up titles.
        If Me._showTitles Then
            Me.ConfigureBucketViewPorts()
        End If

    End Sub

    ''' <summary>
    ''' Creates a new classification under the current parent classification, if there is one.
    ''' </summary>
    Private Function getParentClassification(value As String, ByRef classificationId As Developer.Core.DataCube.Identification.ClassificationBase) As Boolean

        Dim result As Boolean
        Dim _id As Guid
        Dim _classification As Developer.Core.DataCube.Identification.ClassificationBase = Nothing

        ' Without a parent classification, the function returns False and classificationId stays
        ' as passed in. Otherwise the definition is created under the parent. Its first argument
        ' is a fresh Guid string, so repeated calls with the same value still pass different first
        ' arguments.
        If _bucketManager.TryGetParentClassification(_classification) Then

            _id = Guid.NewGuid
            classificationId = CType(Me.configuration.Model.Classifications.getClassificationDefinition(_id.ToString, value, String.Empty, _classification), Developer.Core.DataCube.Identification.ClassificationBase)

            result = True

        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Adds a bucket to the palette for each child of the current parent classification.
    ''' </summary>
	Private Sub configureBucketParents()

        Dim parent As Developer.Core.DataCube.Identification.ClassificationBase = Nothing
        Dim bucket As Bucket3D

        ' Numbering continues from the current bucket count. For example, three existing buckets
        ' and a parent with two children produce createBucket calls with 3 and 4. A parent without
        ' children adds nothing.
        Dim count As Integer = Me._bucketManager.GetBucketCount()

        If (Me._bucketManager.TryGetParentClassification(parent)) Then

            If parent.HasChildren Then

                For Each _child In parent.Children

                    bucket = Me.createBucket(count, False)
                    Me._bucketManager.AddBucket(bucket)
                    bucket.AddClassification(_child)

                    count += 1
                Next

            End If

        End If

    End Sub

End Class
End Namespace
