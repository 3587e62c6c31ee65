Namespace ReferenceGeometry
    ''' <summary>
    '''     This structure represents a <see cref="Vertex3D" /> that is associated with a
    '''     <see cref="VertexNormal3D" />.
    ''' </summary>
    <DebuggerDisplay("X={X}, Y={Y}, Z={Z}, Xn={Xn}, Yn={Yn}, Zn={Zn}")>
    Public Structure Vertex3DWithNormal
        Implements IComparable(Of Vertex3DWithNormal), IEquatable(Of Vertex3DWithNormal)


        ''' <summary>
        '''     Initializes a new instance of <see cref="Vertex3DWithNormal" /> that contains the specified vertex and normal.
        ''' </summary>
        ''' <param name="vertex">The <see cref="Vertex3D" /> of the new instance.</param>
        ''' <param name="normal">The <see cref="VertexNormal3D" /> of the new instance.</param>
        Public Sub New(vertex As Vertex3D, normal As VertexNormal3D)
            Me.Vertex = vertex
            Me.Normal = normal
        End Sub

        ''' <summary>
        '''     Gets the <see cref="Vertex3D" />.
        ''' </summary>
        Public ReadOnly Property Vertex As Vertex3D

        ''' <summary>
        '''     Gets the <see cref="VertexNormal3D" />.
        ''' </summary>
        Public ReadOnly Property Normal As VertexNormal3D

        ''' <summary>
        '''     Gets the x coordinate.
        ''' </summary>
        Public ReadOnly Property X As Double
            Get
                ' The six flat properties read through Vertex and Normal, so the DebuggerDisplay
                ' attribute and ToString can name all six values directly.
                Return Me.Vertex.X
            End Get
        End Property

        ''' <summary>
        '''     Gets the y coordinate.
        ''' </summary>
        Public ReadOnly Property Y As Double
            Get
                Return Me.Vertex.Y
            End Get
        End Property

        ''' <summary>
        '''     Gets the z coordinate.
        ''' </summary>
        Public ReadOnly Property Z As Double
            Get
                Return Me.Vertex.Z
            End Get
        End Property

        ''' <summary>
        '''     Gets the Xn coordinate.
        ''' </summary>
        Public ReadOnly Property Xn As Double
            Get
                Return Me.Normal.Xn
            End Get
        End Property

        ''' <summary>
        '''     Gets the Yn coordinate.
        ''' </summary>
        Public ReadOnly Property Yn As Double
            Get
                Return Me.Normal.Yn
            End Get
        End Property

        ''' <summary>
        '''     Gets the Zn coordinate.
        ''' </summary>
        Public ReadOnly Property Zn As Double
            Get
                Return Me.Normal.Zn
            End Get
        End Property

        ''' <summary>
        '''     Indicates whether the current object is equal to another object of the same type.
        ''' </summary>
        ''' <param name="obj">An object to compare with this object.</param>
        Public Overloads Function Equals(obj As Vertex3DWithNormal) As Boolean Implements IEquatable(Of Vertex3DWithNormal).Equals
            ' Equal only when both the vertex and the normal match. The normal test goes through
            ' VertexNormal3D.Equals, so a NaN normal coordinate makes the pair unequal to itself.
            Return Me.Vertex = obj.Vertex AndAlso
                    Me.Normal = obj.Normal
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Computed on each call rather than cached. XOR of the two part hashes gives 0
            ' whenever they are equal, and the result does not depend on which part supplied which
            ' hash.
            Return Me.Vertex.GetHashCode Xor
                   Me.Normal.GetHashCode
        End Function

        ''' <summary>
        '''     Indicates whether two instances are equal.
        ''' </summary>
        ''' <param name="left">The object to compare with the current instance.</param>
        ''' <param name="right">The object to compare with the current instance.</param>
        ''' <returns>Returns true if the instances are equal, otherwise false.</returns>
        Public Overloads Shared Operator =(left As Vertex3DWithNormal, right As Vertex3DWithNormal) As Boolean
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
        Public Overloads Shared Operator <>(left As Vertex3DWithNormal, right As Vertex3DWithNormal) As Boolean
            Return CBool(Not(left = right))
        End Operator

        ''' <summary>
        ''' Sorts by vertex first, and the normal only breaks ties between vertices that compare as
        ''' equal. All normals at one position therefore end up adjacent in a sorted list.
        ''' </summary>
        Public Function CompareTo(other As Vertex3DWithNormal) As Integer Implements IComparable(Of Vertex3DWithNormal).CompareTo
            Dim v = Me.Vertex
            ' Only the exact results -1, 0 and 1 are handled. Any other value from
            ' Vertex3D.CompareTo falls through to the final Return 0, and the pair is treated as
            ' equal in order.
            Select Case v.CompareTo(other.Vertex)
                Case -1
                    Return -1
                Case 0
                    Dim vn = Me.Normal
                    Return vn.CompareTo(other.Normal)
                Case 1
                    Return 1
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' String.Format without a format provider uses the current culture, so 1.5 may print as
        ''' 1,5 and the text differs between machines.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("X={0}, Y={1}, Z={2}, Xn={3}, Yn={4}, Zn={5}",
                                 CObj(Me.X),
                                 Me.Y,
                                 Me.Z,
                                 Me.Xn,
                                 Me.Yn,
                                 Me.Zn)
        End Function
    End Structure
End Namespace
