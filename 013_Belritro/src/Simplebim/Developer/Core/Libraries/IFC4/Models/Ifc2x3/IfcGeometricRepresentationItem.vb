' Abstract base for geometric representation items; it only forwards its row-based and rowless
' constructors to IfcRepresentationItem.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3



Public MustInherit Class IfcGeometricRepresentationItem
    Inherits IfcRepresentationItem

    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub


End Class

End Namespace
