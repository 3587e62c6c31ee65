Imports System.Collections.Generic
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry


''' <summary>
''' Implements a physical Octree, that contains OctreeNodes
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class Octree

#Region "Variables"
    Protected Friend top As OctreeNode
#End Region

#Region "Constructors"

    Public Sub New(ByVal AABB As AxisAlignedBoundingBox, ByVal maxItems As Integer)
        Dim parentAABB As AxisAlignedBoundingBox
        If (True) Then
            ' The root box is the given box grown by one unit on every side, so X 0 to 10
            ' becomes -1 to 11.
            parentAABB = New AxisAlignedBoundingBox(AABB.XMin - 1, AABB.YMin - 1, AABB.ZMin - 1, AABB.XMax + 1, AABB.YMax + 1, AABB.ZMax + 1)
            ' This constructor passes -1 where the other one passes minSize.
            top = New OctreeNode(parentAABB, maxItems, -1)
        End If

    End Sub

    Public Sub New(AABB As AxisAlignedBoundingBox, maxItems As Integer, minSize As Double)
        Dim parentAABB As AxisAlignedBoundingBox
        parentAABB = New AxisAlignedBoundingBox(AABB.XMin - 1, AABB.YMin - 1, AABB.ZMin - 1, AABB.XMax + 1, AABB.YMax + 1, AABB.ZMax + 1)
        top = New OctreeNode(parentAABB, maxItems, minSize)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Adds a node to the Octree
    ''' </summary>
    ''' <param name="obj">an octree object to add</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddNode(ByVal obj As OctreeObject) As Boolean
        Return top.AddNode(obj)
    End Function

    ''' <summary>
    ''' Removes a node from the Octree
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveNode(ByVal obj As OctreeObject) As OctreeObject
        Return CType(top.RemoveNode(obj), OctreeObject)
    End Function


    ''' <summary>
    ''' Gets all Children within the octree
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetChildren() As List(Of OctreeNode)
        Dim child As New List(Of OctreeNode)
        Control(top, child)
        Return child

    End Function

    ''' <summary>
    ''' Collects leaves depth-first in branch index order; a node with no branch array counts as
    ''' a leaf.
    ''' </summary>
    Private Sub Control(ByVal node As OctreeNode, ByRef nodes As List(Of OctreeNode))

        If node.branch Is Nothing Then
            nodes.Add(node)
        Else
            For i As Integer = 0 To node.branch.Length - 1
                Control(node.branch(i), nodes)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Gets all resultant (i.e. intersected) nodes enclosed by the AABB.
    ''' </summary>
    ''' <param name="AABB">an Axis Aligned Bounding Box</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox) As ArrayList
        Return CType(top.GetNode(AABB), ArrayList)

    End Function

    Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox, nodes As ArrayList) As ArrayList

        If True Then

            '.net4.0 Server GC fails: results.add -> memory overflow -> results is Nothing 
            If (nodes Is Nothing) Then
                ' With no list given, a synchronized list of capacity 10 is created and used
                ' for every query in this call.
                nodes = ArrayList.Synchronized(New ArrayList(10))
            End If

            Dim set0 As AxisAlignedBoundingBox

            ' If XMin exceeds XMax or the X extent is under 0.000001, the box from X = 0 to
            ' XMax (same Y and Z) is queried first. The original box is then queried into the
            ' same list. For example, XMin 350 and XMax 10 first query X 0 to 10.
            If (AABB.XMin > AABB.XMax) OrElse System.Math.Abs(AABB.XMin - AABB.XMax) < 0.000001 Then

                set0 = New AxisAlignedBoundingBox(0.0,
                                 AABB.YMin, AABB.ZMin,
                                 AABB.XMax, AABB.YMax, AABB.ZMax)
                ' The inner query's list is passed to the outer query, so both result sets end
                ' up in one list.
                Return CType(top.GetNode(AABB, CType(top.GetNode(set0, nodes), ArrayList)), ArrayList)

            End If

            Return CType(top.GetNode(AABB, nodes), ArrayList)

        End If

    End Function

    ''' <summary>
    ''' Gets the best fitting node for a triangle containing the point: (x, y, z).
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <param name="z"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNode(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Object
        Return top.GetNode(x, y, z)
    End Function

    Public Function GetNode(ByVal x As Double, ByVal y As Double, ByVal z As Double, withinDistance As Double) As Object

        Return top.GetNode(x, y, z, withinDistance)

    End Function

    Public Function GetNodes(ByVal x As Double, ByVal y As Double, ByVal z As Double, _
                             ByVal radius As Double) As List(Of OctreeObject)

        Return top.GetNodes(x, y, z, radius)

    End Function

    Public Sub Clear()
        ' Only the contents are cleared; the root node and its bounds stay.
        top.Clear()

    End Sub

#End Region

End Class
