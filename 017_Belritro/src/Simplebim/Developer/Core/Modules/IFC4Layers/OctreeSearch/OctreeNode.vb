' Builds a spatial index of rows keyed by axis aligned bounding boxes, as a tree of nodes that
' each cover a box region. Leaves are kept in the items dictionary of childless nodes. When a node
' holds more than maxItems, it splits into eight half-sized children and pushes its leaves down
' through AddNode. Insertion, removal and queries all descend only into children whose bounds
' overlap the given box, so a leaf spanning a split plane is stored in every child it touches.
' GetNode may therefore return a row more than once, while GetRows skips rows it has already
' collected.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Simplebim.Developer.Core.Modules.IFC4Layers.OctreeSearch
<Serializable()> _
Partial Public Class OctreeNode

    ''                   (3)---------(7)
    ''                  / |         / |
    ''                 /  |        /  |
    ''               (1)---------(5) |
    ''                |  (2)------|-(6)
    ''                |  /        |  /
    ''                | /         | /
    ''               (0)---------(4) 

#Region " Public "

    ''' <summary>
    ''' Bounds of this node.
    ''' </summary>
    Public bounds As OctreeBox

    Public Sub New( _
    ByVal xMax As Double, _
    ByVal xMin As Double, _
    ByVal yMax As Double, _
    ByVal yMin As Double, _
    ByVal zMax As Double, _
    ByVal zMin As Double, _
    ByVal maximumItems As Integer, _
    ByVal parentDepth As Integer)
        ' Forwards NO_MIN_SIZE, so a node built this way splits on item count and the depth limit
        ' alone, whatever its extent.
        Me.New(xMax, xMin, yMax, yMin, zMax, zMin, maximumItems, NO_MIN_SIZE, parentDepth)
    End Sub

    Public Sub New(ByVal AABB As AxisAlignedBoundingBox, ByVal maximumItems As Integer, ByVal parentDepth As Integer)
        Me.New(AABB, maximumItems, NO_MIN_SIZE, parentDepth)
    End Sub

#End Region

#Region " Class "

#Region " Variables "

    ''' <summary>
    ''' Value of minSize that turns off the minimum size check when splitting.
    ''' </summary>
    Public Const NO_MIN_SIZE As Single = -1
    Public Const DEFAULT_MIN_SIZE As Single = 5
    ''' <summary>
    ''' Splitting stops once depth + 1 reaches this limit, and AddNode then lets a node keep more
    ''' than maxItems leaves.
    ''' </summary>
    Public Const DEFAULT_MAX_DEPTH As Integer = 50
    ''' <summary>
    ''' items holds the leaves stored in this node.
    ''' </summary>
    Protected Friend items As Dictionary(Of OctreeLeaf, Boolean)
    ''' <summary>
    ''' List of child nodes.
    ''' </summary>
    Protected Friend branch As OctreeNode()
    ''' <summary>
    ''' The maximum items a node can have before splitting.
    ''' </summary>
    Protected Friend maxItems As Integer
    ''' <summary>
    ''' minSize is the smallest extent a node may have and still be split.
    ''' </summary>
    Protected Friend minSize As Single
    ''' <summary>
    ''' depth is the number of level that is away from the root level.
    ''' </summary>
    Protected Friend depth As Integer

#End Region

    ''' <summary>
    ''' Returns the live dictionary, not a copy; it is empty on any node that has split.
    ''' </summary>
    Public ReadOnly Property NodeItems() As Dictionary(Of OctreeLeaf, Boolean)
        Get
            Return items
        End Get
    End Property
    Public Function hasChildren() As Boolean
        If branch Is Nothing Then Return False
        Return True
    End Function
    Protected Friend Sub split()
        ' An extent below minSize on any axis cancels the split and leaves the leaves in this
        ' node; for example, with minSize 5 a node 4 wide in x never splits.
        If minSize <> NO_MIN_SIZE Then
            If System.Math.Abs(bounds.xMax - bounds.xMin) < minSize Then
                Return
            End If
            If System.Math.Abs(bounds.zMax - bounds.zMin) < minSize Then
                Return
            End If
            If System.Math.Abs(bounds.yMax - bounds.yMin) < minSize Then
                Return
            End If
        End If
        ' Midpoint of each axis: for x from 0 to 10, xHalf = 10 - 10 * 0.5 = 5.
        Dim xHalf As Double = bounds.xMax - (bounds.xMax - bounds.xMin) * 0.5
        Dim zHalf As Double = bounds.zMax - (bounds.zMax - bounds.zMin) * 0.5
        Dim yHalf As Double = bounds.yMax - (bounds.yMax - bounds.yMin) * 0.5
        ' Even indices take the lower x half and odd indices the upper; 0 to 3 take the upper y
        ' half; 0, 1, 4 and 5 take the upper z half. Each child receives this node's depth as
        ' parentDepth.
        branch = New OctreeNode(7) {}
        branch(0) = New OctreeNode(xHalf, bounds.xMin, bounds.yMax, yHalf, bounds.zMax, zHalf, maxItems, minSize, depth)
        branch(1) = New OctreeNode(bounds.xMax, xHalf, bounds.yMax, yHalf, bounds.zMax, zHalf, maxItems, minSize, depth)
        branch(2) = New OctreeNode(xHalf, bounds.xMin, bounds.yMax, yHalf, zHalf, bounds.zMin, maxItems, minSize, depth)
        branch(3) = New OctreeNode(bounds.xMax, xHalf, bounds.yMax, yHalf, zHalf, bounds.zMin, maxItems, minSize, depth)
        branch(4) = New OctreeNode(xHalf, bounds.xMin, yHalf, bounds.yMin, bounds.zMax, zHalf, maxItems, minSize, depth)
        branch(5) = New OctreeNode(bounds.xMax, xHalf, yHalf, bounds.yMin, bounds.zMax, zHalf, maxItems, minSize, depth)
        branch(6) = New OctreeNode(xHalf, bounds.xMin, yHalf, bounds.yMin, zHalf, bounds.zMin, maxItems, minSize, depth)
        branch(7) = New OctreeNode(bounds.xMax, xHalf, yHalf, bounds.yMin, zHalf, bounds.zMin, maxItems, minSize, depth)
        ' branch is already set, so AddNode routes each existing leaf into the overlapping
        ' children before items is emptied.
        For Each _row As OctreeLeaf In items.Keys
            AddNode(_row)
        Next
        items.Clear()
    End Sub
    Protected Friend Sub getChildren(ByVal AABB As AxisAlignedBoundingBox, ByRef children As List(Of OctreeNode))
        ' within is an overlap test with inclusive edges, so a box that only touches a child's
        ' face still reaches that child.
        If bounds.within(AABB) Then
            ' Only childless nodes are collected, because those are where leaves are stored.
            If branch Is Nothing Then children.Add(Me) : Return
            For i As Integer = 0 To branch.Length - 1
                If branch(i).bounds.within(AABB) Then
                    branch(i).getChildren(AABB, children)
                End If
            Next
        End If
    End Sub
    Public Function AddNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As RowView) As Boolean
        Return AddNode(New OctreeLeaf(AABB, obj))
    End Function
    Public Function AddNode(ByVal leaf As OctreeLeaf) As Boolean
        If branch Is Nothing Then
            ' add node into node
            If Not items.ContainsKey(leaf) Then
                items.Add(leaf, True)
                ' A duplicate leaf is not added again but still returns True; with maxItems 4, for
                ' example, the fifth distinct leaf triggers split.
                If items.Count > maxItems Then
                    If depth + 1 < DEFAULT_MAX_DEPTH Then
                        split()
                    End If
                End If
            End If

            Return True
        Else
            ' add node into child node
            Dim _children As New List(Of OctreeNode)
            ' The leaf goes into every overlapping childless descendant, so False comes back only
            ' when no child overlaps its box.
            getChildren(leaf.AABB, _children)
            Dim _added As Boolean = False
            For Each child As OctreeNode In _children
                If child.AddNode(leaf) = True Then
                    _added = True
                    Continue For
                End If
            Next
            Return _added
        End If
    End Function
    Public Function RemoveNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As RowView) As Object
        Return RemoveNode(New OctreeLeaf(AABB, obj))
    End Function
    Public Function RemoveNode(ByVal leaf As OctreeLeaf) As RowView
        If branch Is Nothing Then
            For Each _leaf As OctreeLeaf In items.Keys
                If leaf.Equals(_leaf) Then
                    Exit For
                End If
            Next
            ' Remove on a key that is absent does nothing, and the row of the given leaf is
            ' returned either way.
            items.Remove(leaf)
            Return leaf.Row
        Else
            Dim _children As New List(Of OctreeNode)
            ' Removal runs in each overlapping leaf node, matching how AddNode stored the leaf;
            ' the result is the last child's return, or Nothing when no child overlaps.
            getChildren(leaf.AABB, _children)
            Dim _removed As RowView = Nothing
            For Each child As OctreeNode In _children
                _removed = child.RemoveNode(leaf)
            Next
            Return _removed
        End If
    End Function
    Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox) As ArrayList
        ' The default result list is a synchronized ArrayList with an initial capacity of 10.
        Return GetNode(New OctreeBox(AABB), System.Collections.ArrayList.Synchronized(New System.Collections.ArrayList(10)))
    End Function
    Public Function GetRows(ByVal AABB As AxisAlignedBoundingBox) As RowViewCollection
        Return GetRows(New OctreeBox(AABB), New RowViewCollection)
    End Function
    Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox, ByVal nodes As ArrayList) As ArrayList
        Return GetNode(New OctreeBox(AABB), nodes)
    End Function
    Public Function GetNode(ByVal rect As OctreeBox, ByVal nodes As ArrayList) As ArrayList
        ' if tree does not contain children
        If branch Is Nothing Then
            For Each _leaf As OctreeLeaf In items.Keys
                ' There is no duplicate check here, so a row stored in several nodes is added once
                ' per node visited.
                If rect.within(_leaf.AABB) Then
                    nodes.Add(_leaf.Row)
                End If
            Next
        Else
            For i As Integer = 0 To branch.Length - 1
                If branch(i).bounds.within(rect) Then
                    branch(i).GetNode(rect, nodes)
                End If
            Next
        End If
        Return nodes
    End Function
    Public Function GetRows(ByVal rect As OctreeBox, ByVal rows As RowViewCollection) As RowViewCollection
        ' if tree does not contain children
        If branch Is Nothing Then
            ' this might not be thread safe
            For Each _leaf As OctreeLeaf In items.Keys
                ' The Contains check keeps a row stored in several nodes from being returned
                ' twice.
                If rect.within(_leaf.AABB) AndAlso Not rows.Contains(_leaf.Row) Then
                    rows.Add(_leaf.Row)
                End If
            Next
        Else
            For i As Integer = 0 To branch.Length - 1
                If branch(i).bounds.within(rect) Then
                    branch(i).GetRows(rect, rows)
                End If
            Next
        End If
        Return rows
    End Function
    Public Sub Clear()
        ' Children are cleared first and then dropped, leaving this node childless and empty so
        ' AddNode stores directly into items again.
        If branch IsNot Nothing Then
            For i As Integer = 0 To branch.Length - 1
                branch(i).Clear()
            Next
            branch = Nothing
        End If
        items.Clear()
    End Sub

#End Region

#Region " Private functions "
#End Region

End Class
End Namespace
