Imports jalroNia.Core.Application.Belritro.simplebimCoreConvertCStructuresCSTR
Imports jalroNia.Core.Math.FloatOperations
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

''' <summary>
''' Edge with no direction: both point orders compare equal and give the same hash.
''' </summary>
Public Class Edge
    Implements IComparable(Of Edge), IEquatable(Of Edge)
    Sub New(point1 As Vertex3D, point2 As Vertex3D)
        Me.Point1 = point1
        Me.Point2 = point2
        ' XOR is symmetric, so Edge(a, b) and Edge(b, a) hash alike, matching Equals, which
        ' accepts either direction.
        _hash = point1.GetHashCode() Xor point2.GetHashCode()
    End Sub
    Public Property Point1 As Vertex3D
    Public Property Point2 As Vertex3D
    ''' <summary>
    ''' Stores the identical hash code.
    ''' </summary>
    Private ReadOnly _hash As Integer

    Public Overrides Function GetHashCode() As Integer
        Return _hash
    End Function


    Public Function CompareTo(other As Edge) As Integer Implements IComparable(Of Edge).CompareTo
        ' Equal edges in either direction give 0. Every other pair gives -1 or 1.
        If Me.Equals(other) Then Return 0

        'Take the vertex that is minimal in the geometry space as the start of each edge.
        Dim myP1 As Vertex3D = Me.Point1
        ' Point1 is the start only if it is not greater on any axis. Points such as (0,5,0)
        ' and (1,0,0) fail this both ways, so Point2 is taken.
        If Not LessThanInAGeometrySpace(Me.Point1, Me.Point2) Then
            myP1 = Me.Point2
        End If

        Dim otherP1 As Vertex3D = other.Point1
        If Not LessThanInAGeometrySpace(other.Point1, other.Point2) Then
            otherP1 = other.Point2
        End If

        'Sort edges with respect to their start vertices
        If LessThanInAGeometrySpace(myP1, otherP1) Then Return -1

        ' Also reached when the two start points are not ordered on all three axes.
        Return 1
    End Function
    ''' <summary>
    ''' Defines if point a is less than b with respect to their X, Y and Z location.
    ''' </summary>
    ''' <param name="a">First point to compare</param>
    ''' <param name="b">Second point to compare</param>
    ''' <returns>Returns true if none of the X, Y and Z coordinates of point a is greater than that of point b.</returns>
    Private Function LessThanInAGeometrySpace(a As Vertex3D, b As Vertex3D) As Boolean
        If Not (a.X <= b.X) Then Return False
        If Not (a.Y <= b.Y) Then Return False
        If Not (a.Z <= b.Z) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Implemented for absolute equality when comparing local variables with double values.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As Edge) As Boolean Implements IEquatable(Of Edge).Equals
        'Equality in both given directions
        If Me.Point1 = other.Point1 AndAlso Me.Point2 = other.Point2 Then Return True
        If Me.Point1 = other.Point2 AndAlso Me.Point2 = other.Point1 Then Return True

        Return False
    End Function

    Public Shared Operator =(ByVal left As Edge, ByVal right As Edge) As Boolean
        ' Two Nothing edges are equal. Nothing never equals an existing edge.
        If left Is Nothing Then Return right Is Nothing
        Return CObj(left).Equals(right)
    End Operator
    Public Shared Operator <>(ByVal left As Edge, ByVal right As Edge) As Boolean
        Return Not (left = right)
    End Operator
End Class
