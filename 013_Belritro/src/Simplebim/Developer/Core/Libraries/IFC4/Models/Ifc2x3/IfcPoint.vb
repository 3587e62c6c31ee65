' Abstract base for points with no members of its own. Its protected constructors let subclasses
' such as IfcPointOnCurve and IfcPointOnSurface either adopt a row or start empty.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public MustInherit Class IfcPoint
        Inherits IfcGeometricRepresentationItem

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class
End Namespace
