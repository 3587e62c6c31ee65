' Abstract layer over IfcRepresentationItem whose protected constructors forward a row or the
' Boolean flag unchanged and add no columns.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcTopologicalRepresentationItem
    Inherits IfcRepresentationItem
    
    Protected Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
End Class
End Namespace
