' Abstract base that only forwards a Row or the Boolean flag to IfcSpatialElement, so subclasses
' can wrap a row or choose their own table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public MustInherit Class IfcExternalSpatialStructureElement
    Inherits IfcSpatialElement

    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

End Class

End Namespace
