' Abstract base that adds no members of its own; both constructors pass their argument unchanged
' to IfcRepresentation.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public MustInherit Class IfcStyleModel
    Inherits IfcRepresentation

    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
End Class
End Namespace
