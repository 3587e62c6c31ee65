' Abstract layer between the geometric representation item base and tessellated geometry that only
' forwards both protected constructors.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public MustInherit Class IfcTessellatedItem
        Inherits IfcGeometricRepresentationItem
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub


        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class
End Namespace
