' Wraps a row linking an element to a structural member. Both references are narrowed on read with
' TryCast, and both are written as the Row of a typed wrapper. An instance is built either from an
' existing row or by binding to this type's table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelConnectsStructuralElement
    Inherits IfcRelConnects

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      MyBase.New(True)
      ' The lookup uses this class's table name, so the model must hold that table for SetTable to
      ' bind.
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelConnectsStructuralElement)
      SetTable(table, False)
    End Sub

    Public Property RelatingElement As IfcElement
      Get
        ' TryCast keeps the getter from throwing. It returns Nothing when the wrapper is not an
        ' IfcElement.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsStructuralElement_RelatingElement)), IfcElement)
      End Get
      Set(ByVal value As IfcElement)
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsStructuralElement_RelatingElement, value.Row)
      End Set
    End Property

    Public Property RelatedStructuralMember As IfcStructuralMember
      Get
        ' The getter narrows to IfcStructuralMember. If the factory maps the row to another type,
        ' the result is Nothing.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsStructuralElement_RelatedStructuralMember)), IfcStructuralMember)
      End Get
      Set(ByVal value As IfcStructuralMember)
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsStructuralElement_RelatedStructuralMember, value.Row)
      End Set
    End Property

  End Class
End Namespace
