' Abstract link in the type hierarchy that adds no data of its own. It only passes either a row or
' the boolean flag through to IfcElementType.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public MustInherit Class IfcBuildingElementType
        Inherits IfcElementType

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class
End Namespace
