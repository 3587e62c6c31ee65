Namespace ReferenceGeometry
''' <summary>
''' Represents a transformation at the position and with the rotation specified.
''' </summary>
Public Structure Transformation3D

    ''' <summary>
    ''' Creates a new <see cref="Transformation3D"/> at the given <paramref name="position"/> and with the specified angles rotation.
    ''' </summary>
    ''' <param name="position">The position.</param>
    ''' <param name="rotation">The rotation.</param>
    Public Sub New(position As Position3D, rotation As Rotation3D)

        ' Position and rotation are stored as given; no check or normalisation is applied.
        Me._rotation = rotation
        Me._position = position

    End Sub

    ''' <summary>
    ''' Creates a new <see cref="Transformation3D"/> given the input matrix.
    ''' </summary>
    ''' <param name="matrix">The matrix content.</param>
    Public Sub New(matrix As Single())

        Dim m As Simplebim.Developer.Core.Math.Matrix4 = New Simplebim.Developer.Core.Math.Matrix4(matrix)
        ' The input must hold at least 16 values. Indices 12, 13 and 14 are read as the X, Y and Z
        ' of the position.
        Me._position = New Position3D(matrix(12), matrix(13), matrix(14))
        Dim x, y, z As Single
        m.GetEulerAngles(x, y, z)
        ' The angles are passed through Rad2deg before being stored, so Rotation holds the
        ' converted values.
        Me._rotation = New Rotation3D(Math.Matrix4.Rad2deg(x), Math.Matrix4.Rad2deg(y), Math.Matrix4.Rad2deg(z))

    End Sub

    Private _position As Position3D
    ''' <summary>
    ''' The Position value.
    ''' </summary>
    Public ReadOnly Property Position As Position3D
        Get
            Return Me._position
        End Get
    End Property
    Private _rotation As Rotation3D
    ''' <summary>
    ''' The angles of rotation, in order of around X, Y and Z axes.
    ''' </summary>
    Public ReadOnly Property Rotation As Rotation3D
        Get
            Return Me._rotation
        End Get
    End Property
    ''' <summary>
    ''' The matrix transformation for this transformation.
    ''' </summary>
    Public ReadOnly Property Matrix As Single()
        Get
            ' Built from the stored rotation angles alone. A new array is produced on each read.
            Return Math.Matrix4.GetRotationMatrixFromEulerAngles(Me._rotation.X, Me._rotation.Y, Me._rotation.Z)
        End Get
    End Property
End Structure
End Namespace
