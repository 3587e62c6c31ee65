' Abstract wrapper with no properties of its own; its protected constructors pass an existing row
' or the dummy flag to the base.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public MustInherit Class IfcSolidModel
    Inherits IfcGeometricRepresentationItem

    Protected Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

End Class
End Namespace
