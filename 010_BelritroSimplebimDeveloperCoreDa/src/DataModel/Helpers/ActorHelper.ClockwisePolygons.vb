Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

#Region "MATHEMATICS"

#Region "Geometry"



        ''' <summary>
        ''' Returns the points in clockwise order when clockWise is True and counterclockwise when
        ''' it is False, always reading them as XYZ with a stride of 3. A polygon whose area sum is
        ''' 0 counts as not clockwise, so it is reversed when clockWise is True and returned
        ''' unchanged when clockWise is False.
        ''' </summary>
        Public Shared Function MakeClockWisePolygon3D(points As Double(), clockWise As Boolean) As Double()

            Dim result As Double()
            ' This holds the clockwise test result despite its name. The points are read as XYZ
            ' without normals.
            Dim ccw = IsClockWisePolygon2D(points, True, False)
            If clockWise Then
                If Not ccw Then
                    result = Simple2DPtsReverseByCoord(points, True)
                Else
                    ' The input array itself is returned, not a copy. Only a reversal produces a
                    ' new array.
                    result = points
                End If
            Else
                ' When counterclockwise order is asked for, only input that tests clockwise is
                ' reversed. Example: (0,0),(0,1),(1,1),(1,0) tests clockwise and comes back as
                ' (1,0),(1,1),(0,1),(0,0).
                If ccw Then
                    result = Simple2DPtsReverseByCoord(points, True)
                Else
                    result = points
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' The stride is 6 only when both pointsHaveZ and hasNormals are True. When pointsHaveZ is
        ''' False, hasNormals is ignored by both the test and the reversal, so a flat array is read
        ''' in pairs.
        ''' </summary>
        Public Shared Function MakeClockWisePolygon2D(points As Double(), clockWise As Boolean, pointsHaveZ As Boolean, ByVal hasNormals As Boolean) As Double()

            Dim result As Double()
            Dim ccw As Boolean = IsClockWisePolygon2D(points, pointsHaveZ, hasNormals)
            If clockWise Then
                If Not ccw Then
                    result = Simple2DPtsReverseByCoord(points, pointsHaveZ, hasNormals)
                Else
                    result = points
                End If
            Else
                If ccw Then
                    result = Simple2DPtsReverseByCoord(points, pointsHaveZ, hasNormals)
                Else
                    result = points
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' The reversal here always passes hasNormals as False, so it steps by 2 or 3 and never by
        ''' 6.
        ''' </summary>
        Public Shared Function MakeClockWisePolygon2D(points As Double(), clockWise As Boolean, pointsHaveZ As Boolean) As Double()

            Dim result As Double()
            Dim ccw As Boolean = IsClockWisePolygon2D(points, pointsHaveZ)
            If clockWise Then
                If Not ccw Then
                    result = Simple2DPtsReverseByCoord(points, pointsHaveZ)
                Else
                    result = points
                End If
            Else
                If ccw Then
                    result = Simple2DPtsReverseByCoord(points, pointsHaveZ)
                Else
                    result = points
                End If
            End If

            Return result
        End Function

        Private Shared Function Simple2DPtsReverseByCoord(points As Object, ByVal pointsHaveZ As Boolean) As Double()
            Return Simple2DPtsReverseByCoord(points, pointsHaveZ, False)
        End Function

        ''' <summary>
        ''' Reverses the order of whole points while keeping each point's components in place. The
        ''' result is always a new array.
        ''' </summary>
        Private Shared Function Simple2DPtsReverseByCoord(points As Object, ByVal pointsHaveZ As Boolean, ByVal hasNormals As Boolean) As Double()

            ' A points value that is not a Double array throws InvalidCastException at the first
            ' element copy.
            Dim result As Double() = New Double(DirectCast(points, Array).Length - 1) {}
            Dim sourceIndex As Integer = 0
            Dim targetIndex As Integer = 0
            If pointsHaveZ Then
                If hasNormals Then
                    ' The copy starts at the last full point. With a length that is not a multiple
                    ' of 6, the loop skips the leading leftover values and the trailing slots of
                    ' result stay 0.
                    sourceIndex = DirectCast(points, Array).Length - 6
                    While sourceIndex >= 0
                        result(targetIndex + 0) = DirectCast(points, Double())(sourceIndex + 0)
                        result(targetIndex + 1) = DirectCast(points, Double())(sourceIndex + 1)
                        result(targetIndex + 2) = DirectCast(points, Double())(sourceIndex + 2)
                        result(targetIndex + 3) = DirectCast(points, Double())(sourceIndex + 3)
                        result(targetIndex + 4) = DirectCast(points, Double())(sourceIndex + 4)
                        result(targetIndex + 5) = DirectCast(points, Double())(sourceIndex + 5)
                        sourceIndex = sourceIndex - 6
                        targetIndex = targetIndex + 6
                    End While
                Else
                    ' Each point keeps its own x, y and z together. Example: [1,2,3,4,5,6] becomes
                    ' [4,5,6,1,2,3].
                    sourceIndex = DirectCast(points, Array).Length - 3
                    While sourceIndex >= 0
                        result(targetIndex + 0) = DirectCast(points, Double())(sourceIndex + 0)
                        result(targetIndex + 1) = DirectCast(points, Double())(sourceIndex + 1)
                        result(targetIndex + 2) = DirectCast(points, Double())(sourceIndex + 2)
                        sourceIndex = sourceIndex - 3
                        targetIndex = targetIndex + 3
                    End While
                End If
            Else
                sourceIndex = DirectCast(points, Array).Length - 2
                While sourceIndex >= 0
                    result(targetIndex + 0) = DirectCast(points, Double())(sourceIndex + 0)
                    result(targetIndex + 1) = DirectCast(points, Double())(sourceIndex + 1)
                    sourceIndex = sourceIndex - 2
                    targetIndex = targetIndex + 2
                End While
            End If

            Return result
        End Function


        ''' <summary>
        ''' Makes a single pass with a stack and keeps only turns where Orientation is negative.
        ''' Because points with a result of 0 are also popped, collinear middle points are dropped.
        ''' Example: (0,0),(1,0),(2,0),(2,2) gives (0,0),(2,0),(2,2).
        ''' </summary>
        Private Function ConvexHull(ByVal points As List(Of Vertex3D)) As List(Of Vertex3D)
            Dim res As New List(Of Vertex3D)
            ' With fewer than 4 points, the same list instance is returned, not a copy.
            If points.Count < 4 Then
                Return points
            End If

            ' First add starting two points
            res.Add(points(0))
            ' points(0) can never be popped, because popping stops once two points remain.
            ' points(1) can still be popped.
            res.Add(points(1))

            ' The points are taken in their given order and are never sorted, so the result
            ' depends on that order.
            Dim n As Integer = points.Count - 1
            Dim i As Integer = 2
            While i <= n
                ' Look for concave point in sequence, if any -- as we walk CCW
                While res.Count >= 2 AndAlso Me.Orientation(res(res.Count - 2), res(res.Count - 1), points(i)) >= 0
                    ' One new point can remove several earlier points, as long as each new last
                    ' pair still turns the wrong way.
                    res.RemoveAt(res.Count - 1)
                End While
                res.Add(points(i))
                i = i + 1
            End While

            ' The last input point is always in the result. The turn from it back to points(0) is
            ' never checked.
            Return res
        End Function
#End Region

#End Region

    End Class

End Namespace
