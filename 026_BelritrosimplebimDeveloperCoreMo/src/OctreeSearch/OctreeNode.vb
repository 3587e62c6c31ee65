' Stores RowView objects in an octree, keyed by their axis-aligned boxes, so a box query can
' quickly return candidate rows. Each node holds items in a dictionary until their count passes
' maxItems, then splits into eight child boxes and hands its items down through AddNode. On a
' branched node, add, remove and query all use getChildren or the OctreeBox.within test to pick
' the children they descend into. An item can land in several children, so queries can return the
' same row more than once. Every child copies its parent's maxItems and minSize.
Imports System.Math
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace OctreeSearch

    <Serializable()> Public Class OctreeNode
        ''' <summary>
        ''' When minSize equals this value, split skips its size check, so nodes split whenever they
        ''' are over capacity.
        ''' </summary>
        Public Const NO_MIN_SIZE As Single = -1
        Public Const DEFAULT_MIN_SIZE As Single = 5

        Protected Friend items As Dictionary(Of OctreeLeaf, Boolean) 'We don't really need the paired value boolean, but the Dictionary class allows quick lookups based on keys, and we don't need sorted values.
        ''' <summary>
        ''' Nothing marks a leaf node, which keeps its items locally. Otherwise it holds the eight
        ''' children built by split.
        ''' </summary>
        Protected Friend branch() As OctreeNode
        Protected Friend maxItems As Integer
        Protected Friend minSize As Single
        Public bounds As OctreeBox

        ''' <summary>
        ''' The bounds are given max before min on each axis, then passed in min-then-max order to
        ''' the AxisAlignedBoundingBox constructor.
        ''' </summary>
        Public Sub New(ByVal xMax As Double, ByVal xMin As Double, ByVal yMax As Double, ByVal yMin As Double, ByVal zMax As Double, ByVal zMin As Double, ByVal maximumItems As Integer)
            Me.New(xMax, xMin, yMax, yMin, zMax, zMin, maximumItems, NO_MIN_SIZE)
        End Sub


        Public Sub New(ByVal AABB As AxisAlignedBoundingBox, ByVal maximumItems As Integer)
            Me.New(AABB, maximumItems, NO_MIN_SIZE)
        End Sub

        Public Sub New(ByVal AABB As AxisAlignedBoundingBox, ByVal maximumItems As Integer, ByVal minimumSize As Single)
            bounds = New OctreeBox(AABB)
            maxItems = maximumItems
            minSize = minimumSize
            items = New Dictionary(Of OctreeLeaf, Boolean)
        End Sub

        Public Sub New(ByVal xMax As Double, ByVal xMin As Double, ByVal yMax As Double, ByVal yMin As Double, ByVal zMax As Double, ByVal zMin As Double, ByVal maximumItems As Integer, ByVal minimumSize As Single)
            bounds = New OctreeBox(New AxisAlignedBoundingBox(xMin, yMin, zMin, xMax, yMax, zMax))
            maxItems = maximumItems
            minSize = minimumSize
            items = New Dictionary(Of OctreeLeaf, Boolean)
        End Sub

        Public Function hasChildren() As Boolean
            Return Not branch Is Nothing
        End Function

        ''' <summary>
        ''' Splitting is refused only when all three extents are below minSize. With minSize 5, a
        ''' 4x4x4 box stays whole, but a 4x4x6 box still splits.
        ''' </summary>
        Protected Friend Sub split()
            If minSize <> NO_MIN_SIZE Then
                If System.Math.Abs(bounds.zMax - bounds.zMin) < minSize Then
                    If System.Math.Abs(bounds.xMax - bounds.xMin) < minSize AndAlso System.Math.Abs(bounds.yMax - bounds.yMin) < minSize Then
                        Exit Sub
                    End If
                End If
            End If
            ' The midpoint is max minus half the extent. For zMin 0 and zMax 10 this gives 5.
            Dim zMid As Double = bounds.zMax - ((bounds.zMax - bounds.zMin) * 0.5)
            Dim xMid As Double = bounds.xMax - ((bounds.xMax - bounds.xMin) * 0.5)
            Dim yMid As Double = bounds.yMax - ((bounds.yMax - bounds.yMin) * 0.5)
            ' Indices 0 to 3 cover the upper y half and 4 to 7 the lower. Even indices take the
            ' lower x half. Indices 0, 1, 4 and 5 take the upper z half.
            branch = New OctreeNode(7) {}
            branch(0) = New OctreeNode(xMid, bounds.xMin, bounds.yMax, yMid, bounds.zMax, zMid, maxItems, minSize)
            branch(1) = New OctreeNode(bounds.xMax, xMid, bounds.yMax, yMid, bounds.zMax, zMid, maxItems, minSize)
            branch(2) = New OctreeNode(xMid, bounds.xMin, bounds.yMax, yMid, zMid, bounds.zMin, maxItems, minSize)
            branch(3) = New OctreeNode(bounds.xMax, xMid, bounds.yMax, yMid, zMid, bounds.zMin, maxItems, minSize)

            branch(4) = New OctreeNode(xMid, bounds.xMin, yMid, bounds.yMin, bounds.zMax, zMid, maxItems, minSize)
            branch(5) = New OctreeNode(bounds.xMax, xMid, yMid, bounds.yMin, bounds.zMax, zMid, maxItems, minSize)
            branch(6) = New OctreeNode(xMid, bounds.xMin, yMid, bounds.yMin, zMid, bounds.zMin, maxItems, minSize)
            branch(7) = New OctreeNode(bounds.xMax, xMid, yMid, bounds.yMin, zMid, bounds.zMin, maxItems, minSize)

            ' branch is already set here, so AddNode sends each item into the children instead of
            ' back into items. A child that goes over maxItems may split in turn.
            For Each leaf As OctreeLeaf In items.Keys
                AddNode(leaf)
            Next
            ' A branched node keeps no items of its own, so NodeItems is empty after a split.
            items.Clear()
        End Sub

        ''' <summary>
        ''' Collects the leaf nodes below this one whose bounds pass within against AABB. Nothing is
        ''' added if this node's own bounds fail the test.
        ''' </summary>
        Protected Friend Sub getChildren(ByVal AABB As AxisAlignedBoundingBox, ByRef children As List(Of OctreeNode))
            If bounds.within(AABB) Then
                If branch Is Nothing Then
                    children.Add(Me)
                Else
                    For Each quad As OctreeNode In branch
                        If quad.bounds.within(AABB) Then
                            quad.getChildren(AABB, children)
                        End If
                    Next
                End If
            End If
        End Sub

        Public Function AddNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As RowView) As Boolean
            Return AddNode(New OctreeLeaf(AABB, obj))
        End Function


        ''' <summary>
        ''' On a leaf node the result is True even when the key was already present. On a branched
        ''' node it is True only if at least one chosen child accepted the leaf.
        ''' </summary>
        Public Function AddNode(ByVal leaf As OctreeLeaf) As Boolean
            Dim success As Boolean = False
            Dim children As List(Of OctreeNode)
            If branch Is Nothing Then
                If Not items.ContainsKey(leaf) Then
                    items.Add(leaf, True)
                    ' The split happens on the first add past the limit. With maxItems 8, the
                    ' ninth distinct item triggers it.
                    If items.Count > maxItems Then
                        split()
                    End If
                End If
                Return True
            End If
            children = New List(Of OctreeNode)
            getChildren(leaf.AABB, children)
            For Each b As OctreeNode In children
                If b.AddNode(leaf) Then
                    success = True
                    'Don't break here because the node may add to adjacent nodes, obeying the side-touches-inside rule
                End If
            Next
            Return success
        End Function


        ''' <summary>
        ''' Wraps the arguments in a new OctreeLeaf, so a match depends on OctreeLeaf's equality,
        ''' not on object identity.
        ''' </summary>
        Public Function RemoveNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As RowView) As Object
            Return RemoveNode(New OctreeLeaf(AABB, obj))
        End Function

        Public Function RemoveNode(ByVal leaf As OctreeLeaf) As RowView
            If branch Is Nothing Then
                Dim selectedLeaf As OctreeLeaf = Nothing
                For Each ocleaf As OctreeLeaf In items.Keys
                    If leaf.Equals(ocleaf) Then
                        Exit For
                    End If
                Next
                ' Removal uses the dictionary's key equality. leaf.Row is returned whether or not
                ' a key was actually removed.
                items.Remove(leaf)

                Return leaf.Row
            Else
                Dim children As New List(Of OctreeNode)
                getChildren(leaf.AABB, children)
                Dim removedRow As RowView = Nothing
                For Each b As OctreeNode In children
                    Dim node As RowView = b.RemoveNode(leaf)
                    ' Keeps the first non-Nothing row returned, while still removing the leaf from
                    ' every overlapping child.
                    If removedRow Is Nothing Then
                        removedRow = node
                    End If
                Next
                Return removedRow
            End If
        End Function


        Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox) As ArrayList
            ' The default result list is a synchronized ArrayList wrapper, which starts with
            ' capacity 10.
            Return GetNode(New OctreeBox(AABB), ArrayList.Synchronized(New ArrayList(10)))
        End Function

        Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox, ByVal nodes As ArrayList) As ArrayList
            Return GetNode(New OctreeBox(AABB), nodes)
        End Function

        ''' <summary>
        ''' Appends the rows of leaf items whose boxes pass rect.within to the caller's list and
        ''' returns that same list. Rows stored in more than one child are appended once per child.
        ''' </summary>
        Public Function GetNode(ByVal rect As OctreeBox, ByVal nodes As ArrayList) As ArrayList
            If branch Is Nothing Then
                For Each leaf As OctreeLeaf In items.Keys
                    If rect.within(leaf.AABB) Then
                        nodes.Add(leaf.Row)
                    End If
                Next
            Else
                For Each leaf As OctreeNode In branch
                    If leaf.bounds.within(rect) Then
                        leaf.GetNode(rect, nodes) 'Important: Some items may not be included. The octree will return quick matches for items within or overlapping the search rectangle's bounds, but the search isn't 100% accurate.  
                    End If
                Next
            End If
            Return nodes
        End Function

        ''' <summary>
        ''' Empties every descendant and drops the children, leaving this node as an empty leaf with
        ''' unchanged bounds and settings.
        ''' </summary>
        Public Sub Clear()
            items.Clear()
            If branch IsNot Nothing Then
                For i As Integer = 0 To branch.Length - 1
                    branch(i).Clear()
                Next
            End If
            branch = Nothing
        End Sub

        ''' <summary>
        ''' Returns the node's own dictionary, so changes made through it skip the split logic in
        ''' AddNode.
        ''' </summary>
        Public ReadOnly Property NodeItems As Dictionary(Of OctreeLeaf, Boolean)
            Get
                Return items
            End Get
        End Property

    End Class
End Namespace
