' Represents a direction by three Single components with value equality, a lexicographic ordering
' and a fixed 12-byte binary form of X, then Y, then Z. The reader constructor and
' AppendToBinaryStream must keep that same component order for round trips to work.
Imports system.Runtime.CompilerServices
Imports jalroNia.Core.Math
Imports System.Diagnostics

Namespace Geometry
<DebuggerDisplay("X={X}, Y={Y}, Z={Z}")>
Public Structure Direction3D
    Implements IComparable(Of Direction3D), IEquatable(Of Direction3D)

    Private _X As Single
    Private _Y As Single
    Private _Z As Single

    <MethodImpl(MethodImplOptions.NoInlining)> Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        _X = x
        _Y = y
        _Z = z
    End Sub

    Public ReadOnly Property X As Single
        <MethodImpl(MethodImplOptions.NoInlining)> Get
            Return _X
        End Get
    End Property

    Public ReadOnly Property Y As Single
        <MethodImpl(MethodImplOptions.NoInlining)> Get
            Return _Y
        End Get
    End Property

    Public ReadOnly Property Z As Single
        <MethodImpl(MethodImplOptions.NoInlining)> Get
            Return _Z
        End Get
    End Property

    <MethodImpl(MethodImplOptions.NoInlining)> Public Overloads Function Equals(ByVal obj As Direction3D) As Boolean Implements System.IEquatable(Of Direction3D).Equals
        ' Uses Single equality, so a NaN component makes two directions unequal even when their
        ' bits match.
        If Not Me.X = obj.X Then Return False
        If Not Me.Y = obj.Y Then Return False
        If Not Me.Z = obj.Z Then Return False
        Return True
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)> Public Overrides Function GetHashCode() As Integer
        ' Xor ignores component order, so (1,2,3) and (3,2,1) share a hash. Equal X and Y also
        ' cancel out, giving (1,1,5) and (2,2,5) the same hash.
        Return _X.GetHashCode Xor _Y.GetHashCode Xor _Z.GetHashCode
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)> Public Shared Operator =(left As Direction3D, right As Direction3D) As Boolean
        ' Boxing a Direction3D never yields Nothing, so the result always comes from the
        ' component-wise Equals.
        If CObj(left) Is Nothing Then Return CObj(right) Is Nothing
        Return (left.Equals(right))
    End Operator

    <MethodImpl(MethodImplOptions.NoInlining)> Public Shared Operator <>(left As Direction3D, right As Direction3D) As Boolean
        Return Not (left = right)
    End Operator

    ''' <summary>
    ''' This is only implemented to allow sortable datacube vertex collections which
    ''' is perhaps not as sensible as we originally thought.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> Public Function CompareTo(ByVal other As Direction3D) As Integer Implements System.IComparable(Of Direction3D).CompareTo
        ' Compares X first, then Y, then Z. For (1,5,0) against (1,2,9), the X values tie and Y
        ' gives 1. NaN components fail every test and fall through to 0.
        If X > other.X Then Return 1
        If X < other.X Then Return -1
        If Y > other.Y Then Return 1
        If Y < other.Y Then Return -1
        If Z > other.Z Then Return 1
        If Z < other.Z Then Return -1
        Return 0
    End Function

#Region "IO"
    ''' <summary>
    ''' Default Constructor for Serialization
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> Public Sub New(ByVal reader As IO.BinaryReader)
        ' Reads 12 bytes in the same order that AppendToBinaryStream writes them.
        _X = reader.ReadSingle
        _Y = reader.ReadSingle
        _Z = reader.ReadSingle
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)> Public Sub AppendToBinaryStream(ByVal writer As IO.BinaryWriter)
        writer.Write(_X)
        writer.Write(_Y)
        writer.Write(_Z)
    End Sub
#End Region

End Structure
End Namespace
