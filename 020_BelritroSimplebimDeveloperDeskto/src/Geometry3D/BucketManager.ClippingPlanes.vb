' Routes clipping-plane commands to the Bucket3D that TryGetBucket returns, and builds one
' axis-aligned box that encloses a set of actors. Most per-viewport operations look up a single
' bucket and forward the call. When that lookup fails they return False or do nothing. The
' show-all and select operations instead scan bucket indices from zero up to mNumberOfBuckets and
' act on the buckets they find. Plane IDs, frames and the selected plane are not stored here; each
' call hands them to a Bucket3D.
Imports BIM = Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports MV = Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports geo = Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Imports Math_Double = Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Geometry3D

    Partial Public Class BucketManager

#Region "Properties"

        Private mModel As MV.ModelView

        ''' <summary>
        ''' Holds the number of instances of Bucket3D which is necessary to
        ''' use to put actors into one bucket. One actor can be casted inside
        ''' more than one bucket. More details are described in the bucket3D class.
        ''' </summary>
        Private mNumberOfBuckets As Integer

#End Region

#Region "Interface Methods"





#End Region

#Region "Private methods"

        ''' <summary>
        ''' Merges the transformed boxes of every non-null actor whose box HasValue into one
        ''' enclosing box. The first such box sets the starting values, and later boxes can only
        ''' lower the minimums or raise the maximums. The size variables hold maximum coordinates,
        ''' not extents. Example on X: boxes spanning 1..3 and -2..2 give positionX -2 and sizeX 3.
        ''' </summary>
        Private Function GetAABBFromList(ByVal list As IEnumerable(Of geo.ActorBase)) As geo.AxisAlignedBoundingBox
            Dim sizeX As Double
            Dim sizeY As Double
            Dim sizeZ As Double
            Dim positionX As Double
            Dim positionY As Double
            Dim positionZ As Double

            ' Init records that no valued box has been seen yet. Starting from the first real box
            ' keeps the default zeros out of the result, so the origin is not pulled into the
            ' bounds.
            Dim init As Boolean = True

            For Each actor As geo.ActorBase In list

                If actor IsNot Nothing Then

                    Dim aabb As geo.AxisAlignedBoundingBox = Nothing
                    aabb = actor.AABBTransformed

                    If aabb.HasValue Then
                        If init Then
                            init = False

                            sizeX = aabb.XMax
                            sizeY = aabb.YMax
                            sizeZ = aabb.ZMax

                            positionX = aabb.XMin
                            positionY = aabb.YMin
                            positionZ = aabb.ZMin

                        Else

                            If sizeX < aabb.XMax Then sizeX = aabb.XMax
                            If sizeY < aabb.YMax Then sizeY = aabb.YMax
                            If sizeZ < aabb.ZMax Then sizeZ = aabb.ZMax

                            If positionX > aabb.XMin Then positionX = aabb.XMin
                            If positionY > aabb.YMin Then positionY = aabb.YMin
                            If positionZ > aabb.ZMin Then positionZ = aabb.ZMin

                        End If
                    End If
                End If

            Next

            ' If the list is empty, or no actor has a valued box, init never becomes False and all
            ' six values stay zero, so the result is a zero box at the origin.
            Return New geo.AxisAlignedBoundingBox(positionX, positionY, positionZ, sizeX, sizeY, sizeZ)
        End Function

        ''' <summary>
        ''' Same merge as the IEnumerable overload. A List argument binds to this overload because
        ''' its parameter type is more specific.
        ''' </summary>
        Private Function GetAABBFromList(ByVal list As List(Of geo.ActorBase)) As geo.AxisAlignedBoundingBox
            Dim sizeX As Double
            Dim sizeY As Double
            Dim sizeZ As Double
            Dim positionX As Double
            Dim positionY As Double
            Dim positionZ As Double

            Dim init As Boolean = True

            For Each actor As geo.ActorBase In list

                If actor IsNot Nothing Then

                    Dim aabb As geo.AxisAlignedBoundingBox = Nothing
                    aabb = actor.AABBTransformed

                    If aabb.HasValue Then
                        If init Then
                            init = False

                            sizeX = aabb.XMax
                            sizeY = aabb.YMax
                            sizeZ = aabb.ZMax

                            positionX = aabb.XMin
                            positionY = aabb.YMin
                            positionZ = aabb.ZMin

                        Else

                            If sizeX < aabb.XMax Then sizeX = aabb.XMax
                            If sizeY < aabb.YMax Then sizeY = aabb.YMax
                            If sizeZ < aabb.ZMax Then sizeZ = aabb.ZMax

                            If positionX > aabb.XMin Then positionX = aabb.XMin
                            If positionY > aabb.YMin Then positionY = aabb.YMin
                            If positionZ > aabb.ZMin Then positionZ = aabb.ZMin

                        End If
                    End If
                End If

            Next

            ' Empty input, or input with no valued boxes, gives the same all-zero box as the other
            ' overload.
            Return New geo.AxisAlignedBoundingBox(positionX, positionY, positionZ, sizeX, sizeY, sizeZ)
        End Function


        ''' <summary>
        ''' This functions adds a clipping plane to the viewport
        ''' </summary>
        Public Function AddClippingPlane(ByVal viewport As Integer,
                                         ByVal clippingPlaneID As String,
                                         ByVal clippingPlaneNormal As Math_Double.Vector3,
                                         ByVal clippingPlanePoint As Math_Double.Vector3) As Boolean
            Dim con As Boolean = False
            Dim bucket As Bucket3D = Nothing

            ' When a bucket exists for the viewport, the bucket's own result is returned.
            ' Otherwise the result is False and no bucket is touched.
            If TryGetBucket(viewport, bucket) Then
                con = bucket.AddClippingPlane(clippingPlaneID, clippingPlaneNormal, clippingPlanePoint)
            Else

                con = False
            End If

            Return con

        End Function

        ''' <summary>
        ''' This function flips a clipping plane
        ''' </summary>
        Public Function FlipClippingPlane(ByVal viewport As Integer,
                                          ByVal clippingPlaneID As String) As Boolean
            Dim con As Boolean = False
            Dim bucket As Bucket3D = Nothing

            ' False means either that no bucket exists for the viewport or that the bucket
            ' returned False, and the caller cannot tell which.
            If TryGetBucket(viewport, bucket) Then
                con = bucket.FlipClippingPlane(clippingPlaneID)
            Else
                con = False
            End If

            Return con

        End Function


        ''' <summary>
        ''' Removes a selected clipping plane from the viewport.
        ''' </summary>
        Public Sub RemoveSelectedClippingPlane(ByVal viewport As Integer)

            Dim bucket As Bucket3D = Nothing

            ' The empty Then branch leaves only the failure path. That path exits, so
            ' RemoveSelectedClippingPlane is never called on a Nothing bucket.
            If TryGetBucket(viewport, bucket) Then
            Else
                Exit Sub
            End If

            bucket.RemoveSelectedClippingPlane()

        End Sub

        Public Sub ShowClippingPlaneFrame(ByVal viewport As Integer,
                                          ByVal clippingPlaneID As String)
            Dim bucket As Bucket3D = Nothing

            ' Does nothing when no bucket is found for the viewport, the same as
            ' HideClippingPlaneFrame.
            If TryGetBucket(viewport, bucket) Then
                bucket.ShowClippingPlaneFrame(clippingPlaneID)
            End If
        End Sub

        Public Sub HideClippingPlaneFrame(ByVal viewport As Integer,
                                          ByVal clippingPlaneID As String)
            Dim bucket As Bucket3D = Nothing

            If TryGetBucket(viewport, bucket) Then
                bucket.HideClippingPlaneFrame(clippingPlaneID)
            End If
        End Sub

        ''' <summary>
        ''' This function shows all clippingPlane frames.
        ''' </summary>
        Public Sub ShowAllClippingPlaneFrames(ByVal viewport As Integer)

            Dim bucket As Bucket3D = Nothing
            Dim bucketNumber As Integer

            ' Passes each index from 0 to mNumberOfBuckets - 1 to TryGetBucket and shows the
            ' frames in every bucket found. It therefore acts on all buckets reachable this way,
            ' not on a single viewport lookup.
            For bucketNumber = 0 To mNumberOfBuckets - 1 Step +1
                If TryGetBucket(bucketNumber, bucket) Then

                    bucket.ShowAllClippingPlaneFrames()

                End If
            Next

        End Sub

        ''' <summary>
        ''' This function hides all clippingPlane frames of the viewport.
        ''' </summary>
        Public Sub HideAllClippingPlaneFrames(ByVal viewport As Integer)

            Dim bucket As Bucket3D = Nothing

            ' Unlike ShowAllClippingPlaneFrames, this acts only on the one bucket resolved for the
            ' viewport.
            If TryGetBucket(viewport, bucket) Then

                bucket.HideAllClippingPlaneFrames()

            End If

        End Sub

        Public Sub SelectClippingPlane(ByVal viewport As Integer,
                                       ByVal clippingPlaneID As Integer)

            Dim bucket As Bucket3D = Nothing
            Dim i As Integer

            ' Selects in the first bucket index, counting up from zero, for which TryGetBucket
            ' succeeds, then exits, leaving later buckets untouched. The GoTo to the label just
            ' before Next skips to the next index when the lookup fails.
            For i = 0 To mNumberOfBuckets - 1 Step +1

                If TryGetBucket(i, bucket) Then
                Else
                    GoTo NextClippingPlaneInSelectClippingPlane
                End If

                bucket.SelectClippingPlane()
                Exit Sub

NextClippingPlaneInSelectClippingPlane:
            Next

        End Sub

        Public Sub SelectClippingPlane(ByVal viewport As Integer)
            Dim bucket As Bucket3D = Nothing
            Dim i As Integer

            ' Same first-match scan as the overload above. If no index yields a bucket, the loop
            ' ends without selecting anything.
            For i = 0 To mNumberOfBuckets - 1 Step +1

                If TryGetBucket(i, bucket) Then
                Else
                    GoTo NextClippingPlaneInSelectClippingPlane1
                End If

                bucket.SelectClippingPlane()
                Exit Sub

NextClippingPlaneInSelectClippingPlane1:
            Next

        End Sub

#End Region

    End Class


End Namespace
