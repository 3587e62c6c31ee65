' Tests whether a line segment meets an axis-aligned box for the palette's 3D geometry.
' FindIntersectionLine and GetLineIntersection take a box with lower corner loop_down and upper
' corner loop_up, and a segment from point to sign. They first reject segments that lie wholly
' beyond one face. If not rejected, they return an endpoint inside the box or a crossing on one of
' the six face planes. GetIntersectionFraction computes each plane crossing, and InBox then checks
' that the crossing lies within that face.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements IWithRibbonTab, Belritro.Simplebim.Developer.Core.IWithModuleConfiguration

#Region "Eigenschaften"

#End Region

    ''' <summary>
    ''' dEdgeBegin and dEdgeEnd are the signed offsets of the segment ends from one face plane. A
    ''' crossing exists only when their signs are strictly opposite, so an end lying exactly on the
    ''' plane (product 0) counts as no crossing. The fraction -dEdgeBegin/(dEdgeEnd-dEdgeBegin)
    ''' places the point along the segment: offsets -2 and 6 give 2/8 = 0.25. intersectionPoint is
    ''' written only when True is returned.
    ''' </summary>
    Private Function GetIntersectionFraction(ByVal dEdgeBegin As Double, ByVal dEdgeEnd As Double,
                                     ByVal edgeBegin As Vector3, ByVal edgeEnd As Vector3, ByRef intersectionPoint As Vector3) As Boolean


        If (dEdgeBegin * dEdgeEnd >= 0) Then Return False
        If (dEdgeBegin = dEdgeEnd) Then Return False

        intersectionPoint = edgeBegin + (edgeEnd - edgeBegin) * (-dEdgeBegin / (dEdgeEnd - dEdgeBegin))

        Return True
    End Function

    ''' <summary>
    ''' axis names the face plane the hit lies on (1 for X, 2 for Y, 3 for Z), so only the other two
    ''' coordinates are compared. The comparisons are strict, so a hit on a face edge or corner is
    ''' rejected, and any other axis value yields False.
    ''' </summary>
    Private Function InBox(ByVal hit As Vector3, ByVal boxLoop As Vector3, ByVal boxEnd As Vector3, ByVal axis As Integer) As Boolean
        If ((axis = 1) AndAlso (hit.Z > boxLoop.Z) AndAlso (hit.Z < boxEnd.Z) AndAlso (hit.Y > boxLoop.Y) AndAlso (hit.Y < boxEnd.Y)) Then Return True
        If ((axis = 2) AndAlso (hit.Z > boxLoop.Z) AndAlso (hit.Z < boxEnd.Z) AndAlso (hit.X > boxLoop.X) AndAlso (hit.X < boxEnd.X)) Then Return True
        If ((axis = 3) AndAlso (hit.X > boxLoop.X) AndAlso (hit.X < boxEnd.X) AndAlso (hit.Y > boxLoop.Y) AndAlso (hit.Y < boxEnd.Y)) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' When point is strictly inside the box, point itself is the hit. On False, hit may still hold
    ''' a face crossing that failed InBox.
    ''' </summary>
    Private Function FindIntersectionLine(ByVal loop_down As Vector3, ByVal loop_up As Vector3, ByVal point As Vector3, ByVal sign As Vector3, ByRef hit As Vector3) As Boolean
        ' If both ends are beyond the same face, the segment cannot reach the box, so these six
        ' checks exit before any plane math.
        If (sign.X < loop_down.X AndAlso point.X < loop_down.X) Then Return False
        If (sign.X > loop_up.X AndAlso point.X > loop_up.X) Then Return False
        If (sign.Y < loop_down.Y AndAlso point.Y < loop_down.Y) Then Return False
        If (sign.Y > loop_up.Y AndAlso point.Y > loop_up.Y) Then Return False
        If (sign.Z < loop_down.Z AndAlso point.Z < loop_down.Z) Then Return False
        If (sign.Z > loop_up.Z AndAlso point.Z > loop_up.Z) Then Return False

        If point.X > loop_down.X AndAlso point.X < loop_up.X AndAlso point.Y > loop_down.Y AndAlso point.Y < loop_up.Y AndAlso point.Z > loop_down.Z AndAlso point.Z < loop_up.Z Then
            hit = point
            Return True
        End If

        ' Faces are tried in the order lower X, Y, Z, then upper X, Y, Z, and the first crossing
        ' inside its face is returned. When the segment crosses two faces, this order decides
        ' which one is reported.
        If GetIntersectionFraction(point.X - loop_down.X, sign.X - loop_down.X, point, sign, hit) AndAlso InBox(hit, loop_down, loop_up, 1) Then Return True
        If GetIntersectionFraction(point.Y - loop_down.Y, sign.Y - loop_down.Y, point, sign, hit) AndAlso InBox(hit, loop_down, loop_up, 2) Then Return True
        If GetIntersectionFraction(point.Z - loop_down.Z, sign.Z - loop_down.Z, point, sign, hit) AndAlso InBox(hit, loop_down, loop_up, 3) Then Return True
        If GetIntersectionFraction(point.X - loop_up.X, sign.X - loop_up.X, point, sign, hit) AndAlso InBox(hit, loop_down, loop_up, 1) Then Return True
        If GetIntersectionFraction(point.Y - loop_up.Y, sign.Y - loop_up.Y, point, sign, hit) AndAlso InBox(hit, loop_down, loop_up, 2) Then Return True
        If GetIntersectionFraction(point.Z - loop_up.Z, sign.Z - loop_up.Z, point, sign, hit) AndAlso InBox(hit, loop_down, loop_up, 3) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Same test as FindIntersectionLine, except that sign is accepted when it lies strictly inside
    ''' the box. Upper faces are tried before lower ones, so a segment crossing both an upper and a
    ''' lower face reports the upper crossing. On False, intersectionpoint may hold a rejected
    ''' crossing.
    ''' </summary>
    Private Function GetLineIntersection(ByVal loop_down As Vector3, ByVal loop_up As Vector3, ByVal point As Vector3, ByVal sign As Vector3, ByRef intersectionpoint As Vector3) As Boolean
        If (sign.X < loop_down.X AndAlso point.X < loop_down.X) Then Return False
        If (sign.X > loop_up.X AndAlso point.X > loop_up.X) Then Return False
        If (sign.Y < loop_down.Y AndAlso point.Y < loop_down.Y) Then Return False
        If (sign.Y > loop_up.Y AndAlso point.Y > loop_up.Y) Then Return False
        If (sign.Z < loop_down.Z AndAlso point.Z < loop_down.Z) Then Return False
        If (sign.Z > loop_up.Z AndAlso point.Z > loop_up.Z) Then Return False

        If sign.X > loop_down.X AndAlso sign.X < loop_up.X AndAlso sign.Y > loop_down.Y AndAlso sign.Y < loop_up.Y AndAlso sign.Z > loop_down.Z AndAlso sign.Z < loop_up.Z Then
            intersectionpoint = sign
            Return True
        End If

        ' The offsets still use point as the segment start, so each crossing is measured from
        ' point even though sign is checked first.
        If GetIntersectionFraction(point.X - loop_up.X, sign.X - loop_up.X, point, sign, intersectionpoint) AndAlso InBox(intersectionpoint, loop_down, loop_up, 1) Then Return True
        If GetIntersectionFraction(point.Y - loop_up.Y, sign.Y - loop_up.Y, point, sign, intersectionpoint) AndAlso InBox(intersectionpoint, loop_down, loop_up, 2) Then Return True
        If GetIntersectionFraction(point.Z - loop_up.Z, sign.Z - loop_up.Z, point, sign, intersectionpoint) AndAlso InBox(intersectionpoint, loop_down, loop_up, 3) Then Return True
        If GetIntersectionFraction(point.X - loop_down.X, sign.X - loop_down.X, point, sign, intersectionpoint) AndAlso InBox(intersectionpoint, loop_down, loop_up, 1) Then Return True
        If GetIntersectionFraction(point.Y - loop_down.Y, sign.Y - loop_down.Y, point, sign, intersectionpoint) AndAlso InBox(intersectionpoint, loop_down, loop_up, 2) Then Return True
        If GetIntersectionFraction(point.Z - loop_down.Z, sign.Z - loop_down.Z, point, sign, intersectionpoint) AndAlso InBox(intersectionpoint, loop_down, loop_up, 3) Then Return True

        Return False
    End Function



End Class

End Namespace
