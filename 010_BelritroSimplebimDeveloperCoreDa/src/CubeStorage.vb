''' <summary>
''' The cube's storage, which the cube releases when it is disposed (Cube.Dispose.vb). Written from that caller:
''' it holds nothing more yet.
''' </summary>
Friend NotInheritable Class CubeStorage
    Implements IDisposable

    Private _disposed As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
        _disposed = True
    End Sub

End Class
