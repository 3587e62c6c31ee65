''' <summary>
''' The memory the cube keeps for its geometry, as Cube.Notifications.vb's GeometryMemory hands it out. Written from
''' that caller, which reads no member of it.
''' </summary>
Friend NotInheritable Class CubeGeometryMemory
End Class
