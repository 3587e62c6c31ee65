Imports BIM = Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports M = Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports geo = Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Math_Double = Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

' Members of BucketManager.ClippingPlanes from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class BucketManager

        ''' <summary>
        ''' This function returns the bounding box of the included actors
        ''' of the viewport, used by a cut plane.
        ''' </summary>
        Public Function GetIncludedAABB(ByVal viewport As Integer,
                                        ByVal engine As I3DComponent) _
                                        As geo.AxisAlignedBoundingBox

            Dim aabb As geo.AxisAlignedBoundingBox = Nothing

            Dim bucket As Bucket3D = Nothing
            Dim actorList As List(Of geo.ActorBase) = Nothing

            If TryGetBucket(viewport, bucket) Then
                ' Nothing is returned both for a viewport with no bucket and for an empty included
                ' set. The Count check keeps an empty set away from GetAABBFromList, which would
                ' otherwise return a box with every coordinate at zero.
                If bucket.GetIncluded().Count > 0 Then
                    actorList = bucket.GetIncluded().GetActors(model:=mModel)
                End If
            End If

            If actorList IsNot Nothing Then
                aabb = GetAABBFromList(actorList)
            Else
                aabb = Nothing
            End If

            Return aabb

        End Function

        ''' <summary>
        ''' This function returns the bounding box of the visible and included
        ''' actors of the viewport, used by a cut plane.
        ''' </summary>
        Public Function GetVisibleAABB(ByVal viewport As Integer,
                                       ByVal engine As I3DComponent) _
                                       As geo.AxisAlignedBoundingBox

            Dim aabb As geo.AxisAlignedBoundingBox = Nothing

            Dim bucket As Bucket3D = Nothing
            Dim actorList As List(Of geo.ActorBase) = Nothing

            If TryGetBucket(viewport, bucket) Then
                ' Same rule as the included box: the result is Nothing when the viewport has no
                ' bucket or when no actor is both visible and included.
                If bucket.GetVisibleAndIncluded().Count > 0 Then
                    actorList = bucket.GetVisibleAndIncluded().GetActors(model:=mModel)
                End If
            End If

            If actorList IsNot Nothing Then
                aabb = GetAABBFromList(actorList)
            Else
                aabb = Nothing
            End If


            Return aabb

        End Function

        ''' <summary>
        ''' This function will be called by cut plane to get the bounding box of
        ''' the actors showing on the screen as selected or highlighted.
        ''' </summary>
        Public Function GetSelectedAndHighlightedAABB(ByVal viewport As Integer,
                                                      ByVal engine As I3DComponent) _
                                                      As geo.AxisAlignedBoundingBox
            Dim aabb As geo.AxisAlignedBoundingBox = Nothing

            Dim bucket As Bucket3D = Nothing
            Dim actorList As List(Of geo.ActorBase) = Nothing

            If TryGetBucket(viewport, bucket) Then
                ' Either set is enough on its own, so a box is still produced when only selected
                ' or only highlighted actors exist.
                If bucket.GetSelected().Count > 0 OrElse bucket.GetHighlighted().Count > 0 Then
                    Dim collection As ActorKeyValueCollection
                    ' The highlighted actors are merged into the object returned by Clone, so
                    ' GetSelected() itself is never the target of Merge.
                    collection = DirectCast(bucket.GetSelected().Clone(), ActorKeyValueCollection)
                    collection.Merge(bucket.GetHighlighted())

                    ' An actor that is both selected and highlighted only widens the box once in
                    ' effect, since a repeated box cannot change the running minima or maxima.
                    actorList = collection.GetActors(model:=mModel)

                End If

            End If

            If actorList IsNot Nothing Then
                aabb = GetAABBFromList(actorList)
            Else
                aabb = Nothing
            End If

            Return aabb

        End Function

        ''' <summary>
        ''' This function will be called by cut plane to get the bounding box of
        ''' the actors showing on the screen as highlighted.
        ''' </summary>
        Public Function GetHighlightedAABB(ByVal viewport As Integer,
                                           ByVal engine As I3DComponent) _
                                           As geo.AxisAlignedBoundingBox
            Dim aabb As geo.AxisAlignedBoundingBox = Nothing

            Dim bucket As Bucket3D = Nothing
            Dim actorList As List(Of geo.ActorBase) = Nothing

            If TryGetBucket(viewport, bucket) Then
                ' With no highlighted actors, actorList stays Nothing and the function returns
                ' Nothing instead of a box.
                If bucket.GetHighlighted().Count > 0 Then
                    actorList = bucket.GetHighlighted().GetActors(model:=mModel)
                End If

            Else
                aabb = Nothing
            End If

            If actorList IsNot Nothing Then
                aabb = GetAABBFromList(actorList)
            Else
                aabb = Nothing
            End If

            Return aabb

        End Function

        Friend Sub UpdateBuckets()

            Dim bucket As Bucket3D = Nothing

            ' Calculate visible actors.

            For i As Integer = 0 To mNumberOfBuckets - 1

                If TryGetBucket(i, bucket) Then
                    bucket.RenewVisible()
                    Exit Sub
                End If

            Next

        End Sub

        ''' <summary>
        ''' This function removes a clipping plane from the viewport.
        ''' </summary>
        Public Sub RemoveClippingPlane(ByVal viewport As Integer,
                                       ByVal clippingPlaneID As String)

            Dim bucket As Bucket3D = Nothing

            ' The empty Then branch means a viewport with no bucket is ignored without any error.
            If TryGetBucket(viewport, bucket) Then
            Else
                Exit Sub
            End If

            bucket.RemoveClippingPlane(clippingPlaneID)

        End Sub

End Class
End Namespace
