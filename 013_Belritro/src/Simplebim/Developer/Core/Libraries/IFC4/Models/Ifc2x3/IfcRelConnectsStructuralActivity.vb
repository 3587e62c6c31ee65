' Wraps a row linking an element to a structural activity through two references. The relating
' side is untyped (Ifc2x3Base), while the related side is narrowed to IfcStructuralActivity. The
' model constructor binds to this type's table in the model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelConnectsStructuralActivity
    Inherits IfcRelConnects

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelConnectsStructuralActivity)
      SetTable(table, False)
    End Sub

    Public Property RelatingElement As Ifc2x3Base
      Get
        ' No TryCast here: whatever wrapper the factory gives back is returned as Ifc2x3Base. A
        ' caller needing a specific type must test it.
        Return Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsStructuralActivity_RelatingElement))
      End Get
      Set(ByVal value As Ifc2x3Base)
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsStructuralActivity_RelatingElement, value.Row)
      End Set
    End Property

    Public Property RelatedStructuralActivity As IfcStructuralActivity
      Get
        ' Narrowing with TryCast means a row mapping to any other wrapper type reads back as
        ' Nothing.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsStructuralActivity_RelatedStructuralActivity)), IfcStructuralActivity)
      End Get
      Set(ByVal value As IfcStructuralActivity)
        ' Only the Row of the activity wrapper is written. A Nothing argument fails before
        ' anything is stored.
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsStructuralActivity_RelatedStructuralActivity, value.Row)
      End Set
    End Property

  End Class
End Namespace
