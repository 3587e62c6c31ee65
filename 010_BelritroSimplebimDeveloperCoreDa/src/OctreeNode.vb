Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

''' <summary>
''' A node of the point octree (Octree) that ActorHelper uses to merge vertices: it holds OctreeObjects
''' by their vertex position and splits into eight children when it holds more than its maximum and is
''' still larger than its minimum size. Written from Octree's calls; part 018's OctreeNode is another
''' class (rows by bounding box).
''' </summary>
<Serializable()>
Public Class OctreeNode

    Protected Friend items As New List(Of OctreeObject)
    Protected Friend branch As OctreeNode()
    Protected Friend maxItems As Integer
    Protected Friend minSize As Double
    Public bounds As AxisAlignedBoundingBox

    Public Sub New(AABB As AxisAlignedBoundingBox, maximumItems As Integer, minimumSize As Double)
        bounds = AABB
        maxItems = maximumItems
        minSize = minimumSize
    End Sub

    Private Function Holds(x As Double, y As Double, z As Double) As Boolean
        Return x >= bounds.XMin AndAlso x <= bounds.XMax AndAlso y >= bounds.YMin AndAlso y <= bounds.YMax AndAlso z >= bounds.ZMin AndAlso z <= bounds.ZMax
    End Function

    Private Function Touches(box As AxisAlignedBoundingBox) As Boolean
        Return box.XMin <= bounds.XMax AndAlso box.XMax >= bounds.XMin AndAlso box.YMin <= bounds.YMax AndAlso box.YMax >= bounds.YMin AndAlso box.ZMin <= bounds.ZMax AndAlso box.ZMax >= bounds.ZMin
    End Function

    Private Function ChildFor(x As Double, y As Double, z As Double) As OctreeNode
        For Each child In branch
            If child.Holds(x, y, z) Then Return child
        Next
        Return Nothing
    End Function

    Private Sub Split()
        Dim xm = (bounds.XMin + bounds.XMax) / 2, ym = (bounds.YMin + bounds.YMax) / 2, zm = (bounds.ZMin + bounds.ZMax) / 2
        branch = New OctreeNode(7) {}
        Dim i = 0
        For Each xs In {New Double() {bounds.XMin, xm}, New Double() {xm, bounds.XMax}}
            For Each ys In {New Double() {bounds.YMin, ym}, New Double() {ym, bounds.YMax}}
                For Each zs In {New Double() {bounds.ZMin, zm}, New Double() {zm, bounds.ZMax}}
                    branch(i) = New OctreeNode(New AxisAlignedBoundingBox(xs(0), ys(0), zs(0), xs(1), ys(1), zs(1)), maxItems, minSize)
                    i += 1
                Next
            Next
        Next
        Dim moved = items
        items = New List(Of OctreeObject)
        For Each item In moved
            AddNode(item)
        Next
    End Sub

    ''' <summary>Adds the object at its vertex position; False when the position lies outside this node.</summary>
    Public Function AddNode(obj As OctreeObject) As Boolean
        Dim v = obj.Vertex
        If Not Holds(v.X, v.Y, v.Z) Then Return False
        If branch IsNot Nothing Then Return ChildFor(v.X, v.Y, v.Z).AddNode(obj)
        items.Add(obj)
        If items.Count > maxItems AndAlso (bounds.XMax - bounds.XMin) / 2 >= minSize Then Split()
        Return True
    End Function

    ''' <summary>Removes the object; returns it, or Nothing when this node does not hold it.</summary>
    Public Function RemoveNode(obj As OctreeObject) As Object
        Dim v = obj.Vertex
        If Not Holds(v.X, v.Y, v.Z) Then Return Nothing
        If branch IsNot Nothing Then Return ChildFor(v.X, v.Y, v.Z).RemoveNode(obj)
        Dim i = items.IndexOf(obj)
        If i < 0 Then Return Nothing
        Dim found = items(i)
        items.RemoveAt(i)
        Return found
    End Function

    Public Function GetNode(AABB As AxisAlignedBoundingBox) As ArrayList
        Return GetNode(AABB, New ArrayList())
    End Function

    ''' <summary>Adds to nodes every object whose vertex lies inside the box.</summary>
    Public Function GetNode(AABB As AxisAlignedBoundingBox, nodes As ArrayList) As ArrayList
        If Not Touches(AABB) Then Return nodes
        If branch IsNot Nothing Then
            For Each child In branch
                child.GetNode(AABB, nodes)
            Next
        Else
            For Each item In items
                Dim v = item.Vertex
                If v.X >= AABB.XMin AndAlso v.X <= AABB.XMax AndAlso v.Y >= AABB.YMin AndAlso v.Y <= AABB.YMax AndAlso v.Z >= AABB.ZMin AndAlso v.Z <= AABB.ZMax Then nodes.Add(item)
            Next
        End If
        Return nodes
    End Function

    ''' <summary>The object nearest to the point, or Nothing when the tree is empty.</summary>
    Public Function GetNode(x As Double, y As Double, z As Double) As Object
        Return GetNode(x, y, z, Double.PositiveInfinity)
    End Function

    ''' <summary>The object nearest to the point within the distance, or Nothing.</summary>
    Public Function GetNode(x As Double, y As Double, z As Double, withinDistance As Double) As Object
        Dim nearest As OctreeObject = Nothing
        Dim best = withinDistance
        For Each item In GetNodes(x, y, z, withinDistance)
            Dim d = Distance(item, x, y, z)
            If d <= best Then best = d : nearest = item
        Next
        Return nearest
    End Function

    ''' <summary>Every object whose vertex lies within the radius of the point.</summary>
    Public Function GetNodes(x As Double, y As Double, z As Double, radius As Double) As List(Of OctreeObject)
        Dim result As New List(Of OctreeObject)
        Dim r = If(Double.IsInfinity(radius), Double.MaxValue / 4, radius)
        For Each item As OctreeObject In GetNode(New AxisAlignedBoundingBox(x - r, y - r, z - r, x + r, y + r, z + r))
            If Distance(item, x, y, z) <= radius Then result.Add(item)
        Next
        Return result
    End Function

    Private Shared Function Distance(item As OctreeObject, x As Double, y As Double, z As Double) As Double
        Dim v = item.Vertex
        Return System.Math.Sqrt((v.X - x) ^ 2 + (v.Y - y) ^ 2 + (v.Z - z) ^ 2)
    End Function

    Public Sub Clear()
        items.Clear()
        branch = Nothing
    End Sub

End Class
