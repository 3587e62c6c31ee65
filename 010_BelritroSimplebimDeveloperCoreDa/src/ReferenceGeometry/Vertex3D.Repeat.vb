' Represents an immutable 3D point whose hash is computed once in the constructor and reused by
' equality, hashing and ordering. Equals and CompareTo both check the cached hash before comparing
' X, Y and Z, so sorting orders points by hash first rather than by position.
Imports System.Diagnostics

Namespace ReferenceGeometry

    <DebuggerDisplay("X={X}, Y={Y}, Z={Z}")>
    Public Structure Vertex3D
        Implements IComparable(Of Vertex3D)
        Implements IEquatable(Of Vertex3D)

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Private ReadOnly _hashCode As Integer

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z

            ' XOR is order-independent, so (1,2,3) and (3,2,1) share a hash and are told apart
            ' only by the component checks.
            Me._hashCode = Me.X.GetHashCode() Xor Me.Y.GetHashCode() Xor Me.Z.GetHashCode()
        End Sub

        Public Overloads Function Equals(obj As Vertex3D) As Boolean _
                                Implements IEquatable(Of Vertex3D).Equals
            ' A differing hash rejects most unequal points without comparing coordinates. A NaN
            ' component never compares equal, so such a point is not equal even to itself.
            Return (Me._hashCode = obj._hashCode) AndAlso (Me.X = obj.X) AndAlso (Me.Y = obj.Y) AndAlso (Me.Z = obj.Z)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Me._hashCode
        End Function

        Public Shared Operator =(left As Vertex3D, right As Vertex3D) As Boolean
            Return left.Equals(right)
        End Operator

        Public Shared Operator <>(left As Vertex3D, right As Vertex3D) As Boolean
            Return Not left = right
        End Operator

        Public Function CompareTo(other As Vertex3D) As Integer Implements IComparable(Of Vertex3D).CompareTo
            ' Orders by hash first, which keeps the order consistent with Equals but not a spatial
            ' ordering.
            If Me._hashCode < other._hashCode Then Return -1
            If Me._hashCode > other._hashCode Then Return 1
            If Me.X < other.X Then Return -1
            If Me.X > other.X Then Return 1
            If Me.Y < other.Y Then Return -1
            If Me.Y > other.Y Then Return 1
            If Me.Z < other.Z Then Return -1
            If Me.Z > other.Z Then Return 1
            Return 0
        End Function


        Public Overrides Function ToString() As String
            Return String.Format(csSTR45280, Me.X, Me.Y, Me.Z)
        End Function
    End Structure

End Namespace
