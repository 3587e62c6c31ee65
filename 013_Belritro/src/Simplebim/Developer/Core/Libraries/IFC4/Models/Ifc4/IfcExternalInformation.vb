' Abstract base with no columns of its own; its Boolean constructor ignores the flag and calls the
' parameterless Ifc4Base constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcExternalInformation
    Inherits Ifc4Base
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(dummy As Boolean)
        MyBase.New()
    End Sub
End Class
End Namespace
