' Written for part 010 from Actor3D.Geometry.vb's calls: one stored geometry item of a 3D reference geometry
' (the primary or a named geometry of an actor). Its storage kinds (ReferencePnTNGeometry and the
' compressed and native ones) keep the arrays of Geometry3DItemBase; the first commit holds none of
' their code.
Namespace ReferenceGeometry
    Friend MustInherit Class ReferenceGeometryItem
        Inherits Geometry3DItem
    End Class

    ''' <summary>
    ''' An item that keeps the hash code its geometry was set with (Actor3D reads it back).
    ''' </summary>
    Friend MustInherit Class HashedReferenceGeometry
        Inherits ReferenceGeometryItem
    End Class

    ''' <summary>
    ''' The array storage kind; the other kinds below hold the same arrays.
    ''' </summary>
    Friend Class ReferencePnTNGeometry
        Inherits HashedReferenceGeometry

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' items: the collection the item is meant for; Actor3D adds it there itself.
        ''' </summary>
        Friend Sub New(items As ReferenceGeometryItemCollection)
        End Sub
    End Class

    Friend Class PnTNCompressedReferenceGeometry
        Inherits ReferencePnTNGeometry
    End Class

    Friend Class PnTNNativeReferenceGeometry
        Inherits ReferencePnTNGeometry
    End Class

    Friend Class CompressedGeometry3DItem
        Inherits ReferencePnTNGeometry
    End Class

    Friend Class NativeGeometry3DItem
        Inherits ReferencePnTNGeometry
    End Class

    Friend Class ArrayGeometry3DItem
        Inherits ReferencePnTNGeometry

        Friend Sub New(items As ReferenceGeometryItemCollection)
        End Sub
    End Class
End Namespace
