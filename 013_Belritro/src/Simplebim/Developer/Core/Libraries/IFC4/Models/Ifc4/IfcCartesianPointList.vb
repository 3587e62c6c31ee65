' Abstract base for the 2D and 3D point-list classes. It holds no columns and only forwards the
' row or the boolean flag to IfcGeometricRepresentationItem.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public MustInherit Class IfcCartesianPointList
        Inherits IfcGeometricRepresentationItem

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class
End Namespace
