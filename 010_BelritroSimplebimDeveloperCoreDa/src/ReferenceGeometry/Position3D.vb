' Immutable value type that holds a 3D position as three Single coordinates, set only through the
' constructor. Equality, hashing and ordering all use exact coordinate values with no tolerance.
' Equals and = compare each component, and GetHashCode combines the component hashes. CompareTo
' orders positions lexicographically by X, then Y, then Z, so a sorted list groups first by X.
Imports System.Drawing

Namespace ReferenceGeometry

    ''' <summary>
    ''' RPO: Defines a vertex in 3D space.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("X={X}, Y={Y}, Z={Z}")> _
    Public Structure Position3D
        Implements IComparable(Of Position3D), IEquatable(Of Position3D)

        Private m_x As Single
        Private m_y As Single
        Private m_z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.m_x = x
            Me.m_y = y
            Me.m_z = z
        End Sub

        Public ReadOnly Property X() As Single
            Get
                Return m_x
            End Get
        End Property

        Public ReadOnly Property Y() As Single
            Get
                Return m_y
            End Get
        End Property

        Public ReadOnly Property Z() As Single
            Get
                Return m_z
            End Get
        End Property

#Region "(IEquatable<Position3D> Members"

        Public Overloads Function Equals(ByVal obj As Position3D) As Boolean Implements IEquatable(Of Position3D).Equals
            ' Exact Single comparison, so coordinates that differ only in their last bit make the
            ' positions unequal.
            Return Me.X = obj.X AndAlso Me.Y = obj.Y AndAlso Me.Z = obj.Z
        End Function

#End Region

#Region "(Override) object"

        Public Overrides Function GetHashCode() As Integer
            ' XOR of the three component hashes. Equal positions always get equal hashes, but
            ' permuted coordinates such as (1,2,3) and (3,2,1) collide, because XOR ignores order.
            Return m_x.GetHashCode() Xor m_y.GetHashCode() Xor m_z.GetHashCode()
        End Function

#Region "Operators"

        Public Shared Operator =(ByVal left As Position3D, ByVal right As Position3D) As Boolean
            ' Boxing a structure never yields Nothing, so both Nothing checks fail and the result
            ' is that of Equals.
            Return (CObj(left) Is Nothing AndAlso CObj(right) Is Nothing) OrElse (Not CObj(left) Is Nothing AndAlso left.Equals(right))
        End Operator


        Public Shared Operator <>(ByVal left As Position3D, ByVal right As Position3D) As Boolean
            Return Not (left = right)
        End Operator
#End Region

#End Region

#Region "(IComparable<Position3D> Members"

        ''' <summary>
        ''' X decides the order, Y breaks ties in X, and Z breaks ties in Y. The result is 0 only
        ''' when no component is greater or smaller than its counterpart. Example: (1,5,0) sorts
        ''' before (2,0,0), and (1,2,9) sorts after (1,2,3).
        ''' </summary>
        Public Function CompareTo(ByVal other As Position3D) As Integer Implements System.IComparable(Of Position3D).CompareTo
            If Me.X > other.X Then
                Return 1
            ElseIf Me.X < other.X Then
                Return -1
            Else
                ' compare Y
                If Me.Y > other.Y Then
                    Return 1
                ElseIf Me.Y < other.Y Then
                    Return -1
                Else
                    ' compare Z
                    If Me.Z > other.Z Then
                        Return 1
                    ElseIf Me.Z < other.Z Then
                        Return -1
                    Else
                        Return 0  ' this = other
                    End If
                End If
            End If
        End Function

#End Region

    End Structure

End Namespace
