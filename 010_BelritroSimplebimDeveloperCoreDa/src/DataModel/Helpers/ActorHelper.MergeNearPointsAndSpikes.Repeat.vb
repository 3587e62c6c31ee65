Imports System.Runtime.CompilerServices

Imports Belritro.simplebim.Developer.Core.Math
Imports Double2D = Belritro.simplebim.Developer.Core.Math.Double.Vector2
Imports Double3D = Belritro.simplebim.Developer.Core.Math.Double.Vector3
Imports Float2D = Belritro.simplebim.Developer.Core.Math.Single.Vector2
Imports Float3D = Belritro.simplebim.Developer.Core.Math.Single.Vector3
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Geometry.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper
#Region "Helper functions for paths in 3D space."
    ''' <summary>
    ''' Merges neighbouring nodes with perpendicular distance less than given tolerance value.
    ''' Useful for noise reduction of polygons from, for instance, original IFC, stp or other 3D file.
    ''' </summary>
    ''' <param name="polygon">polygon as from <see cref="Geometry.Double.Polygon.Path"/></param>
    ''' <param name="hasNormals">whether the path has normals</param>
    ''' <param name="tolerance">tolerance distance</param>
    ''' <returns>double array</returns>
    ''' <remarks>Input polygon is NOT expected to come with repeated first node.</remarks>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function MergeNearPointsWithinPolygonPerpendicularDistance(polygon As Double(), hasNormals As Boolean, tolerance As Double) As Double()
        Dim i As Integer 'vertex index in polygon.
        Dim b As Integer 'index in result array.
        Dim c As Integer 'index in collection.
        Dim step1 As Integer 'vertices increment index
        Dim v As Integer 'collection increment per node.
        Dim pp0 As Double3D
        Dim pp1 As Double3D
        Dim pp2 As Double3D
        Dim firstPoint As Double3D
        Dim secondPoint As Double3D
        Dim simpPoly As Double()
        Dim simpPoly1 As List(Of Double3D)
        Dim tolSq As Double
        Dim firstNormal As Double3D
        Dim nodeNormal As Double3D
        Dim lastNormal As Double3D
        Dim p As Double3D 'point from collection
        Dim n As Double3D 'normal from collection

        ' Squaring ignores the sign of tolerance and avoids a square root. The test is strict, so
        ' a zero tolerance merges nothing.
        tolSq = tolerance * tolerance
        step1 = 0
        v = 0
        simpPoly1 = New List(Of Double3D)
        If hasNormals Then
            step1 = 6
            v = 2
        Else
            step1 = 3
            v = 1
        End If

        ' Three or fewer nodes are returned as the same array instance, not a copy. Division is
        ' floating, so 18 doubles with normals count as 3 nodes.
        If polygon.Length / step1 <= 3 Then Return polygon '>>>

        pp0 = New Double3D(polygon(0), polygon(1), polygon(2))
        firstPoint = New Double3D(polygon(0), polygon(1), polygon(2))
        secondPoint = Nothing
        If hasNormals Then
            secondPoint = New Double3D(polygon(6), polygon(7), polygon(8))
        Else
            secondPoint = New Double3D(polygon(3), polygon(4), polygon(5))
        End If

        simpPoly1.Add(pp0)
        If hasNormals Then
            firstNormal = New Double3D(polygon(3), polygon(4), polygon(5))
            simpPoly1.Add(firstNormal)
        End If

        i = step1
        pp1 = Nothing
        pp2 = Nothing
        ' pp1 runs over nodes 1 to N-2 and pp2 is the node after it. pp0 is the last kept node,
        ' not the original neighbour, so consecutive merges are measured from one anchor.
        Do While i < polygon.Length - step1
            pp1 = New Double3D(polygon(i), polygon(i + 1), polygon(i + 2))
            pp2 = New Double3D(polygon(i + step1), polygon(i + step1 + 1), polygon(i + step1 + 2))
            If PerpendicularDistanceSquared(pp0, pp2, pp1) < tolSq Then
                i += step1
            Else
                simpPoly1.Add(pp1)
                If hasNormals Then
                    nodeNormal = New Double3D(polygon(i + 3), polygon(i + 4), polygon(i + 5))
                    simpPoly1.Add(nodeNormal)
                End If
                ' Only a kept node becomes the new anchor.
                pp0 = pp1
                i += step1
            End If
        Loop

        ' After the loop pp2 holds the last node. It is checked against the closing edge back to
        ' the first node, because the input does not repeat it.
        If PerpendicularDistanceSquared(pp0, firstPoint, pp2) >= tolSq Then
            simpPoly1.Add(pp2)
            If hasNormals Then
                ' With normals the last node's normal fills the final three doubles of the input.
                lastNormal = New Double3D(polygon(polygon.Length - step1 + 3), polygon(polygon.Length - step1 + 4), polygon(polygon.Length - step1 + 5))
                simpPoly1.Add(lastNormal)
            End If
            pp0 = pp2
        End If

        ' The first node is tested last, against the line from the last kept node to the original
        ' second node, even if that node was merged away.
        If PerpendicularDistanceSquared(pp0, secondPoint, firstPoint) < tolSq Then
            ' The first normal sits at index 1. It is removed before index 0 so the shift does not
            ' drop the wrong item.
            If hasNormals Then simpPoly1.RemoveAt(1)
            simpPoly1.RemoveAt(0)
        End If

        ' Normals are separate list items, so Count * 3 is the total number of doubles. For
        ' example, 4 kept nodes with normals give 8 items and 24 doubles.
        ReDim simpPoly((simpPoly1.Count * 3) - 1)
        b = 0
        c = 0
        Do While c < simpPoly1.Count
            p = simpPoly1(c)
            simpPoly(b) = p.X
            b += 1
            simpPoly(b) = p.Y
            b += 1
            simpPoly(b) = p.Z
            b += 1
            If hasNormals Then
                n = simpPoly1(c + 1)
                simpPoly(b) = n.X
                b += 1
                simpPoly(b) = n.Y
                b += 1
                simpPoly(b) = n.Z
                b += 1
            End If
            ' v steps over the normal paired with each point.
            c += v
        Loop

        Return simpPoly
    End Function

    ''' <summary>
    ''' Shape optimization for polygons from, for instance, original IFC, stp file or similar.
    ''' </summary>
    ''' <param name="polygon">polygon as from <see cref="Geometry.Double.Polygon.Path"/></param>
    ''' <param name="hasNormals">whether the path has normals</param>
    ''' <param name="toleranceInRadians">tolerance angle in radians. Nodes with bending angle smaller than tolerance will be removed (considered spikes).</param>
    ''' <returns>double array</returns>
    ''' <remarks>Input polygon is expected to come without repeated last node.</remarks>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function RemoveSpikesWithinPolygon(polygon As Double(), hasNormals As Boolean, toleranceInRadians As Double) As Double()
        Dim i As Integer 'vertex index in polygon.
        Dim b As Integer 'index in result array.
        Dim c As Integer 'index in collection.
        Dim j As Integer 'vertices increment index
        Dim v As Integer 'number of collection items per node.
        Dim firstPoint As Double3D
        Dim secondPoint As Double3D
        Dim vn1 As Double3D 'last kept node
        Dim vn2 As Double3D 'current node
        Dim vn3 As Double3D 'next node
        Dim vn As Double3D 'incoming direction
        Dim vnn As Double3D 'outgoing direction
        Dim normalVectorA As Double3D
        Dim normalVectorB As Double3D
        Dim normalVector As Double3D
        Dim simpPoly1 As List(Of Double3D)
        Dim simpPoly2 As Double()
        Dim p As Double3D 'point from collection
        Dim n As Double3D 'normal from collection

        j = 0
        v = 0
        simpPoly1 = New List(Of Double3D)
        If hasNormals Then
            j = 6
            v = 2
        Else
            j = 3
            v = 1
        End If

        If polygon.Length / j <= 3 Then Return polygon '>>>

        vn1 = New Double3D(polygon(0), polygon(1), polygon(2))
        firstPoint = New Double3D(polygon(0), polygon(1), polygon(2))
        secondPoint = Nothing
        If hasNormals Then
            secondPoint = New Double3D(polygon(6), polygon(7), polygon(8))
        Else
            secondPoint = New Double3D(polygon(3), polygon(4), polygon(5))
        End If

        simpPoly1.Add(vn1)
        If hasNormals Then
            normalVectorA = New Double3D(polygon(3), polygon(4), polygon(5))
            simpPoly1.Add(normalVectorA)
        End If

        i = j
        vn2 = Nothing
        vn3 = Nothing
        Do While i < polygon.Length - j
            vn2 = New Double3D(polygon(i), polygon(i + 1), polygon(i + 2))
            vn3 = New Double3D(polygon(i + j), polygon(i + j + 1), polygon(i + j + 2))
            vn = vn2 - vn1
            vnn = vn3 - vn2
            vn = Double3D.Normalize(vn)
            vnn = Double3D.Normalize(vnn)
            ' This is the turn between the incoming and outgoing unit directions. A node turning
            ' less than the tolerance is dropped, and one exactly at the tolerance is kept.
            If AngleBetween(vn, vnn) < toleranceInRadians Then
                i += j
            Else
                simpPoly1.Add(vn2)
                If hasNormals Then
                    normalVectorB = New Double3D(polygon(i + 3), polygon(i + 4), polygon(i + 5))
                    simpPoly1.Add(normalVectorB)
                End If
                vn1 = vn2
                i += j
            End If
        Loop

        ' vn2 and vn3 are left from the final iteration. The last node is tested with its turn
        ' toward the first node.
        vn = vn3 - vn1
        vnn = firstPoint - vn3
        vn = Double3D.Normalize(vn)
        vnn = Double3D.Normalize(vnn)
        If AngleBetween(vn, vnn) >= toleranceInRadians Then
            simpPoly1.Add(vn3)
            If hasNormals Then
                normalVector = New Double3D(polygon(polygon.Length - j + 3), polygon(polygon.Length - j + 4), polygon(polygon.Length - j + 5))
                simpPoly1.Add(normalVector)
            End If
            vn1 = vn3
        End If

        ' The first node's turn uses the last kept node and the original second node.
        vn = firstPoint - vn1
        vnn = secondPoint - firstPoint
        vn = Double3D.Normalize(vn)
        vnn = Double3D.Normalize(vnn)
        If AngleBetween(vn, vnn) < toleranceInRadians Then
            ' Remove the normal before the point, because index 0 shifts.
            If hasNormals Then simpPoly1.RemoveAt(1)
            simpPoly1.RemoveAt(0)
        End If

        ' Count * 3 gives the double count here too, normals included.
        ReDim simpPoly2((simpPoly1.Count * 3) - 1)
        b = 0
        c = 0
        Do While c < simpPoly1.Count
            p = simpPoly1(c)
            simpPoly2(b) = p.X
            b += 1
            simpPoly2(b) = p.Y
            b += 1
            simpPoly2(b) = p.Z
            b += 1
            If hasNormals Then
                n = simpPoly1(c + 1)
                simpPoly2(b) = n.X
                b += 1
                simpPoly2(b) = n.Y
                b += 1
                simpPoly2(b) = n.Z
                b += 1
            End If
            c += v
        Loop

        Return simpPoly2
    End Function

#End Region
End Class
End Namespace
