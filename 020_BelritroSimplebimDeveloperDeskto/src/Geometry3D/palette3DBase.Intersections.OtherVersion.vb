Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

' Members of palette3DBase.Intersections from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    Public Function GetModelRadius() As Double

        ' _BucketManager must be assigned before this call.
        Dim box As AxisAlignedBoundingBox = Me._BucketManager.GetWorldBoundingBox(Me.ToCoordinateTransformation())
        Dim minX_minY_minZ As New Vector3(box.XMin, box.YMin, box.ZMin)
        Dim maxX_maxY_maxZ As New Vector3(box.XMax, box.YMax, box.ZMax)

        ' This is the full diagonal length, not half of it. A box of 3 by 4 by 0 gives 5.
        Return (maxX_maxY_maxZ - (minX_minY_minZ)).Abs

    End Function

End Class
End Namespace
