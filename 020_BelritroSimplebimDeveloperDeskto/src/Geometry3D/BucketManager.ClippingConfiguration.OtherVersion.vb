' Handles clipping-plane highlighting on buckets and copies each bucket's camera matrix, zoom
' level, rotation point, clipping planes and actor materials into ViewportConfiguration entries
' keyed by bucket number, and back. The getters fill a dictionary the caller passes in. They add
' an entry only when a bucket number has none yet, so repeated calls update the same entries.
' SetViewportConfigurations reads that dictionary back into the buckets. It makes each bucket's
' viewport active on the engine before changing the camera or visibility. If any plane was added,
' it shows the clipping plane frames once after the loop.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

' Members of BucketManager.ClippingConfiguration from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class BucketManager

        ''' <summary>
        ''' Scans slots 0 to NOB - 1, highlights the selected plane of the first bucket TryGetBucket
        ''' finds, then exits, so later buckets are left as they were.
        ''' </summary>
        Public Sub HighlightSelectedClippingPlane(viewport As Integer)
            Dim lastBucket As Integer = NOB - 1
            Dim bucket As Bucket3D = Nothing

            For i As Integer = 0 To lastBucket
                If TryGetBucket(i, bucket) Then
                    bucket.HighlightClippingPlane(bucket.GetSelectedClippingPlane())
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Uses the same first-found scan as HighlightSelectedClippingPlane, applying the given ID
        ''' to that one bucket only.
        ''' </summary>
        Public Sub HighlightClippingPlane(viewport As Integer, clippingPlaneID As Integer)
            Dim bucket As Bucket3D = Nothing
            Dim lastBucket As Integer = NOB - 1

            For i As Integer = 0 To lastBucket
                If TryGetBucket(i, bucket) Then
                    bucket.HighlightClippingPlane(clippingPlaneID)
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reads slot 0 only and returns 0 when no bucket is there, so the result alone cannot tell
        ''' that case from a selected plane numbered 0.
        ''' </summary>
        Public Function GetSelectedClippingPlane(viewport As Integer) As Integer
            Dim bucketNumber As Integer = 0
            Dim bucket As Bucket3D = Nothing

            If TryGetBucket(0, bucket) Then
                bucketNumber = bucket.GetSelectedClippingPlane()
            End If

            Return bucketNumber
        End Function

        ''' <summary>
        ''' Like the highlight methods, clears only the first bucket found in the scan.
        ''' </summary>
        Friend Sub ClearClippingPlaneHighlight()
            Dim bucket As Bucket3D = Nothing

            For i As Integer = 0 To NOB - 1
                If TryGetBucket(i, bucket) Then
                    bucket.ClearClippingPlaneHighlight()
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fills viewportConfigurations in place. The result is True whenever the dictionary holds
        ''' any entry after the loop, including entries the caller passed in, so True does not by
        ''' itself mean a bucket was found.
        ''' </summary>
        Friend Function GetViewportConfigurations(includeClippingPlanes As Boolean, ByRef viewportConfigurations As Dictionary(Of Integer, ViewportConfiguration)) As Boolean
            Dim bucket As Bucket3D = Nothing
            Dim vpc As ViewportConfiguration
            Dim matrix As Matrix4
            Dim zoomLevel As Double
            Dim rotationPoint As Vector3
            Dim actorMaterials As Dictionary(Of Integer, ActorMaterials)
            Dim clippingPlanes As Dictionary(Of Integer, ClippingPlane)

            For i As Integer = 0 To NOB - 1
                If TryGetBucket(i, bucket) Then

                    vpc = Nothing
                    If Not viewportConfigurations.TryGetValue(bucket.BucketNumber, vpc) Then
                        vpc = New ViewportConfiguration(bucket.BucketNumber)
                        viewportConfigurations.Add(bucket.BucketNumber, vpc)
                    End If

                    matrix = Nothing
                    If bucket.TryGetModelViewMatrix(matrix) Then
                        vpc.ModelViewMatrix = matrix
                    End If

                    ' When the bucket reports no zoom level, 1 is stored instead of keeping a
                    ' value from an earlier call.
                    zoomLevel = 0
                    If bucket.TryGetZoomLevel(zoomLevel) Then
                        vpc.ZoomLevel = zoomLevel
                    Else
                        vpc.ZoomLevel = 1
                    End If

                    ' Set to Nothing when unavailable, so a rotation point left from an earlier
                    ' fill does not carry over.
                    rotationPoint = Nothing
                    If bucket.TryGetRotationPoint(rotationPoint) Then
                        vpc.RotationPoint = rotationPoint
                    Else
                        vpc.RotationPoint = Nothing
                    End If

                    ' When includeClippingPlanes is False, the entry keeps whatever clipping
                    ' planes it already had.
                    If includeClippingPlanes Then
                        clippingPlanes = New Dictionary(Of Integer, ClippingPlane)
                        If bucket.TryGetClippingPlanes(clippingPlanes) Then
                            vpc.SetClippingPlanes(clippingPlanes)
                        Else
                            vpc.SetClippingPlanes(Nothing)
                        End If
                    End If

                    ' Creates a new dictionary for each bucket, so no two entries share one
                    ' materials instance. A failed read stores Nothing, which the setter later
                    ' treats as having no visible actors.
                    actorMaterials = New Dictionary(Of Integer, ActorMaterials)
                    If bucket.TryGetActorMaterials(actorMaterials) Then
                        vpc.VisibleActorProperties = actorMaterials
                    Else
                        vpc.VisibleActorProperties = Nothing
                    End If
                End If
            Next

            If viewportConfigurations.Count > 0 Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Unlike GetViewportConfigurations, a bucket that reports no clipping planes leaves its
        ''' entry's earlier planes untouched instead of clearing them.
        ''' </summary>
        Friend Function GetViewportConfigurationsForClippingPlanes(ByRef viewportConfigurations As Dictionary(Of Integer, ViewportConfiguration)) As Boolean
            Dim bucket As Bucket3D = Nothing
            Dim vpc As ViewportConfiguration
            Dim clippingPlanes As Dictionary(Of Integer, ClippingPlane)

            For i As Integer = 0 To NOB - 1
                If TryGetBucket(i, bucket) Then

                    vpc = Nothing
                    If Not viewportConfigurations.TryGetValue(bucket.BucketNumber, vpc) Then
                        vpc = New ViewportConfiguration(bucket.BucketNumber)
                        viewportConfigurations.Add(bucket.BucketNumber, vpc)
                    End If

                    clippingPlanes = New Dictionary(Of Integer, ClippingPlane)
                    If bucket.TryGetClippingPlanes(clippingPlanes) Then
                        vpc.SetClippingPlanes(clippingPlanes)
                    End If
                End If
            Next

            If viewportConfigurations.Count > 0 Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' cameraSet is only ever set to True here, never reset. The caller must start it at False;
        ''' it then reports whether any bucket received a matrix or a zoom level.
        ''' </summary>
        Public Sub SetViewportConfigurations(engine As I3DComponent,
                                              viewportConfigurations As Dictionary(Of Integer, ViewportConfiguration),
                                              setClippingPlanes As Boolean,
                                              ByRef cameraSet As Boolean)
            Dim bucket As Bucket3D = Nothing
            Dim shouldShowAllClippingPlaneFrames As Boolean = False
            For i As Integer = 0 To NOB - 1
                If TryGetBucket(i, bucket) Then
                    Dim viewportConfiguration As ViewportConfiguration = Nothing
                    If viewportConfigurations.TryGetValue(bucket.BucketNumber, viewportConfiguration) Then
                        ' Camera and visibility are restored only for entries that carry visible
                        ' actor properties. Entries without them leave the bucket's camera and
                        ' visibility unchanged.
                        If viewportConfiguration.HasVisibleActorProperties() Then
                            engine.setActiveViewPort(bucket.BucketNumber)

                            If viewportConfiguration.HasModelViewMatrix() Then
                                bucket.SetModelViewMatrix(viewportConfiguration.ModelViewMatrix)
                                cameraSet = True
                            End If

                            If viewportConfiguration.HasZoomLevel() Then
                                bucket.SetZoomLevel(viewportConfiguration.ZoomLevel.Value)
                                cameraSet = True
                            End If

                            If viewportConfiguration.HasVisibleActorProperties() Then
                                ' HideAll followed by Show with the keys of VisibleActorProperties
                                ' makes the visible set exactly those element IDs. For example,
                                ' keys 4 and 9 leave only actors 4 and 9 shown.
                                bucket.HideAll()

                                Dim actorKeyValueCollection As New ActorKeyValueCollection
                                For Each elementID As Integer In viewportConfiguration.VisibleActorProperties.Keys
                                    actorKeyValueCollection.Add(elementID)
                                Next
                                bucket.Show(actorKeyValueCollection)
                            End If

                        End If

                        ' Clipping planes are applied whether or not the visible-actor check above
                        ' passed, so an entry holding only planes still adds them.
                        If setClippingPlanes Then
                            If viewportConfiguration.HasClippingPlanes() Then
                                For Each clipper As ClippingPlane In viewportConfiguration.GetClippingPlanes().Values
                                    bucket.AddClippingPlane(clipper.ID,
                                                 clipper.Direction, clipper.Location)
                                    shouldShowAllClippingPlaneFrames = True
                                Next
                            End If
                        End If

                    End If

                End If
            Next

            ' Frames are shown once after all buckets are processed rather than once per plane,
            ' and only when at least one plane was added.
            If shouldShowAllClippingPlaneFrames Then
                ShowAllClippingPlaneFrames(0)
            End If

        End Sub

        ''' <summary>
        ''' Does nothing when no bucket is found for bucketNumber.
        ''' </summary>
        Friend Sub RefreshBucket(bucketNumber As Integer)
            Dim bucket As Bucket3D = Nothing

            If TryGetBucket(bucketNumber, bucket) Then
                bucket.Refresh()
            End If
        End Sub

End Class
End Namespace
