' Holds a clipping plane as a normal vector, a point on the plane and an identifier, compared by
' value across all three. Equals, GetHashCode and the = and <> operators share one rule, so planes
' behave consistently as dictionary keys and in comparisons.
Imports Belritro.Simplebim.Developer.Core.Math.Double

<DebuggerDisplay("ID={Id}, X={Location.mX}, Y={Location.mY}, Z={Location.mZ}, Xn={Direction.mX}, Yn={Direction.mY}, Zn={Direction.mZ}")>
Public Class ClippingPlane
    Implements IEquatable(Of ClippingPlane)

    Public Sub New(normal As Vector3, point As Vector3, id As String)
        Direction = normal
        Location = point
        Me.ID = id
    End Sub

    Public Property Direction As Vector3

    Public Property Location As Vector3

    Public Property ID As String

    Public Overloads Function Equals(obj As ClippingPlane) As Boolean Implements IEquatable(Of ClippingPlane).Equals
        If obj Is Nothing Then Return False
        ' Exact match is needed, so a scaled normal or another point on the same plane makes the
        ' planes unequal.
        Return Me.ID = obj.ID AndAlso Me.Location = obj.Location AndAlso Me.Direction = obj.Direction
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Return Equals(TryCast(obj, ClippingPlane))
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' A null ID hashes like an empty string, matching VB string equality, which treats Nothing
        ' and an empty string as equal.
        Return If(ID, String.Empty).GetHashCode() Xor Location.GetHashCode() Xor Direction.GetHashCode()
    End Function

    Public Shared Operator =(left As ClippingPlane, right As ClippingPlane) As Boolean
        ' Two Nothing operands are equal; Nothing against an instance is not.
        If left Is Nothing Then
            Return right Is Nothing
        End If

        Return left.Equals(right)
    End Operator

    Public Shared Operator <>(left As ClippingPlane, right As ClippingPlane) As Boolean
        Return Not (left = right)
    End Operator

    Public Overrides Function ToString() As String
        Return String.Format("Id={0}, X={1}, Y={2}, Z={3}, Xn={4}, Yn={5}, Zn={6}",
            ID, Location.mX, Location.mY, Location.mZ, Direction.mX, Direction.mY, Direction.mZ)
    End Function

End Class
