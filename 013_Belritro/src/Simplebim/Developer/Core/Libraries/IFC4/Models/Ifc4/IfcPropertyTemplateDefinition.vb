' Abstract base shared by IfcPropertySetTemplate and IfcPropertyTemplate, whose protected
' constructors pass the row or the Boolean flag unchanged to IfcPropertyDefinition.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcPropertyTemplateDefinition
    Inherits IfcPropertyDefinition

    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
End Class

End Namespace
