Namespace ReferenceGeometry
    ''' <summary>
    '''     Represents a <see cref="VertexNormal3D" /> object.
    ''' </summary>
    <DebuggerDisplay("Xn={Xn}, Yn={Yn}, Zn={Zn}")>
    Public Structure VertexNormal3D
        Implements IComparable(Of VertexNormal3D), IEquatable(Of VertexNormal3D)
        ''' <summary>
        '''     Holds the hash code reference of current <see cref="VertexNormal3D" /> instance.
        ''' </summary>
        Private ReadOnly HashCodeReference As Integer

        ''' <summary>
        '''     Initializes a new instance of <see cref="VertexNormal3D" /> with the specified coordinates
        ''' </summary>
        ''' <param name="xn">The x-coordinate of new <see cref="VertexNormal3D" /> object.</param>
        ''' <param name="yn">The y-coordinate of new <see cref="VertexNormal3D" /> object.</param>
        ''' <param name="zn">The z-coordinate of new <see cref="VertexNormal3D" /> object.</param>
        Public Sub New(xn As Double, yn As Double, zn As Double)
            ' Coordinates are set before the hash below, which reads them. The structure has no
            ' setters, so the hash computed here stays valid for the instance's lifetime.
            Me.Xn = xn
            Me.Yn = yn
            Me.Zn = zn
            ' XOR of the three coordinate hashes ignores order. (1, 2, 3) and (3, 2, 1) get the
            ' same hash, so equal hashes never prove equal values.
            Me.HashCodeReference = Me.Xn.GetHashCode Xor Me.Yn.GetHashCode Xor Me.Zn.GetHashCode
        End Sub

        ''' <summary>
        '''     Gets the x-coordinate.
        ''' </summary>
        Public ReadOnly Property Xn As Double

        ''' <summary>
        '''     Gets the y-coordinate.
        ''' </summary>
        Public ReadOnly Property Yn As Double

        ''' <summary>
        '''     Gets the z-coordinate.
        ''' </summary>
        Public ReadOnly Property Zn As Double

        ''' <summary>
        '''     Indicates whether two instances are equal.
        ''' </summary>
        ''' <param name="obj">The object to compare with the current instance.</param>
        ''' <returns>Returns true if the instances are equal, otherwise false.</returns>
        Public Overloads Function Equals(obj As VertexNormal3D) As Boolean Implements IEquatable(Of VertexNormal3D).Equals
            ' The cached hash gives a cheap early reject, and the coordinate tests still decide
            ' equality. A NaN coordinate makes this false even against an identical copy.
            Return obj.HashCodeReference = HashCodeReference AndAlso
                Xn = obj.Xn AndAlso
                Yn = obj.Yn AndAlso
                Zn = obj.Zn
        End Function

        ''' <summary>
        '''     Returns the hash code for this instance.
        ''' </summary>
        ''' <returns>A 32-bit signed integer that is the hash code for this instance.</returns>
        Public Overrides Function GetHashCode() As Integer
            Return Me.HashCodeReference
        End Function

        ''' <summary>
        '''     Indicates whether two instances are equal.
        ''' </summary>
        ''' <param name="left">The object to compare with the current instance.</param>
        ''' <param name="right">The object to compare with the current instance.</param>
        ''' <returns>Returns true if the instances are equal, otherwise false.</returns>
        Public Shared Operator =(left As VertexNormal3D, right As VertexNormal3D) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            End If
            Return left.Equals(right)
        End Operator

        ''' <summary>
        '''     Indicates whether two instances are not equal.
        ''' </summary>
        ''' <param name="left">The object to compare with the current instance.</param>
        ''' <param name="right">The object to compare with the current instance.</param>
        ''' <returns>Returns true if the instances are not equal, otherwise false.</returns>
        Public Shared Operator <>(left As VertexNormal3D, right As VertexNormal3D) As Boolean
            ' Defined through = so the two operators can never disagree.
            Return CBool(Not(left = right))
        End Operator

        ''' <summary>
        ''' Orders by Xn, then Yn, then Zn, and returns only -1, 0 or 1. For example, (1, 9, 9)
        ''' sorts before (2, 0, 0). A NaN coordinate is neither less nor greater, so that axis
        ''' counts as a tie.
        ''' </summary>
        Public Function CompareTo(other As VertexNormal3D) As Integer Implements IComparable(Of VertexNormal3D).CompareTo
            If Me.Xn < other.Xn Then
                Return -1
            End If
            If Me.Xn > other.Xn Then
                Return 1
            End If
            If Me.Yn < other.Yn Then
                Return -1
            End If
            If Me.Yn > other.Yn Then
                Return 1
            End If
            If Me.Zn < other.Zn Then
                Return -1
            End If
            If Me.Zn > other.Zn Then
                Return 1
            End If
            Return 0
        End Function
    End Structure
End Namespace
