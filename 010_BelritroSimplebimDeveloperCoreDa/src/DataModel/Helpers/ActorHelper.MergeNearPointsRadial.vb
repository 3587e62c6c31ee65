' Drops polygon vertices that lie within a radial tolerance of the last kept vertex, carrying each
' vertex's normal along when present. Kept entries go into a list of vectors in order (position,
' then normal). The closing vertex is checked against the first one, and the list is then
' flattened back into a double array.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

#Region "Merge vertices"


#End Region

    ''' <summary>
    ''' With hasNormals each vertex is six doubles (x, y, z, nx, ny, nz); without it, three.
    ''' </summary>
    Public Shared Function MergeNearPointWithinPolygonRadialDistance(ByVal polygon As Double(), ByVal hasNormals As Boolean, ByVal tolerance As Double) As Double()

        ' Squared distances are compared, so no square roots are needed; a tolerance of 0.01 gives
        ' tolSq 0.0001.
        Dim tolSq As Double = tolerance * tolerance

        Dim stride As Integer = 0
        Dim resolution As Integer = 0

        Dim newPolygonP As New List(Of Vector3)

        If hasNormals Then
            stride = 6
            resolution = 2
        Else
            stride = 3
            resolution = 1
        End If

        ' Polygons of three or fewer vertices come back as the same array, unmerged.
        If polygon.Length / stride <= 3 Then
            Return polygon
        End If

        Dim newPointSpacingPrev As New Vector3(polygon(0), polygon(1), polygon(2))
        Dim newPointSpacingFirst As New Vector3(polygon(0), polygon(1), polygon(2))
        newPolygonP.Add(newPointSpacingPrev)

        If hasNormals Then
            Dim newNormalSpacingPrev As New Vector3(polygon(3), polygon(4), polygon(5))
            newPolygonP.Add(newNormalSpacingPrev)
        End If

        Dim newPointSpacingNext As Vector3 = Nothing

        For pti As Integer = stride To polygon.Length - 1 Step stride

            newPointSpacingNext = New Vector3(polygon(pti), _
                                              polygon(pti + 1), _
                                              polygon(pti + 2))

            ' Distance is measured from the last kept vertex, not the previous input vertex, so a
            ' run of close points collapses onto the first of the run.
            If Not newPointSpacingPrev.DistanceSquared(newPointSpacingNext) < tolSq Then

                newPolygonP.Add(newPointSpacingNext)

                If hasNormals Then
                    Dim newNormalSpacingNext As New Vector3(polygon(pti + 3), _
                                                            polygon(pti + 4), _
                                                            polygon(pti + 5))
                    newPolygonP.Add(newNormalSpacingNext)
                End If

                newPointSpacingPrev = newPointSpacingNext

            End If

        Next

        ' If the last kept vertex is near the first, the first is dropped. Its normal at index 1
        ' is removed before its position at index 0 so that the indices do not shift.
        If newPointSpacingPrev.DistanceSquared(newPointSpacingFirst) < tolSq Then
            If hasNormals Then
                newPolygonP.RemoveAt(1)
            End If
            newPolygonP.RemoveAt(0)
        End If

        Dim newPolygon As Double()
        ' Each vector adds three doubles, so the output length is the list count times three.
        ReDim newPolygon(newPolygonP.Count * 3 - 1)

        Dim newPolygonPoints As Integer = 0

        Dim newPositionCurr As Vector3
        Dim newNormalCurr As Vector3

        ' The loop steps over whole vertices: two list entries each with normals, one without.
        For locP As Integer = 0 To newPolygonP.Count - 1 Step resolution

            newPositionCurr = newPolygonP(locP)
            newPolygon(newPolygonPoints) = newPositionCurr.X
            newPolygonPoints += 1
            newPolygon(newPolygonPoints) = newPositionCurr.Y
            newPolygonPoints += 1
            newPolygon(newPolygonPoints) = newPositionCurr.Z
            newPolygonPoints += 1

            If hasNormals Then
                newNormalCurr = newPolygonP(locP + 1)
                newPolygon(newPolygonPoints) = newNormalCurr.X
                newPolygonPoints += 1
                newPolygon(newPolygonPoints) = newNormalCurr.Y
                newPolygonPoints += 1
                newPolygon(newPolygonPoints) = newNormalCurr.Z
                newPolygonPoints += 1
            End If

        Next

        Return newPolygon

    End Function


End Class
End Namespace
