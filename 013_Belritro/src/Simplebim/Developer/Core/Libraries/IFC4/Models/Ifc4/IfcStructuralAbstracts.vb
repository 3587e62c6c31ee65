Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  ' The abstract IFC4 supertypes the structural wrappers inherit (IfcStructuralCurveMember,
  ' IfcStructuralSurfaceMember, IfcStructuralCurveReaction, IfcStructuralLoadLinearForce, ...) and
  ' IfcRelConnectsStructuralMember reads, written in the form of IfcStructuralItem: subclasses pass
  ' either a row or the dummy flag.

  Public MustInherit Class IfcStructuralMember
    Inherits IfcStructuralItem

    Protected Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub
  End Class

  Public MustInherit Class IfcStructuralReaction
    Inherits IfcStructuralActivity

    Protected Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub
  End Class

  Public MustInherit Class IfcStructuralLoadStatic
    Inherits IfcStructuralLoadOrResult

    Protected Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub
  End Class

End Namespace
