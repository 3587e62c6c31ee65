' Axis-aligned box geometry for an octree. OctreeBox holds six bounds copied from an
' AxisAlignedBoundingBox and answers overlap, point-containment and distance queries against them.
' OctreeLeaf pairs a bounding box with a data-model row as the stored item. The overlap checks
' treat a box as closed at its minimum and open at its maximum, while the point test does the
' reverse, so callers mixing the two must allow for boundary points. Each Single overload of
' within and pointWithinBounds repeats the Double logic, whereas borderDistance narrows Double
' input to Single.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

<Serializable>
Public Class OctreeBox
    Private _xMax As Double
    Private _xMin As Double
    Private _yMax As Double
    Private _yMin As Double
    Private _zMax As Double
    Private _zMin As Double
    Public Property xMax As Double
        Get
            Return _xMax
        End Get
        Set(value As Double)
            _xMax = value
        End Set
    End Property
    Public Property xMin As Double
        Get
            Return _xMin
        End Get
        Set(value As Double)
            _xMin = value
        End Set
    End Property
    Public Property yMax As Double
        Get
            Return _yMax
        End Get
        Set(value As Double)
            _yMax = value
        End Set
    End Property
    Public Property yMin As Double
        Get
            Return _yMin
        End Get
        Set(value As Double)
            _yMin = value
        End Set
    End Property
    Public Property zMax As Double
        Get
            Return _zMax
        End Get
        Set(value As Double)
            _zMax = value
        End Set
    End Property
    Public Property zMin As Double
        Get
            Return _zMin
        End Get
        Set(value As Double)
            _zMin = value
        End Set
    End Property
    ''' <summary>
    ''' Copies the six bounds once; the box does not keep the AxisAlignedBoundingBox itself.
    ''' </summary>
    Sub New(AABB As AxisAlignedBoundingBox)
        xMin = AABB.XMin
        xMax = AABB.XMax
        yMin = AABB.YMin
        yMax = AABB.YMax
        zMin = AABB.ZMin
        zMax = AABB.ZMax
    End Sub
    ''' <summary>
    ''' Forwards the other box's bounds to the Double overload in max-before-min order per axis,
    ''' which matches that overload's parameter list.
    ''' </summary>
    Public Function within(Box As OctreeBox) As Boolean
        Return within(Box.xMax, Box.xMin, Box.yMax, Box.yMin, Box.zMax, Box.zMin)
    End Function
    Public Function within(AABB As AxisAlignedBoundingBox) As Boolean
        ' Per axis, the other box is rejected when it starts at or past this box's maximum, or
        ' ends before this box's minimum. With this x from 0 to 10, an AABB from 10 to 12 fails
        ' because 10 >= 10. One from -2 to 0 passes because 0 < 0 is false. So touching the
        ' minimum face counts as overlap and touching the maximum face does not.
        If AABB.XMin >= xMax OrElse AABB.XMax < xMin Then
            Return False
        End If
        If AABB.YMin >= yMax OrElse AABB.YMax < yMin Then
            Return False
        End If
        If AABB.ZMin >= zMax OrElse AABB.ZMax < zMin Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The parameters shadow the properties, so Me. selects this box's bounds and the bare names
    ''' select the queried box's. The overlap rule is the same as in the AABB overload.
    ''' </summary>
    Public Function within(xMax As Single, xMin As Single, yMax As Single, yMin As Single, zMax As Single, zMin As Single) As Boolean
        ' negative cases ....
        If xMin >= Me.xMax OrElse xMax < Me.xMin Then
            Return False
        End If
        If yMin >= Me.yMax OrElse yMax < Me.yMin Then
            Return False
        End If
        If zMin >= Me.zMax OrElse zMax < Me.zMin Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Double twin of the Single overload; the OctreeBox overload calls this one.
    ''' </summary>
    Public Function within(xMax As Double, xMin As Double, yMax As Double, yMin As Double, zMax As Double, zMin As Double) As Boolean
        ' negative cases ....
        If xMin >= Me.xMax OrElse xMax < Me.xMin Then
            Return False
        End If
        If yMin >= Me.yMax OrElse yMax < Me.yMin Then
            Return False
        End If
        If zMin >= Me.zMax OrElse zMax < Me.zMin Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>returns true if the given point is greater than the minCorner of this Box and smaller or equal to the maxCorner of this Box</summary>
    Public Function pointWithinBounds(x As Single, y As Single, z As Single) As Boolean
        ' Written as Not(<=) rather than >, so a NaN coordinate fails the test. With xMin 0 and
        ' xMax 10, x = 10 is accepted and x = 0 is rejected.
        If Not (x <= xMax) Then
            Return False
        End If
        If Not (x > xMin) Then
            Return False
        End If
        If Not (y <= yMax) Then
            Return False
        End If
        If Not (y > yMin) Then
            Return False
        End If
        If Not (z <= zMax) Then
            Return False
        End If
        If Not (z > zMin) Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>returns true if the given point is greater than the minCorner of this Box and smaller or equal to the maxCorner of this Box</summary>
    Public Function pointWithinBounds(x As Double, y As Double, z As Double) As Boolean
        If Not (x <= xMax) Then
            Return False
        End If
        If Not (x > xMin) Then
            Return False
        End If
        If Not (y <= yMax) Then
            Return False
        End If
        If Not (y > yMin) Then
            Return False
        End If
        If Not (z <= zMax) Then
            Return False
        End If
        If Not (z > zMin) Then
            Return False
        End If

        Return True
    End Function
    ''' <summary>returns the distance of the given point to this Box (0 inside the Box)</summary>
    Public Function borderDistance(x As Single, y As Single, z As Single) As Double
        ' Each axis contributes 0 when the coordinate lies inside its closed range, and otherwise
        ' the gap to the nearer face. The result is the Euclidean length of the three gaps. For a
        ' box spanning 0..10 on every axis and point (13, 5, -4), dx = min(3, 13) = 3, dy = 0 and
        ' dz = min(14, 4) = 4, giving 5.
        Dim dx As Double = 0
        Dim dy As Double = 0
        Dim dz As Double = 0
        If xMin <= x AndAlso x <= xMax Then
            dx = 0
        Else
            dx = System.Math.Min(System.Math.Abs(x - xMax), System.Math.Abs(x - xMin))
        End If
        If yMin <= y AndAlso y <= yMax Then
            dy = 0
        Else
            dy = System.Math.Min(System.Math.Abs(y - yMax), System.Math.Abs(y - yMin))
        End If
        If zMin <= z AndAlso z <= zMax Then
            dz = 0
        Else
            dz = System.Math.Min(System.Math.Abs(z - zMax), System.Math.Abs(z - zMin))
        End If
        Return System.Math.Sqrt(dz * dz + dx * dx + dy * dy)
    End Function
    Public Function borderDistance(x As Double, y As Double, z As Double) As Double
        ' Narrows to Single before measuring, so coordinates beyond Single precision are rounded
        ' first.
        Return borderDistance(CSng(x), CSng(y), CSng(z))
    End Function
End Class
<Serializable>
Public Class OctreeLeaf
    Private _aabb As AxisAlignedBoundingBox
    Private _row As DataModel.Row
    Public ReadOnly Property Row As DataModel.Row
        Get
            Return _row
        End Get
    End Property
    Public Property AABB As AxisAlignedBoundingBox
        Get
            Return _aabb
        End Get
        Set(value As AxisAlignedBoundingBox)
            _aabb = value
        End Set
    End Property
    Sub New(AABB As AxisAlignedBoundingBox, row As DataModel.Row)
        Me.AABB = AABB
        _row = row
    End Sub
    Public Overrides Function GetHashCode() As Integer
        ' Hashes by the row object only, so the box plays no part in the hash.
        Return _row.GetHashCode
    End Function
    ''' <summary>
    ''' Null and non-OctreeLeaf objects are unequal. Otherwise both the box, compared with the
    ''' AxisAlignedBoundingBox &lt;&gt; operator, and the row key must match.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        Dim leaf As OctreeLeaf
        If TypeOf obj Is OctreeLeaf Then
            leaf = CType(obj, OctreeLeaf)
        Else
            Return False
        End If
        If _aabb <> leaf.AABB Then
            Return False
        End If
        If Row.Key <> leaf.Row.Key Then
            Return False
        End If
        Return True
    End Function

End Class
