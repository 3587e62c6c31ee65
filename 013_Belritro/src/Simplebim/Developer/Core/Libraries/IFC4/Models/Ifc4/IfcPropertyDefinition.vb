' Abstract IfcRoot subclass between property definitions and the root; both protected constructors
' pass their argument straight up.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public MustInherit Class IfcPropertyDefinition
    Inherits IfcRoot
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
End Class
End Namespace
