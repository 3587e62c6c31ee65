' Abstract base for single property templates that forwards both constructor forms to
' IfcPropertyTemplateDefinition; IfcPropertySetTemplate keeps only references of this type.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcPropertyTemplate
    Inherits IfcPropertyTemplateDefinition

    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
End Class

End Namespace
