Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Partial Public NotInheritable Class Cube
    Implements ReferenceGeometry.IWithAppearance3D
    Implements IDisposable

    Private _transparentAppearance As ReferenceGeometry.Appearance3D
    Private _opaqueAppearance As ReferenceGeometry.Appearance3D
    Private _licensing As Licensing.License
    Private _purged As Boolean
    Private _checkForPurge As Boolean





    ''' <summary>
    ''' Closing the application only disposes the cube, so afterwards every member that calls
    ''' ThrowIfDisposed throws.
    ''' </summary>
    Public Sub ApplicationClosing()

        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Members call this before touching state; once IsDisposed is true it throws
    ''' ObjectDisposedException carrying Cube's full type name.
    ''' </summary>
    Private Sub ThrowIfDisposed()
        If Me.IsDisposed Then
            Throw New ObjectDisposedException(GetType(Cube).FullName)
        End If
    End Sub

End Class
