' Collects clipping planes from the viewport buckets, applies saved clipping configurations to the
' 3D engine, sends measurements to a viewport's bucket, and clears every viewport. Each loop
' visits bucket indices 0 to NOB - 1 through TryGetBucket and skips indices that have no bucket.
' When configurations are applied, each matched viewport is made active in the engine before its
' planes are added. The frames are then shown once, and only if at least one plane was added.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

Namespace Geometry3D

    Partial Public Class BucketManager

        ''' <summary>
        ''' Number of bucket indices the loops visit, from 0 to NOB - 1.
        ''' </summary>
        Private NOB As Integer

#Region "GetAndSet"




        Friend Function GetClippingPlanes(clippingEnabled As Boolean, ByRef clippingPlanes As List(Of ClippingPlane)) As Boolean
            Dim bucket As Bucket3D = Nothing

            Dim dict As New Dictionary(Of Integer, ClippingPlane)
            If clippingEnabled Then
                For i As Integer = 0 To NOB - 1
                    If TryGetBucket(i, bucket) Then
                        ' The loop stops at the first bucket whose TryGetClippingPlanes returns
                        ' True, so later buckets are never asked.
                        If bucket.TryGetClippingPlanes(dict) Then
                            Exit For
                        End If
                    End If
                Next

                ' On a False return, clippingPlanes is left untouched, and the same holds when
                ' clipping is disabled.
                If dict.Count > 0 Then
                    Dim list As New List(Of ClippingPlane)

                    For Each cp As ClippingPlane In dict.Values
                        list.Add(cp)
                    Next

                    clippingPlanes = list

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function



        ''' <summary>
        ''' Returns False when no bucket exists for the viewport index; otherwise it returns the
        ''' bucket's own result.
        ''' </summary>
        Public Function AddMeasurement(viewport As Integer, ID As String) As Boolean
            Dim bucket As Bucket3D = Nothing

            If TryGetBucket(viewport, bucket) Then
                Return bucket.AddMeasurement(ID)
            End If

            Return False
        End Function



#End Region


        Public Sub SetViewportConfigurationsForClippingPlanes(engine As I3DComponent,
                                                              viewportConfigurations As Dictionary(Of Integer, ViewportConfiguration),
                                                              setClippingPlanes As Boolean)
            Dim bucket As Bucket3D = Nothing
            Dim shouldShowAllClippingPlaneFrames As Boolean = False
            For i As Integer = 0 To NOB - 1
                If TryGetBucket(i, bucket) Then
                    Dim viewportConfiguration As ViewportConfiguration = Nothing
                    ' Configurations are looked up by the bucket's BucketNumber, not by the loop
                    ' index i.
                    If viewportConfigurations.TryGetValue(bucket.BucketNumber, viewportConfiguration) Then
                        ' The engine's active viewport is this bucket's while its planes are
                        ' added.
                        engine.setActiveViewPort(bucket.BucketNumber)

                        If setClippingPlanes Then
                            If viewportConfiguration.HasClippingPlanes() Then
                                For Each clipper As ClippingPlane In viewportConfiguration.ClippingPlanes.Values
                                    bucket.AddClippingPlane(clipper.ID,
                                                 clipper.Direction, clipper.Location)
                                    shouldShowAllClippingPlaneFrames = True
                                Next
                            End If
                        End If

                    End If
                End If
            Next

            ' The frames are shown once after all buckets are done, rather than once per plane.
            If shouldShowAllClippingPlaneFrames Then
                ShowAllClippingPlaneFrames(0)
            End If

        End Sub

        Public Sub ClearPage(engine As I3DComponent)
            For i As Integer = 0 To NOB - 1
                engine.clearViewPort(i)
                ' The selection is reset with an empty collection on every pass, once per
                ' viewport.
                engine.selectActors(New ActorKeyValueCollection)
            Next
        End Sub

    End Class

End Namespace
