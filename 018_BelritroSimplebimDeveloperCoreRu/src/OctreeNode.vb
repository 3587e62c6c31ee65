'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
'' File: OctreeNode.vb
'' Description: Implement a Dynamic Octree structure to quickly retrieve Cubes in the workingset
''              given a Query
'' Date: November-2019
'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#Region " Imports "
Imports Belritro.Simplebim.Developer.Core.DataCube
#End Region

''' <summary>
''' A dynamically built Octree Node Structure
''' </summary>
<Serializable()>
Public Class OctreeNode

    ''' <summary>
    ''' Constant for NO minimum octree Node Size
    ''' </summary>
    ''' <remarks></remarks>
    Public Const NO_MIN_SIZE As Single = -1
    ''' <summary>
    ''' Constant default minimum octree Node Size
    ''' </summary>
    ''' <remarks></remarks>
    Public Const DEFAULT_MIN_SIZE As Single = 5


    Protected Friend items As Dictionary(Of OctreeLeaf, Boolean)
    Protected Friend branch As OctreeNode()
    Protected Friend maxItems As Integer
    Protected Friend minSize As Single
    Public bounds As OctreeBox


#Region " Constructors "

    ''' <summary>
    ''' Constructor for new OctreeNode
    ''' </summary>
    ''' <param name="xMax">Maximum X Value</param>
    ''' <param name="xMin">Minimum X Value</param>
    ''' <param name="yMax">Maximum Y Value</param>
    ''' <param name="yMin">Minimum Y Value</param>
    ''' <param name="zMax">Maximum Z Value</param>
    ''' <param name="zMin">Minimum Z Value</param>
    ''' <param name="maximumItems">Maximum amount of items allowed in node before subdivision</param>
    ''' <remarks></remarks>
    Sub New(ByVal xMax As Double, ByVal xMin As Double, _
                    ByVal yMax As Double, ByVal yMin As Double, _
                    ByVal zMax As Double, ByVal zMin As Double, ByVal maximumItems As Integer)
        ' -1 equals NO_MIN_SIZE, so a node built this way splits regardless of its size.
        Me.New(xMax, xMin, yMax, yMin, zMax, zMin, maximumItems, -1)
    End Sub

    ''' <summary>
    ''' Constructor for new OctreeNode
    ''' </summary>
    ''' <param name="AABB">AxisAlignedBoundingBox for the Node</param>
    ''' <param name="maximumItems">Maximum amount of items allowed in node before subdivision</param>
    ''' <remarks></remarks>
    Sub New(ByVal AABB As ReferenceGeometry.AxisAlignedBoundingBox, _
            ByVal maximumItems As Integer)
        ' -1 equals NO_MIN_SIZE, so a node built this way splits regardless of its size.
        Me.New(AABB, maximumItems, -1)
    End Sub

    ''' <summary>
    ''' Constructor for new OctreeNode
    ''' </summary>
    ''' <param name="AABB">AxisAlignedBoundingBox for the Node</param>
    ''' <param name="maximumItems">Maximum amount of items allowed in node before subdivision</param>
    ''' <param name="minimumSize">Minimum node size</param>
    ''' <remarks></remarks>
    Sub New(ByVal AABB As ReferenceGeometry.AxisAlignedBoundingBox, ByVal maximumItems As Integer, ByVal minimumSize As Single)
        bounds = New OctreeBox(AABB)
        maxItems = maximumItems
        minSize = minimumSize
        items = New Dictionary(Of OctreeLeaf, Boolean)
    End Sub

    ''' <summary>
    ''' Constructor for new OctreeNode
    ''' </summary>
    ''' <param name="xMax">Maximum X Value</param>
    ''' <param name="xMin">Minimum X Value</param>
    ''' <param name="yMax">Maximum Y Value</param>
    ''' <param name="yMin">Minimum Y Value</param>
    ''' <param name="zMax">Maximum Z Value</param>
    ''' <param name="zMin">Minimum Z Value</param>
    ''' <param name="maximumItems">Maximum amount of items allowed in node before subdivision</param>
    ''' <param name="minimumSize">Minimum node size</param>
    ''' <remarks></remarks>
    Sub New(ByVal xMax As Double, ByVal xMin As Double, _
                     ByVal yMax As Double, ByVal yMin As Double, _
                     ByVal zMax As Double, ByVal zMin As Double, ByVal maximumItems As Integer, ByVal minimumSize As Single)
        ' Arguments here are given max before min, but the box is built min-first. Swapping
        ' them at a call site silently produces a different box.
        Dim oAABB As ReferenceGeometry.AxisAlignedBoundingBox = New ReferenceGeometry.AxisAlignedBoundingBox(xMin, yMin, zMin, xMax, yMax, zMax)
        bounds = New OctreeBox(oAABB)
        maxItems = maximumItems
        minSize = minimumSize
        items = New Dictionary(Of OctreeLeaf, Boolean)
    End Sub

#End Region

    ''' <summary>
    ''' Check if the Octree Node has branches
    ''' </summary>
    ''' <returns>true if has children, otherwise false</returns>
    ''' <remarks></remarks>
    Public Function hasChildren() As Boolean
        ' branch is either Nothing or a full array of eight children; it is never partly
        ' filled.
        If branch IsNot Nothing Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Subdivide the Octree Node. A Subdivision will only happen if the minimum size is respected
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend Sub split()
        Dim xMid, zMid, yMid As Double
        'Don't subdivide a node in innecessary smaller nodes
        If minSize <> NO_MIN_SIZE Then
            ' A node is not split if any one axis is shorter than minSize. For example, with
            ' minSize 5, a node of 8 x 8 x 4 stays a leaf. Its items then exceed maxItems, and
            ' every later add that lands here tries the split again.
            If System.Math.Abs(bounds.zMax - bounds.zMin) < minSize OrElse _
                System.Math.Abs(bounds.xMax - bounds.xMin) < minSize OrElse _
                System.Math.Abs(bounds.yMax - bounds.yMin) < minSize Then Return
        End If

        ' The midpoint on each axis splits the node into equal halves. For example, zMax 10
        ' and zMin 0 give zMid 5.
        zMid = bounds.zMax - ((bounds.zMax - bounds.zMin) * 0.5)
        xMid = bounds.xMax - ((bounds.xMax - bounds.xMin) * 0.5)
        yMid = bounds.yMax - ((bounds.yMax - bounds.yMin) * 0.5)

        branch = New OctreeNode(7) {}

        ' Children are built with the eight-argument constructor, so each gets both maxItems and
        ' this node's minSize. The size check in each child therefore limits depth.
        ' Index layout: bit 0 set means the upper x half, bit 1 set means the lower z half,
        ' and bit 2 set means the lower y half.
        branch(0) = New OctreeNode(xMid, bounds.xMin, _
                                    bounds.yMax, yMid, _
                                    bounds.zMax, zMid, maxItems, minSize)

        branch(1) = New OctreeNode(bounds.xMax, xMid, _
                                    bounds.yMax, yMid, _
                                    bounds.zMax, zMid, maxItems, minSize)

        branch(2) = New OctreeNode(xMid, bounds.xMin, _
                                    bounds.yMax, yMid, _
                                    zMid, bounds.zMin, maxItems, minSize)

        branch(3) = New OctreeNode(bounds.xMax, xMid, _
                                    bounds.yMax, yMid, _
                                    zMid, bounds.zMin, maxItems, minSize)

        branch(4) = New OctreeNode(xMid, bounds.xMin, _
                                    yMid, bounds.yMin, _
                                    bounds.zMax, zMid, maxItems, minSize)

        branch(5) = New OctreeNode(bounds.xMax, xMid, _
                                    yMid, bounds.yMin, _
                                    bounds.zMax, zMid, maxItems, minSize)

        branch(6) = New OctreeNode(xMid, bounds.xMin, _
                                    yMid, bounds.yMin, _
                                    zMid, bounds.zMin, maxItems, minSize)

        branch(7) = New OctreeNode(bounds.xMax, xMid, _
                                    yMid, bounds.yMin, _
                                    zMid, bounds.zMin, maxItems, minSize)

        ' branch must be assigned before this loop. With branch set, AddNode sends each item
        ' down to the children instead of back into items. An item whose box overlaps several
        ' octants is stored in each of them.
        For Each item As OctreeLeaf In items.Keys
            AddNode(item)
        Next
        ' This node now holds nothing itself; all items live in the leaves below it.
        items.Clear()

    End Sub

    ''' <summary>
    ''' Gets the child node of the point if the child exists.
    ''' </summary>
    ''' <param name="AABB">AxisAlignedBoundingBox to get the nodes in which it fits</param>
    ''' <param name="children">the list of child octrees container to add to</param>
    ''' <remarks></remarks>
    Protected Friend Sub getChildren(ByVal AABB As ReferenceGeometry.AxisAlignedBoundingBox, ByRef children As List(Of OctreeNode))
        ' The list is filled in place. Callers pass an empty list and read the leaves from it
        ' afterwards.
        Dim index, max As Integer
        'Not in this node's bounding box, nothing to add.
        If Not bounds.within(AABB) Then Return
        'This is still technically a leaf node, task is completed.
        If branch Is Nothing Then
            ' Every leaf whose bounds overlap the box is added, not just one. An item can
            ' therefore be stored in several leaves.
            children.Add(Me)
            Return
        End If
        'Not always the leaf node, so recurse until we find it.
        max = branch.Length - 1
        index = 0
        While index <= max
            If branch(index).bounds.within(AABB) Then
                branch(index).getChildren(AABB, children)
            End If
            index = index + 1
        End While
    End Sub

    ''' <summary>
    ''' Add the OctreeNode in the Octree structure
    ''' </summary>
    ''' <param name="AABB">AxisAlignedBoundingBox represents the particular space game object.</param>
    ''' <param name="obj">item represents the Cube or BimElement that's being added to the tree.</param>
    ''' <returns>True if added successfully.</returns>
    ''' <remarks></remarks>
    Public Function AddNode(ByVal AABB As ReferenceGeometry.AxisAlignedBoundingBox, ByVal obj As DataModel.Row) As Boolean
        Return AddNode(New OctreeLeaf(AABB, obj))
    End Function

    ''' <summary>
    ''' Add the OctreeNode in the OctTree structure
    ''' </summary>
    ''' <param name="leaf">OctreeLeaf containing AxisAlignedBoundingBox and obj</param>        
    ''' <returns>True if added successfully.</returns>
    ''' <remarks></remarks>
    Public Function AddNode(leaf As OctreeLeaf) As Boolean
        Dim success As Boolean = False
        Dim children As List(Of OctreeNode)
        'If there are child partitions, the object is inserted into them.
        If branch IsNot Nothing Then
            children = New List(Of OctreeNode)
            getChildren(leaf.AABB, children)

            'Now loop through each child and add it to the children
            For Each child As OctreeNode In children
                If child.AddNode(leaf) Then success = True
            Next
            Return success
        End If

        'Seeing as some algorithms might want to add an object twice, check if THIS node
        'contains it to prevent the duplicates from causing nearby objects to cost more to
        'remove.
        If items.ContainsKey(leaf) Then
            Return True
        End If

        'Add to itself by default
        items.Add(leaf, True)
        ' The split is checked only after the add, so a leaf can briefly hold maxItems + 1
        ' items. If the minimum size blocks the split, it keeps holding them.
        If items.Count > maxItems Then
            split()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Remove OctreeNode from structure
    ''' </summary>        
    ''' <param name="AABB">AxisAlignedBoundingBox represents the particular space game object.</param>
    ''' <param name="obj">item represents the Cube or BimElement that's being removed from the tree.</param>
    ''' <returns>The removed object</returns>
    ''' <remarks></remarks>
    Public Function RemoveNode(ByVal AABB As ReferenceGeometry.AxisAlignedBoundingBox, obj As DataModel.Row) As Object
        Return RemoveNode(New OctreeLeaf(AABB, obj))
    End Function

    ''' <summary>
    ''' Remove OctreeNode from structure
    ''' </summary>        
    ''' <param name="leaf">The leaf to be removed</param>
    ''' <returns>The removed object</returns>
    ''' <remarks></remarks>
    Public Function RemoveNode(leaf As OctreeLeaf) As DataModel.Row
        Dim obj As DataModel.Row
        Dim children As List(Of OctreeNode)

        If branch IsNot Nothing Then
            children = New List(Of OctreeNode)
            getChildren(leaf.AABB, children)

            'loop through the children this object can exist in.
            obj = Nothing
            For Each child As OctreeNode In children
                obj = child.RemoveNode(leaf)
            Next
            ' Nothing is returned when the box overlaps no child leaf.
            Return obj
        End If

        'We don't wanna mess with child-containers so just remove it
        'from this particular node.
        For Each key As OctreeLeaf In items.Keys
            If leaf.Equals(key) Then
                Exit For
            End If
        Next
        ' Dictionary.Remove does nothing when the key is absent. The leaf's row is returned
        ' whether or not it was stored here.
        items.Remove(leaf)
        obj = leaf.Row
        Return obj
    End Function

    ''' <summary>
    ''' Gets and creates a Collection of objects in node that intersects nodes
    ''' </summary>        
    ''' <param name="AABB">AxisAlignedBoundingBox represents the particular space game object.</param>
    ''' <returns>Query.RowCollection</returns>
    ''' <remarks></remarks>
    Public Function GetRows(ByVal AABB As ReferenceGeometry.AxisAlignedBoundingBox) As Query.RowCollection
        ' The result starts as a new collection, so each call returns only the rows for this
        ' query.
        Return GetRows(New OctreeBox(AABB), New Query.RowCollection)
    End Function

    ''' <summary>
    ''' Gets and creates a Collection of OctreeNode in node that intersects nodes
    ''' </summary>
    ''' <param name="AABB">AxisAlignedBoundingBox represents the particular space game object.</param>
    ''' <returns>ArrayList containing OctreeNodes</returns>
    Public Function GetNode(ByVal AABB As ReferenceGeometry.AxisAlignedBoundingBox) As System.Collections.ArrayList
        ' The list starts with capacity 10 and is wrapped with ArrayList.Synchronized.
        Return GetNode(New OctreeBox(AABB), ArrayList.Synchronized(New ArrayList(10)))
    End Function

    ''' <summary>
    ''' Gets and creates a Collection of objects in node that intersects nodes
    ''' </summary>
    ''' <param name="AABB">AxisAlignedBoundingBox represents the particular space game object.</param>
    ''' <param name="nodes">ArrayList of OctreeNodes.</param>
    ''' <returns>ArrayList containing OctreeNodes</returns>
    ''' <remarks></remarks>
    Public Function GetNode(ByVal AABB As ReferenceGeometry.AxisAlignedBoundingBox, ByVal nodes As System.Collections.ArrayList) As System.Collections.ArrayList
        Return GetNode(New OctreeBox(AABB), nodes)
    End Function

    ''' <summary>
    ''' Gets and creates a Collection of OctreeNode in node that intersects nodes
    ''' </summary>
    ''' <param name="rect">OctreeBox represents the particular space game object.</param>
    ''' <param name="nodes">ArrayList of OctreeNode</param>
    ''' <returns>ArrayList containing OctreeNodes</returns>
    ''' <remarks></remarks>
    Public Function GetNode(ByVal rect As OctreeBox, _
                              ByVal nodes As System.Collections.ArrayList) As System.Collections.ArrayList

        Dim max, index As Integer
        'If there are child partitions, we dig deeper in the tree to find the most
        'precise bounds for where this object should be placed for quicker sorts
        'when inserting and searching.
        If branch IsNot Nothing Then
            max = branch.Length - 1
            index = 0
            While index <= max
                ' Only children whose bounds overlap the query are visited. Their results are
                ' appended to the same list.
                If branch(index).bounds.within(rect) Then
                    branch(index).GetNode(rect, nodes)
                End If
                index = index + 1
            End While
            Return nodes
        End If
        'If there are no child partitions, the objects contained in this
        'partition itself are added.
        For Each key As OctreeLeaf In items.Keys
            If (rect.within(key.AABB)) Then
                ' No duplicate check is made here. A row stored in several leaves appears in
                ' the result once per leaf that holds it.
                nodes.Add(key.Row)
            End If
        Next
        Return nodes
    End Function

    ''' <summary>
    ''' Gets and creates a Collection of objects in node that intersects nodes
    ''' </summary>
    ''' <param name="rect">OctreeBox represents the particular space game object.</param>
    ''' <param name="rows">Query.RowCollection of rows (compiled from contained octreeLeaves)</param>
    ''' <returns>Query.RowCollection containing the rows</returns>
    ''' <remarks></remarks>
    Public Function GetRows(ByVal rect As OctreeBox, _
                              ByVal rows As Query.RowCollection) As Query.RowCollection

        Dim max, index As Integer

        If branch IsNot Nothing Then
            max = branch.Length - 1
            index = 0
            While index <= max
                If branch(index).bounds.within(rect) Then
                    branch(index).GetRows(rect, rows)
                End If
                index = index + 1
            End While
            Return rows
        End If

        ' Only leaves reach this point. Branched nodes returned above and hold no items of
        ' their own.
        For Each key As OctreeLeaf In items.Keys
            If (rect.within(key.AABB)) Then
                ' This check is needed because an item that spans octants sits in several
                ' leaves. Without it, the same row would be added once per leaf.
                If (rows.Contains(key.Row)) Then Continue For
                'if it doesn't contain it, add it.
                rows.Add(key.Row)
            End If
        Next

        Return rows
    End Function

    ''' <summary>
    ''' Clean the tree of all data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        Dim i, endIndex As Integer
        ' Clearing keeps bounds, maxItems and minSize, so the node can be refilled as an empty
        ' leaf.
        items.Clear()
        'First the branches are cleared, then the pointers to the branches are removed.
        If branch IsNot Nothing Then
            endIndex = branch.Length - 1
            i = 0
            While i <= endIndex
                ' Each child is cleared before the array is dropped, so nodes still referenced
                ' elsewhere are emptied as well.
                branch(i).Clear()
                i = i + 1
            End While
            branch = Nothing
        End If
    End Sub

#Region " Read-Only Properties "

    ''' <summary>
    ''' Gets the OctreeLeaf items
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NodeItems() As Dictionary(Of OctreeLeaf, Boolean)
        Get
            ' This returns the live dictionary, not a copy. On a branched node it is empty,
            ' because split moved its items to the leaves.
            Return items
        End Get
    End Property

#End Region

End Class
