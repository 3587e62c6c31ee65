Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

''' <summary>
''' This is where the top node goes.
''' </summary>
<Serializable()>
Public Class Octree

    Protected Friend top As OctreeNode

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Octree" /> class.
    ''' </summary>
    ''' <param name="AABB">The aabb.</param>
    ''' <param name="maxItems">The max number of nodes.</param>
    Public Sub New(AABB As AxisAlignedBoundingBox, maxItems As Integer)
        ' Pads the given box by 1 on every side, so objects touching its faces still fall
        ' inside the root. For example, X 0..10 becomes -1..11.
        Dim a As New AxisAlignedBoundingBox(AABB.XMin - 1, AABB.YMin - 1, AABB.ZMin - 1, AABB.XMax + 1, AABB.YMax + 1, AABB.ZMax + 1)
        ' Passes -1 where the other overload passes minSize.
        top = New OctreeNode(a, maxItems, -1)
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the <see cref="Octree" /> class with a minimum node size.
    ''' </summary>
    ''' <param name="AABB">The aabb.</param>
    ''' <param name="maxItems">The max number of nodes.</param>
    ''' <param name="minSize">The minimum node size.</param>
    Public Sub New(AABB As AxisAlignedBoundingBox, maxItems As Integer, minSize As Double)
        Dim a As New AxisAlignedBoundingBox(AABB.XMin - 1, AABB.YMin - 1, AABB.ZMin - 1, AABB.XMax + 1, AABB.YMax + 1, AABB.ZMax + 1)
        top = New OctreeNode(a, maxItems, minSize)
    End Sub

    ''' <summary>
    ''' Adds the node 'obj' to the Octree.
    ''' </summary>
    ''' <param name="obj">The object.</param>
    Public Function AddNode(obj As OctreeObject) As Boolean
        Return top.AddNode(obj)
    End Function

    ''' <summary>
    ''' Removes the given node from the tree
    ''' </summary>
    ''' <param name="obj">The object.</param>
    Public Function RemoveNode(obj As OctreeObject) As OctreeObject
        ' DirectCast throws InvalidCastException if the node returns anything other than an
        ' OctreeObject. Nothing passes through unchanged.
        Return DirectCast(top.RemoveNode(obj), OctreeObject)
    End Function

    ''' <summary>
    ''' Returns a new list on each call, but the entries are the tree's own node objects.
    ''' </summary>
    Public Function GetChildren() As List(Of OctreeNode)

        Dim t As New List(Of OctreeNode)
        GetChildren(top, t)

        Return t
    End Function

    ''' <summary>
    ''' Collects the leaf nodes below the given node into the given list.
    ''' </summary>
    Private Sub GetChildren(a As OctreeNode, ByRef b As List(Of OctreeNode))
        ' Only leaf nodes are collected, depth first in branch order. A tree that has never
        ' split yields just the top node.
        If a.branch Is Nothing Then
            b.Add(a)
        Else
            For i As Integer = 0 To a.branch.Length - 1

                GetChildren(a.branch(i), b)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gets the node based on the given AABB.
    ''' </summary>
    ''' <param name="AABB">The aabb.</param>
    Public Function GetNode(AABB As AxisAlignedBoundingBox) As ArrayList
        Return top.GetNode(AABB)
    End Function

    ''' <summary>
    ''' Gets the nodes.
    ''' </summary>
    ''' <param name="AABB">The aabb.</param>
    ''' <param name="nodes">The nodes.</param>
    ''' <remarks>Modified to handle axis planner rays.</remarks>
    Public Function GetNode(AABB As AxisAlignedBoundingBox, nodes As ArrayList) As ArrayList
        If nodes Is Nothing Then
            ' A missing list becomes a synchronized ArrayList, and every match from the
            ' queries below goes into that one list.
            nodes = ArrayList.Synchronized(New ArrayList(10))
        End If

        Dim result As ArrayList

        ' For a flat or inverted X extent (XMin greater than XMax, or a width under 1.0E-06),
        ' this first queries a box from x = 0 to XMax and then the original box, both into the
        ' same list. For example, XMin 5 and XMax 5 queries X 0..5 first.
        If AABB.XMin > AABB.XMax OrElse System.Math.Abs(AABB.XMin - AABB.XMax) < 1.0E-06 Then
            Dim t As New AxisAlignedBoundingBox(0, AABB.YMin, AABB.ZMin, AABB.XMax, AABB.YMax, AABB.ZMax)
            result = top.GetNode(AABB, top.GetNode(t, nodes))
        Else
            result = top.GetNode(AABB, nodes)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gets the node.
    ''' </summary>
    ''' <param name="x">The x.</param>
    ''' <param name="y">The y.</param>
    ''' <param name="z">The z.</param>
    Public Function GetNode(x As Double, y As Double, z As Double) As Object
        Return top.GetNode(x, y, z)
    End Function

    ''' <summary>
    ''' Gets the node.
    ''' </summary>
    ''' <param name="x">The x.</param>
    ''' <param name="y">The y.</param>
    ''' <param name="z">The z.</param>
    ''' <param name="withinDistance">The within distance.</param>
    Public Function GetNode(x As Double, y As Double, z As Double, withinDistance As Double) As Object
        Return top.GetNode(x, y, z, withinDistance)
    End Function

    ''' <summary>
    ''' Gets the nodes.
    ''' </summary>
    ''' <param name="x">The x.</param>
    ''' <param name="y">The y.</param>
    ''' <param name="z">The z.</param>
    ''' <param name="radius">The radius.</param>
    Public Function GetNodes(x As Double, y As Double, z As Double, radius As Double) As List(Of OctreeObject)
        Return top.GetNodes(x, y, z, radius)
    End Function

    ''' <summary>
    ''' Clears this instance.
    ''' </summary>
    Public Sub Clear()
        top.Clear()
    End Sub
End Class
