Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView
    Partial Public MustInherit Class ModelView
        Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of ModelView)

    End Class
End Namespace
