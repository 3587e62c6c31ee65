Imports Belritro.Simplebim.Developer.Core.DataCube.Extensions
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.PropertyComposition
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D

' Members of BucketManager.ModelBounds from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class BucketManager

    ''' <summary>
    ''' Clears the highlights all.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    Public Sub ClearHighlightsAll(ByVal engine As I3DComponent)

        Dim bucket As Bucket3D = Nothing

        For actorkey As Integer = 0 To _maxViewports - 1
            If Me.TryGetBucket(actorkey, bucket) Then
                engine.setActiveViewPort(actorkey)
                bucket.ClearHighlights()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sets the actor properties all.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    ''' <param name="actorkey">The actorkey.</param>
    ''' <param name="properties">The properties.</param>
    Public Sub SetActorPropertiesAll(ByVal engine As I3DComponent, ByVal actorkey As Integer, ByVal properties As ActorMaterials)

        ' Every bucket gets the same actor key and materials. Only keys below _buckets.Count are
        ' visited.
        For i As Integer = 0 To _buckets.Count - 1
            If _buckets.ContainsKey(i) Then

                Dim bucket As Bucket3D = _buckets(i)
                bucket.SetActorProperties(actorkey, properties)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Updates the actors in viewports.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    ''' <param name="actors">The actors.</param>
    ''' <param name="properties">The properties.</param>
    Public Sub UpdateActorsProperties(ByVal engine As I3DComponent, ByVal actors As ActorKeyValueCollection, ByVal properties As ActorMaterials)

        Dim bucket As Bucket3D = Nothing
        Dim viewportID As Integer = 0

        For viewportIterator As Integer = 0 To _buckets.Count - 1

            If _buckets.ContainsKey(viewportIterator) Then

                bucket = _buckets(viewportIterator)

                ' This is reset on each pass. If TryGetViewport finds no mapping for this bucket
                ' index, viewport 0 is the one activated.
                viewportID = 0
                Me.TryGetViewport(viewportIterator, viewportID)

                engine.setActiveViewPort(viewportID)

                ' Each actor's materials go both to the bucket and to the engine for the viewport
                ' just activated.
                For Each actorkeyValue As Integer In actors

                    bucket.SetActorProperties(actorkeyValue, properties)
                    engine.SetActorProperties(actorkeyValue, properties)

                Next

            End If

        Next

    End Sub

    ''' <summary>
    ''' Resets the peeling.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    Public Sub ResetPeeling(ByVal engine As I3DComponent)

        Dim bucket As Bucket3D

        bucket = Nothing

        ' Set Peel on All Viewports
        For i As Integer = 0 To _buckets.Count - 1
            ' The bucket index is used directly as the viewport number here, with no
            ' TryGetViewport mapping.
            If Me.TryGetBucket(i, bucket) Then
                engine.setActiveViewPort(i)
                bucket.SetPeel()
            End If
        Next

        ' One call might be fast, otherwise disable buckets in 3D
        ShowAll(engine)

    End Sub

    ''' <summary>
    ''' Sets the visible - isolate.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    ''' <param name="isolateActors">The isolate actors.</param>
    Public Sub SetVisibleToAll(ByVal engine As I3DComponent, ByVal isolateActors As ActorKeyValueCollection)

        Dim bucketLast As Integer = _buckets.Count - 1
        Dim bucket As Bucket3D = Nothing

        ' Visibility is applied per viewport. Only keys below _buckets.Count are visited.
        For viewportIterator As Integer = 0 To bucketLast

            If Me.TryGetBucket(viewportIterator, bucket) Then
                engine.setActiveViewPort(viewportIterator)
                bucket.SetVisibilityTo(isolateActors)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Sets the isolate to all.
    ''' </summary>
    ''' <param name="propertyIdentity">The property identity.</param>
    Public Sub SetPropertyToAll(ByVal propertyIdentity As IdentityBase)

        Dim bucket As Bucket3D = Nothing
        Dim bucketLast As Integer = _buckets.Count - 1

        For viewportIterator As Integer = 0 To bucketLast

            ' No viewport is activated before IsolateByProperty, unlike the visibility and peeling
            ' loops.
            If Me.TryGetBucket(viewportIterator, bucket) Then
                bucket.IsolateByProperty(propertyIdentity)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Sets the selection mode to all.
    ''' </summary>
    ''' <param name="selectionMode">The selection mode.</param>
    Public Sub SetSelectionModeToAll(ByVal selectionMode As SelectionMode)

        Dim bucket As Bucket3D = Nothing

        For bucketiterator As Integer = 0 To _buckets.Count - 1

            ' Indices with no bucket are skipped. Only keys below _buckets.Count are visited.
            If Not Me.TryGetBucket(bucketiterator, bucket) Then
                Continue For
            End If

            bucket.SetSelectionMode(selectionMode)

        Next

    End Sub

    ''' <summary>
    ''' Clears the actor properties all.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    Public Sub ClearActorPropertiesAll(ByVal engine As I3DComponent)

        Dim actorkey As Integer

        ' Only keys 0 to _buckets.Count - 1 are reached. A bucket keyed at or above the count is
        ' not cleared.
        For actorkey = 0 To _buckets.Count - 1

            If _buckets.ContainsKey(actorkey) Then

                Dim bucket As Bucket3D = _buckets(actorkey)
                bucket.ClearActorProperties()

            End If

        Next

    End Sub

End Class
End Namespace
