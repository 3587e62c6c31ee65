Namespace ReferenceGeometry

#Region "Struct Triangle3D"

    ''' <summary>
    ''' Defines a face element with three vertices.
    ''' <remarks>This defines a single triangle.</remarks>
    ''' </summary>
    Public Structure Triangle3D

#Region "Constructor"

        ''' <summary>
        ''' Creates a new triangle instance.
        ''' </summary>
        ''' <param name="vertex1">The first vertex of the triangle.</param>
        ''' <param name="vertex2">The second vertex of the triangle.</param>
        ''' <param name="vertex3">The third vertex of the triangle.</param>
        ''' <remarks>
        ''' This is the most important requirement: When calculating the normal vector of the triangle face, this is done
        ''' in a counter-clockwise manner starting at a convex position. We assume that the normal vector of the face
        ''' therefore defines the orientation of the <b>front</b> of the face. So each triangle <b>must</b> be given in
        ''' a way that calculating the normal vector yields a vector in outward direction (in mathematically positive
        ''' orientation).
        ''' If used in combination with WebGL (which uses a clockwise system), this should not require additional
        ''' care: The exporter is expected to handle this format conversion.
        ''' </remarks>
        Public Sub New(ByVal vertex1 As Vertex3D, ByVal vertex2 As Vertex3D, ByVal vertex3 As Vertex3D)
            ' Vertex order is kept exactly as given. The winding decides which side counts as the
            ' front, so swapping two vertices flips the face.
            _Vertex1 = vertex1
            _Vertex2 = vertex2
            _Vertex3 = vertex3
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the first point of the triangle.
        ''' </summary>
        Public ReadOnly Property Vertex1 As Vertex3D

        ''' <summary>
        ''' Gets the second point of the triangle.
        ''' </summary>
        Public ReadOnly Property Vertex2 As Vertex3D

        ''' <summary>
        ''' Gets the third point of the triangle.
        ''' </summary>
        Public ReadOnly Property Vertex3 As Vertex3D

#End Region

#Region "Functions"

        ''' <summary>
        ''' XOR ignores order, so any permutation of the same three vertices hashes the same,
        ''' including the reversed winding. Two vertices with equal hashes cancel out, leaving only
        ''' the third one's hash.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _Vertex1.GetHashCode Xor _Vertex2.GetHashCode Xor _Vertex3.GetHashCode
        End Function

#End Region

    End Structure

#End Region

End Namespace
