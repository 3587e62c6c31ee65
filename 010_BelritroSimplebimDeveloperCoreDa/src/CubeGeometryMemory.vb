''' <summary>
''' The memory the cube keeps for its geometry, as Cube.4.2's GeometryMemory hands it out. Written from
''' that caller, which reads no member of it.
''' </summary>
Friend NotInheritable Class CubeGeometryMemory
End Class
