' Abstract step between IfcRelationship and the connection relationships, adding no columns. It
' only passes both constructor forms on to IfcRelationship.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public MustInherit Class IfcRelConnects
    Inherits IfcRelationship

    Protected Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Protected, and exists so that subclasses' model constructors can reach IfcRelationship's
    ''' Boolean constructor through MyBase.New(True).
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
      MyBase.New(dummy)
    End Sub

  End Class
End Namespace
