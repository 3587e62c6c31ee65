Namespace Partitioning
    Partial Class Chunk

        Partial Private NotInheritable Class TrianglePartDataCompressed
            Inherits TrianglePartData

        End Class

    End Class

End Namespace
