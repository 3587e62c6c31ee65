' Reports the combined capacity of the writer's vertex, normal, index, normal-index and face-index
' streams as a single Long, treating any stream that is Nothing as contributing zero.
Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.MeshExport
    Partial Friend NotInheritable Class StreamMeshWriter
        Inherits BoundingBoxGeometry.BoundingBoxBuilderBase

        Private ReadOnly Property TotalCapacity As Long
            Get
                ' Starts at zero, so if every stream is Nothing the property returns 0; each
                ' non-null stream then adds its Capacity independently.
                Dim total As Long = 0L
                If vertexStream IsNot Nothing Then
                    total += vertexStream.Capacity
                End If
                If normalStream IsNot Nothing Then
                    total += normalStream.Capacity
                End If
                If indexStream IsNot Nothing Then
                    total += indexStream.Capacity
                End If
                If normalIndexStream IsNot Nothing Then
                    total += normalIndexStream.Capacity
                End If
                If faceIndexStream IsNot Nothing Then
                    total += faceIndexStream.Capacity
                End If
                ' For example, capacities of 1024 and 512 with the other three streams Nothing
                ' give 1536.
                Return total
            End Get
        End Property

    End Class
End Namespace
