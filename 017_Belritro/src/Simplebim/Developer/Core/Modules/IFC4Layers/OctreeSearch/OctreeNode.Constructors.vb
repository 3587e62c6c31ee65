Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Simplebim.Developer.Core.Modules.IFC4Layers.OctreeSearch
    ' Missing from the first commit: the two constructors the other OctreeNode constructors, split
    ' and Octree call (bounds, maxItems, minSize and the parent's depth); a node lies one level
    ' below its parent, which the split's depth limit counts.
    Partial Public Class OctreeNode

        Public Sub New(ByVal xMax As Double, ByVal xMin As Double, ByVal yMax As Double, ByVal yMin As Double, ByVal zMax As Double, ByVal zMin As Double,
                       ByVal maximumItems As Integer, ByVal minimumSize As Single, ByVal parentDepth As Integer)
            bounds = New OctreeBox(xMax, xMin, yMax, yMin, zMax, zMin)
            maxItems = maximumItems
            minSize = minimumSize
            depth = parentDepth + 1
            items = New Dictionary(Of OctreeLeaf, Boolean)
        End Sub

        Public Sub New(ByVal AABB As AxisAlignedBoundingBox, ByVal maximumItems As Integer, ByVal minimumSize As Single, ByVal parentDepth As Integer)
            Me.New(AABB.XMax, AABB.XMin, AABB.YMax, AABB.YMin, AABB.ZMax, AABB.ZMin, maximumItems, minimumSize, parentDepth)
        End Sub

    End Class
End Namespace
