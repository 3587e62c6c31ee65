' Abstract base for relationship wrappers over data-model rows; its two constructors only pass a
' row or a flag on to IfcRoot.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public MustInherit Class IfcRelationship
    Inherits IfcRoot

    Protected Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Model-based subclass constructors call this with True, then choose their table through
    ''' SetTable.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
      MyBase.New(dummy)
    End Sub

  End Class
End Namespace
