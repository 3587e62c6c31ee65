' Holds an immutable triple of Single rotation values, set once in the constructor and read
' through X, Y and Z. Equality compares the components exactly, both operators route through it,
' and ordering sorts by X, then Y, then Z, so values can key hashed or sorted collections.
Namespace ReferenceGeometry
<DebuggerDisplay("X={X}, Y={Y}, Z={Z}")>
Public Structure Rotation3D
    Implements IComparable(Of Rotation3D)
    Implements IEquatable(Of Rotation3D)

    Private ReadOnly _x As Single, _y As Single, _z As Single

    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Me._x = x
        Me._y = y
        Me._z = z
    End Sub

    ''' <summary>
    ''' Uses Single comparison, so a NaN component makes a rotation unequal even to itself.
    ''' </summary>
    Public Overloads Function Equals(ByVal obj As Rotation3D) As Boolean Implements IEquatable(Of Rotation3D).Equals
        If Me.X <> obj.X Then Return False
        If Me.Y <> obj.Y Then Return False
        If Me.Z <> obj.Z Then Return False
        Return True
    End Function


    Public Overrides Function GetHashCode() As Integer
        ' XOR ignores component order, so (1, 2, 3) and (3, 2, 1) share a hash and only Equals
        ' separates them.
        Return Me._x.GetHashCode Xor Me._y.GetHashCode Xor Me._z.GetHashCode
    End Function

    Public Shared Operator =(ByVal left As Rotation3D, ByVal right As Rotation3D) As Boolean
        ' A boxed structure is never Nothing, so this always falls through to Equals.
        If CObj(left) Is Nothing Then
            Return CObj(right) Is Nothing
        Else
            Return (left.Equals(right))
        End If
    End Operator

    Public Shared Operator <>(ByVal left As Rotation3D, ByVal right As Rotation3D) As Boolean
        Return (left = right) = False
    End Operator

    ''' <summary>
    ''' For (1, 5, 0) against (1, 2, 9), X ties and Y decides with 5 &gt; 2, returning 1 before Z is
    ''' read.
    ''' </summary>
    Public Function CompareTo(other As Rotation3D) As Integer Implements IComparable(Of Rotation3D).CompareTo
        'compare X
        If Me.X > other.X Then
            Return 1
        ElseIf Me.X < other.X Then
            Return -1
        End If

        'compare Y
        If Me.Y > other.Y Then
            Return 1
        ElseIf Me.Y < other.Y Then
            Return -1
        End If

        'compare Z
        If Me.Z > other.Z Then
            Return 1
        ElseIf Me.Z < other.Z Then
            Return -1
        Else
            'other has exactly the same rotation so we return zero
            Return 0
        End If
    End Function

    Public ReadOnly Property X As Single
        Get
            Return Me._x
        End Get
    End Property

    Public ReadOnly Property Y As Single
        Get
            Return Me._y
        End Get
    End Property

    Public ReadOnly Property Z As Single
        Get
            Return Me._z
        End Get
    End Property
End Structure
End Namespace
