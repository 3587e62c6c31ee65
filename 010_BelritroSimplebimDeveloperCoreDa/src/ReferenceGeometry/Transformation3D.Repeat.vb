Imports Belritro.simplebim.Developer.Core.Math.Matrix4

Namespace ReferenceGeometry
''' <summary>
''' Defines a 3D transformation based on a position and a rotation.
''' </summary>
Public Structure Transformation3D

#Region "Constructor"
    Public Sub New(ByVal position As Position3D, ByVal rotation As Rotation3D)
        _Position = position
        _Rotation = rotation
    End Sub
#End Region

    ''' <summary>
    ''' Gets the position of the local origin of the coordinate system.
    ''' </summary>
    Public ReadOnly Property Position As Position3D

    ''' <summary>
    ''' Gets the rotation of the coordinate system.
    ''' </summary>
    Public ReadOnly Property Rotation As Rotation3D

    ''' <summary>
    ''' Gets the matrix that defines the orientation of the coordinate system.
    ''' </summary>
    Public ReadOnly Property Matrix As Single()
        Get
            ' Computed from the three Euler angles on every read rather than stored, so it always
            ' matches Rotation. Callers that need it repeatedly should read it once and keep the
            ' result.
            Return GetRotationMatrixFromEulerAngles(_Rotation.X, _Rotation.Y, _Rotation.Z)
        End Get
    End Property


End Structure
End Namespace
