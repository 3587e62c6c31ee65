' Removes small dents from a closed polygon stored as a flat Double array, where each vertex is
' three coordinates, optionally followed by three normal components. RemoveSmallDentsWithinPolygon
' walks the vertices once and asks TryGetDentEndIndex whether later vertices come back within
' tolerance of the current one. When they do, the stretch in between may be replaced by the
' intersection of the incoming edge with the edge leaving the dent's end. Distances go through
' GetSquaredDistance, whose Object parameters make its Vector3 operators late-bound. Lookups past
' the last vertex wrap to vertex 0, so the polygon is treated as closed.
Imports System.Runtime.CompilerServices

Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        ''' The first vertex is always copied unchanged, and only vertices from the second onward
        ''' are tested as dent starts. The result is a new array in the same layout, or the input
        ''' array itself when it has three vertices or fewer. A kept vertex keeps its own normal,
        ''' and an inserted intersection point takes the normal of the vertex it replaces.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Shared Function RemoveSmallDentsWithinPolygon(ByVal polygon As Double(), ByVal hasNormals As Boolean, ByVal tolerance As Double) As Double()
            Dim modifiedPolygon As Double() = Nothing
            Dim increment As Integer
            Dim pointStep As Integer
            Dim modifiedPoints As List(Of Vector3)
            Dim sqrToleranceDistance As Double
            Dim vp As Vector3
            Dim i As Integer
            Dim v As Vector3
            Dim newPolygon As Double()
            Dim i0 As Integer
            Dim n As Integer
            Dim firstNormal As Vector3
            Dim closeIndex As Integer
            Dim hasStartIntersection As Boolean
            Dim p2 As Vector3
            Dim p3 As Vector3
            Dim intersectionPoint As Vector3
            Dim intersect As Integer
            Dim normal As Vector3
            Dim point As Vector3
            Dim pointNormal As Vector3

            increment = 0
            pointStep = 0
            modifiedPoints = New List(Of Vector3)
            ' Squared once so it can be compared directly with GetSquaredDistance results.
            sqrToleranceDistance = tolerance * tolerance

            ' increment is the stride in doubles per vertex. pointStep is the number of list
            ' entries per vertex, because positions and normals are stored as separate Vector3
            ' entries.
            If hasNormals Then
                increment = 6
                pointStep = 2
            Else
                increment = 3
                pointStep = 1
            End If

            ' This is floating division: 18 doubles with normals gives 3 vertices, so the input is
            ' returned as is, while 12 doubles without normals gives 4 vertices and is processed.
            If polygon.Length / increment <= 3 Then
                modifiedPolygon = polygon
            Else
                vp = New Vector3(polygon(0), polygon(1), polygon(2))
                modifiedPoints.Add(vp)
                If hasNormals Then
                    firstNormal = New Vector3(polygon(3), polygon(4), polygon(5))
                    modifiedPoints.Add(firstNormal)
                End If

                i = increment
                v = Nothing
                ' The last vertex is never taken as v. It is kept after the loop unless a dent
                ' cut jumped past it.
                While i < polygon.Length - increment
                    v = New Vector3(polygon(i), polygon(i + 1), polygon(i + 2))
                    closeIndex = 0

                    ' The search starts at the next vertex, and closeIndex receives the array
                    ' index where the dent ends.
                    If Not TryGetDentEndIndex(v, polygon, i + increment, increment, tolerance, closeIndex) Then
                        modifiedPoints.Add(v)
                        If hasNormals Then modifiedPoints.Add(New Vector3(polygon(i + 3), polygon(i + 4), polygon(i + 5)))
                        vp = v
                        i += increment
                    Else
                        hasStartIntersection = False
                        ' A closeIndex below the next vertex means the search wrapped to vertex 0.
                        ' After this vertex is handled the walk stops, so it does not cut into
                        ' vertices already emitted at the front.
                        If i + increment > closeIndex Then
                            hasStartIntersection = True
                        End If

                        ' p2 to p3 is the edge leaving the dent's end. p3 wraps to vertex 0 when
                        ' closeIndex is the last vertex.
                        p2 = New Vector3(polygon(closeIndex), polygon(closeIndex + 1), polygon(closeIndex + 2))
                        p3 = Nothing
                        If closeIndex + increment = polygon.Length Then
                            p3 = New Vector3(polygon(0), polygon(1), polygon(2))
                        Else
                            p3 = New Vector3(polygon(closeIndex + increment), polygon(closeIndex + increment + 1), polygon(closeIndex + increment + 2))
                        End If

                        intersectionPoint = Nothing
                        ' Intersects the line through the previously kept point vp and v with the
                        ' line p2-p3. Only the result codes 1 and -2 are acted on below.
                        intersect = TryGetLinesIntersectionPoint(v, vp, p2, p3, False, intersectionPoint)

                        If intersect = 1 Or intersect = -2 Then
                            ' The intersection replaces v only if it lies within tolerance of v.
                            ' Otherwise v is kept as an ordinary vertex.
                            If GetSquaredDistance(v, intersectionPoint) < sqrToleranceDistance Then
                                modifiedPoints.Add(intersectionPoint)
                                If hasNormals Then
                                    normal = New Vector3(polygon(i + 3), polygon(i + 4), polygon(i + 5))
                                    modifiedPoints.Add(normal)
                                End If
                                vp = intersectionPoint
                                ' Jumps past the dent end, so v, the vertices after it and the
                                ' vertex at closeIndex all collapse into the one intersection
                                ' point. For example, with stride 3, i = 6 and closeIndex = 12, i
                                ' becomes 15.
                                i = closeIndex + increment
                            Else
                                modifiedPoints.Add(v)
                                If hasNormals Then modifiedPoints.Add(New Vector3(polygon(i + 3), polygon(i + 4), polygon(i + 5)))
                                vp = v
                                i += increment
                            End If
                        Else
                            modifiedPoints.Add(v)
                            If hasNormals Then modifiedPoints.Add(New Vector3(polygon(i + 3), polygon(i + 4), polygon(i + 5)))
                            vp = v
                            i += increment
                        End If

                        If hasStartIntersection Then Exit While
                    End If
                End While

                ' With stride 3 and 6 vertices (Length 18), plain steps stop at i = 15, so the
                ' last vertex is appended. A cut ending at closeIndex 15 leaves i at 18, and the
                ' last vertex is dropped. After a wrap exit, i is small, so the last vertex is not
                ' appended either.
                If i = polygon.Length - increment Then
                    modifiedPoints.Add(New Vector3(polygon(i), polygon(i + 1), polygon(i + 2)))
                    If hasNormals Then modifiedPoints.Add(New Vector3(polygon(i + 3), polygon(i + 4), polygon(i + 5)))
                End If

                ' Count * 3 because each list entry is one Vector3. With normals, two entries per
                ' vertex give 6 doubles, so 5 vertices make 10 entries and 30 doubles.
                newPolygon = New Double(modifiedPoints.Count * 3 - 1) {}
                i0 = 0
                n = 0

                While n < modifiedPoints.Count
                    point = modifiedPoints.Item(n)
                    newPolygon(i0) = point.X
                    i0 += 1
                    newPolygon(i0) = point.Y
                    i0 += 1
                    newPolygon(i0) = point.Z
                    i0 += 1

                    If hasNormals Then
                        ' n + 1 always exists here, because entries are added in pairs whenever
                        ' hasNormals is set.
                        pointNormal = modifiedPoints.Item(n + 1)
                        newPolygon(i0) = pointNormal.X
                        i0 += 1
                        newPolygon(i0) = pointNormal.Y
                        i0 += 1
                        newPolygon(i0) = pointNormal.Z
                        i0 += 1
                    End If

                    n += pointStep
                End While

                modifiedPolygon = newPolygon
            End If

            Return modifiedPolygon
        End Function

        ''' <summary>
        ''' Walks forward from istart while vertices stay within squaredDistance of pV; that
        ''' argument is already squared. pFound becomes the last such vertex. If the walk reaches
        ''' the end of the array, vertex 0 is also tested and can override pFound. pFound is left
        ''' untouched when the result is False.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function TryGetLastPointWithinDistance(ByVal pV As Object, ByVal poly As Object, ByVal istart As Integer, ByVal dX As Integer, ByVal squaredDistance As Double, ByRef pFound As Vector3) As Boolean
            Dim result As Boolean = False
            Dim index As Integer
            Dim isFound As Boolean
            Dim P As Vector3
            Dim pN As Vector3

            index = istart
            isFound = False

            While index < DirectCast(poly, Array).Length
                P = New Vector3(DirectCast(poly, Double())(index), DirectCast(poly, Double())(index + 1), DirectCast(poly, Double())(index + 2))

                If Not (GetSquaredDistance(pV, P) < squaredDistance) Then Exit While

                pFound = P
                isFound = True
                index += dX
            End While

            If index >= DirectCast(poly, Array).Length Then
                pN = New Vector3(DirectCast(poly, Double())(0), DirectCast(poly, Double())(1), DirectCast(poly, Double())(2))

                If GetSquaredDistance(pV, pN) < squaredDistance Then
                    pFound = pN
                    isFound = True
                End If
            End If

            If isFound Then
                result = True
            Else
                result = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' Finds where a run of vertices close to pV ends. Each vertex within tolerance is recorded
        ''' in intStart if its successor (wrapping to vertex 0) is at least tolerance away. The walk
        ''' stops at the first vertex outside tolerance, so intStart holds the last qualifying index
        ''' of that unbroken run. intStart is untouched when the result is False.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function TryGetDentEndIndex(ByVal pV As Object, ByVal poly As Object, ByVal istart As Integer, ByVal dX As Integer, ByVal tolerance As Double, ByRef intStart As Integer) As Boolean
            Dim result As Boolean = False
            Dim index As Integer
            Dim isFound As Boolean
            Dim squaredDistance As Double
            Dim P As Vector3
            Dim pN As Vector3
            Dim pP As Vector3
            Dim pNext As Vector3

            index = 0
            ' With Length 18 and dX 3, an istart of 15 (the last vertex) is used as given, while
            ' an istart of 18 restarts at vertex 0.
            If istart <= DirectCast(poly, Array).Length - dX Then
                index = istart
            Else
                index = 0
            End If

            isFound = False
            squaredDistance = tolerance * tolerance

            While index < DirectCast(poly, Array).Length
                P = New Vector3(DirectCast(poly, Double())(index), DirectCast(poly, Double())(index + 1), DirectCast(poly, Double())(index + 2))

                If Not (GetSquaredDistance(pV, P) < squaredDistance) Then Exit While

                pN = Nothing
                If index <> DirectCast(poly, Array).Length - dX Then
                    pN = New Vector3(DirectCast(poly, Double())(index + dX), DirectCast(poly, Double())(index + dX + 1), DirectCast(poly, Double())(index + dX + 2))
                Else
                    pN = New Vector3(DirectCast(poly, Double())(0), DirectCast(poly, Double())(1), DirectCast(poly, Double())(2))
                End If

                ' The converted difference is compared with the tolerance itself, not its square.
                If CDbl(pN - P) >= tolerance Then
                    intStart = index
                    isFound = True
                End If

                index += dX
            End While

            ' Reaching the end only triggers a check of vertex 0 against its successor at dX, not
            ' a further walk. A match overrides intStart with 0, which the caller reads as a wrap.
            If index >= DirectCast(poly, Array).Length Then
                pP = New Vector3(DirectCast(poly, Double())(0), DirectCast(poly, Double())(1), DirectCast(poly, Double())(2))
                pNext = New Vector3(DirectCast(poly, Double())(dX + 0), DirectCast(poly, Double())(dX + 1), DirectCast(poly, Double())(dX + 2))

                If GetSquaredDistance(pV, pP) < squaredDistance Then
                    If CDbl(pNext - pP) >= tolerance Then
                        intStart = 0
                        isFound = True
                    End If
                End If
            End If

            If isFound Then
                result = True
            Else
                result = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' Places p along the segment: a sidePro at or below zero gives the distance to point1, a
        ''' sidePro at or above projPU gives the distance to point2, and anything between uses the
        ''' point at fraction sidePro / projPU.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function GetSquaredDistanceToSegment(ByVal point1 As Object, ByVal point2 As Object, ByVal p As Object) As Double
            Dim distance As Double
            Dim v As Vector3
            Dim sidePro As Double
            Dim projPU As Double
            Dim factor As Double
            Dim vProjOnUN As Vector3

            v = point2 - point1
            sidePro = (p - point1) * v

            If sidePro <= 0 Then
                distance = GetSquaredDistance(p, point1)
            Else
                projPU = v * v

                If projPU <= sidePro Then
                    distance = GetSquaredDistance(p, point2)
                Else
                    ' A zero projPU gives factor 0, which resolves to point1.
                    If projPU <> 0.0 Then
                        factor = sidePro / projPU
                    Else
                        factor = 0.0
                    End If

                    vProjOnUN = GetPointOnLine(point1, point2, factor)
                    distance = GetSquaredDistance(p, vProjOnUN)
                End If
            End If

            Return distance
        End Function

        ''' <summary>
        ''' Linear interpolation: an offset of 0 returns vp, 1 returns v and 0.5 the midpoint.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function GetPointOnLine(ByVal vp As Object, ByVal v As Object, ByVal offset As Double) As Vector3
            Return vp + (v - vp) * offset
        End Function

        ''' <summary>
        ''' The subtraction resolves to the Vector3 operator at run time. The difference is
        ''' converted to Double on assignment and then squared.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Function GetSquaredDistance(ByVal v0 As Object, ByVal v1 As Object) As Double
            Dim vectElOff As Double

            vectElOff = v0 - v1
            Return vectElOff * vectElOff
        End Function

        ''' <summary>
        ''' Copies the vertex position into both outputs. The vertex normal is not read.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Shared Sub SetPointsFromVertex(ByVal v3d As Vertex3DWithNormal, ByRef p3D1 As Vector3, ByRef p3D2 As Vector3)
            Dim p3D As Vector3

            p3D = New Vector3(v3d.X, v3d.Y, v3d.Z)
            p3D1 = p3D
            p3D2 = p3D
        End Sub


    End Class

End Namespace
