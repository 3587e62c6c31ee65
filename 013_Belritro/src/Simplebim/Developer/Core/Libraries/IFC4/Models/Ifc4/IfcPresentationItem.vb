' Abstract wrapper base for presentation items: one constructor wraps an existing row, and the
' other ignores its Boolean and calls the parameterless base constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcPresentationItem
        Inherits Ifc4Base

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New()
        End Sub

    End Class

End Namespace
