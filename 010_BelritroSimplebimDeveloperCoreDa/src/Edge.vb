Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

''' <summary>
''' Structure to hold and process an edge
''' </summary>
Public Class Edge
    Implements IComparable(Of Edge)
    Implements IEquatable(Of Edge)

    ''' <summary>
    ''' Points are stored as plain Vertex3D even when the edge is built from Vertex3DWithNormal,
    ''' so normals are dropped.
    ''' </summary>
    Private _point1 As Vertex3D
    Private _point2 As Vertex3D
    Private _hashCode As Integer

    ''' <summary>
    ''' Creates a new edge
    ''' </summary>
    ''' <param name="point1">Point 1 of the edge to create</param>
    ''' <param name="point2">Point 2 of the edge to create</param>
    Public Sub New(point1 As Vertex3D, point2 As Vertex3D)
        _point1 = point1
        _point2 = point2

        ' XOR makes the hash independent of point order, matching Equals, which accepts the
        ' points either way round. The hash is fixed here, and the Point1 and Point2 setters
        ' do not update it.
        _hashCode = point1.GetHashCode() Xor point2.GetHashCode()
    End Sub

    ''' <summary>
    ''' Creates a new edge
    ''' </summary>
    ''' <param name="point1">Point 1 of the edge to create</param>
    ''' <param name="point2">Point 2 of the edge to create</param>
    Public Sub New(point1 As Vertex3DWithNormal, point2 As Vertex3DWithNormal)
        _point1 = New Vertex3D(point1.X, point1.Y, point1.Z)
        _point2 = New Vertex3D(point2.X, point2.Y, point2.Z)

        ' The hash is taken from the Vertex3DWithNormal arguments, not from the Vertex3D
        ' copies stored above.
        _hashCode = point1.GetHashCode() Xor point2.GetHashCode()
    End Sub

    Public Property Point1() As Vertex3D
        Get
            Return _point1
        End Get
        Set(ByVal value As Vertex3D)
            _point1 = value
        End Set
    End Property

    Public Property Point2() As Vertex3D
        Get
            Return _point2
        End Get
        Set(ByVal value As Vertex3D)
            _point2 = value
        End Set
    End Property

    ''' <summary>
    ''' This is so that when the same edge is used in another triangle,  they have the same hash 
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return _hashCode
    End Function

    Public Function CompareTo(other As Edge) As Integer Implements IComparable(Of Edge).CompareTo

        ' Edges with the same points in either order compare as 0.
        If Equals(other) Then
            Return 0
        End If

        Dim point1 As Vertex3D = Me.Point1
        If Not LessThan(Me.Point1, Me.Point2) Then
            point1 = Me.Point2
        End If

        Dim point2 As Vertex3D = other.Point1
        If Not LessThan(other.Point1, other.Point2) Then
            point2 = other.Point2
        End If

        If LessThan(point1, point2) Then
            Return -1
        End If
        If LessThan(point2, point1) Then
            Return 1
        End If

        ' Same lowest point: order by the other point of each edge.
        Dim far1 As Vertex3D = If(LessThan(Me.Point1, Me.Point2), Me.Point2, Me.Point1)
        Dim far2 As Vertex3D = If(LessThan(other.Point1, other.Point2), other.Point2, other.Point1)
        If LessThan(far1, far2) Then
            Return -1
        End If

        Return 1
    End Function

    Private Function LessThan(a As Vertex3D, b As Vertex3D) As Boolean
        If a.X <= b.X Then
            If a.X < b.X Then Return True
            If a.Y <= b.Y Then
                If a.Y < b.Y Then Return True
                Dim z As Double = a.Z
                Dim w As Double = b.Z
                Return z < w
            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' other must not be Nothing, because its points are read without a check.
    ''' </summary>
    Public Overloads Function Equals(other As Edge) As Boolean Implements IEquatable(Of Edge).Equals
        If (_point1 = other.Point1) AndAlso (_point2 = other.Point2) Then
            Return True
        ElseIf (_point1 = other.Point2) AndAlso (_point2 = other.Point1) Then
            Return True
        Else

            Return False
        End If


    End Function

    Public Shared Operator =(left As Edge, right As Edge) As Boolean
        ' This dispatches to Equals(Object), not to the Equals(Edge) overload. Two Nothing
        ' operands count as equal.
        If CType(left, Object) IsNot Nothing Then
            Return CType(left, Object).Equals(CType(right, Object))
        Else
            Return CType(right, Object) Is Nothing
        End If
    End Operator

    Public Shared Operator <>(left As Edge, right As Edge) As Boolean
        Return Not (left = right)
    End Operator

End Class
