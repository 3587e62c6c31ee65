Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

' Members of BucketManager from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class BucketManager

        ''' <summary>
        ''' Removes actors from one or more other buckets.
        ''' </summary>
        ''' <param name="dontRemoveBucket">Bucket from which should not be removed anything</param>
        ''' <remarks>This function is used when drag and drop option is => MoveBetweenBuckets</remarks>
        Public Sub RemoveFromBuckets(dontRemoveBucket As Geometry3D.Bucket3D, dragAndDropWrapper As DragDropWrapper)

            If IsDraggingOfActors(dragAndDropWrapper) Then
                RemoveFromBuckets(dontRemoveBucket, CType(GetDraggingData(dragAndDropWrapper), ActorKeyValueCollection))
            End If
        End Sub

        ''' <summary>
        ''' Removes actors from one or more other buckets.
        ''' </summary>
        ''' <param name="dontRemoveBucket">Bucket from which should not be removed anything</param>
        ''' <remarks>This function is used when drag and drop option is => MoveBetweenBuckets</remarks>
        Public Sub RemoveFromBuckets(dontRemoveBucket As Geometry3D.Bucket3D, actors As ActorKeyValueCollection)
            For Each bucket In _buckets.Values
                ' Buckets are skipped by matching Key, so dontRemoveBucket must not be Nothing.
                If bucket.Key = dontRemoveBucket.Key Then
                    Continue For
                End If
                bucket.RemoveFromBucket(actors)
            Next
        End Sub

        Public Sub SwapBuckets(bucket1 As Bucket3D, bucket2 As Bucket3D, engine As I3DComponent)
            Dim viewport1 As Integer
            Dim viewport2 As Integer
            Dim bucketIndex1 As Integer
            Dim bucketIndex2 As Integer

            If TryGetViewport(bucket1.Key, viewport1) Then
                If TryGetViewport(bucket2.Key, viewport2) Then
                    bucketIndex1 = bucket1.Key
                    bucketIndex2 = bucket2.Key

                    ' The keys are swapped before re-adding, so each Bucket3D.Key matches the
                    ' dictionary key it is stored under next.
                    bucket1.Key = bucketIndex2
                    bucket2.Key = bucketIndex1

                    ' Both entries must be removed before either Add, otherwise Dictionary.Add
                    ' throws on the still-present key.
                    Me._buckets.Remove(bucketIndex1)
                    Me._buckets.Remove(bucketIndex2)

                    AddBucketToViewport(viewport1, bucket2)
                    AddBucketToViewport(viewport2, bucket1)

                    ' Each scene is created before its bucket is refreshed into it.
                    CreateSceneForViewport(engine, viewport2)
                    bucket1.RefreshBucket(True, False, False)
                    CreateSceneForViewport(engine, viewport1)
                    bucket2.RefreshBucket(True, False, False)
                End If
            End If
        End Sub

        Public Sub FitAllViewports(engine As I3DComponent)
            Dim bucket As Bucket3D = Nothing

            For viewport As Integer = 0 To Me._numberOfViewports - 1
                ' Viewports without a bucket get no scene and no fit.
                If TryGetBucket(viewport, bucket) Then
                    CreateSceneForViewport(engine, viewport)
                    FitOrtho(engine, viewport)
                End If
            Next
        End Sub

        Public Sub RemoveFromBucketsAll(actors As List(Of ActorBase))
            Dim actorsKeyValue As New ActorKeyValueCollection
            ' Only Actor3D and Actor2D keys are collected, and other ActorBase types are skipped.
            For Each item As ActorBase In actors
                Dim actor3D As Actor3D = Nothing
                Dim actor2D As Actor2D = Nothing
                If TypeOf item Is Actor3D Then
                    actor3D = CType(item, Actor3D)
                    actorsKeyValue.Add(actor3D.Key)
                ElseIf TypeOf item Is Actor2D Then
                    actor2D = CType(item, Actor2D)
                    actorsKeyValue.Add(actor2D.Key)
                End If
            Next

            For Each bucket In _buckets.Values
                bucket.RemoveFromBucket(actorsKeyValue)
            Next
        End Sub

        Public Sub AddToBucketsAll(actors As ActorKeyValueCollection, makeVisible As Boolean)
            For Each bucket In _buckets.Values
                bucket.AddToBucket(actors, makeVisible)
            Next
        End Sub

End Class
End Namespace
