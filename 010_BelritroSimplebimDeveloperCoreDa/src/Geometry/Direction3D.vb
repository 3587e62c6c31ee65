' Holds a direction as three Single components that cannot change after construction. Equality is
' an exact comparison of the three components, and ordering is lexicographic over X, then Y, then
' Z. A direction is stored in a geometry stream as three 4-byte Singles in X, Y, Z order, so it
' takes 12 bytes. The BinaryReader constructor must read the fields in the same order that
' AppendToBinaryStream writes them.
Imports System.IO

Namespace Geometry

    ''' <summary>
    ''' Three-dimensional implementation of direction.
    ''' </summary>
    <Diagnostics.DebuggerDisplay("X={X}, Y={Y}, Z={Z}")> _
    <Obsolete("This class is obsolete because it uses Single values, only Double values must be used.", False)> _
    Public Structure Direction3D
        Implements IEquatable(Of Direction3D), IComparable(Of Direction3D)

        ''' <summary>
        ''' X component.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property X As Single
            Get
                Return mX
            End Get
        End Property
        Private mX As Single

        ''' <summary>
        ''' Y component.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Y As Single
            Get
                Return mY
            End Get
        End Property
        Private mY As Single

        ''' <summary>
        ''' Z component.
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Z As Single
            Get
                Return mZ
            End Get
        End Property
        Private mZ As Single

        ''' <summary>
        ''' Constructor for three-dimensional direction.
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <param name="z"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.mX = x
            Me.mY = y
            Me.mZ = z
        End Sub

        ''' <summary>
        ''' Components are compared exactly, with no tolerance, so values that differ only by
        ''' rounding are not equal, and a NaN component makes the result False.
        ''' </summary>
        Public Function Equals(ByVal obj As Direction3D) As Boolean Implements IEquatable(Of Direction3D).Equals
            Return Me.X = obj.X AndAlso _
                Me.Y = obj.Y AndAlso _
                Me.Z = obj.Z
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' XOR of the component hashes gives equal directions equal hashes, but permuted
            ' components collide, e.g. (1,2,3) and (3,2,1) hash alike.
            Return Me.mX.GetHashCode Xor Me.mY.GetHashCode Xor Me.mZ.GetHashCode
        End Function

        Public Shared Operator =(ByVal left As Direction3D, ByVal right As Direction3D) As Boolean
            ' Boxing a structure never yields Nothing, so this branch is always taken and the
            ' result comes from Equals.
            If DirectCast(left, Object) IsNot Nothing Then
                Return left.Equals(right)
            Else
                Return DirectCast(right, Object) Is Nothing
            End If
        End Operator

        Public Shared Operator <>(ByVal left As Direction3D, ByVal right As Direction3D) As Boolean
            ' Defined through = so the two operators always agree.
            Return Not (left = right)
        End Operator

        ''' <summary>
        ''' Implementation of the IComparable interface
        ''' </summary>
        ''' <param name="other"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CompareTo(ByVal other As Direction3D) As Integer Implements IComparable(Of Direction3D).CompareTo

            ' X decides first, and Y and Z only break ties, e.g. (1,5,0) against (1,2,9) has equal
            ' X, then Y 5 > 2 returns 1.
            If Me.X > other.X Then
                Return 1
            End If
            If Me.X < other.X Then
                Return -1
            End If

            If Me.Y > other.Y Then
                Return 1
            End If
            If Me.Y < other.Y Then
                Return -1
            End If

            If Me.Z > other.Z Then
                Return 1
            End If
            If Me.Z < other.Z Then
                Return -1
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Required to deserialize from the geometry stream
        ''' </summary>
        ''' <param name="reader">reader</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal reader As BinaryReader)
            ' Reads 12 bytes in X, Y, Z order, matching AppendToBinaryStream, and throws
            ' EndOfStreamException if fewer remain.
            Me.mX = reader.ReadSingle
            Me.mY = reader.ReadSingle
            Me.mZ = reader.ReadSingle
        End Sub

        ''' <summary>
        ''' Required to serialize to a geometry stream
        ''' </summary>
        ''' <param name="writer">writer</param>
        ''' <remarks></remarks>
        Public Sub AppendToBinaryStream(ByVal writer As BinaryWriter)
            ' Each component uses the Single overload, writing 4 bytes.
            writer.Write(Me.mX)
            writer.Write(Me.mY)
            writer.Write(Me.mZ)
        End Sub

    End Structure
End Namespace
