' Wraps a profile-properties association row and adds two reference columns. Each getter turns the
' stored row reference into a wrapper through Factory and narrows it with TryCast. Each setter
' writes back only the Row of the given wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelAssociatesProfileProperties
    Inherits IfcRelAssociates

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      MyBase.New(True)
      ' Binding happens after the base's Boolean constructor has run, so the table is only set
      ' once the base part exists.
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelAssociatesProfileProperties)
      SetTable(table, False)
    End Sub

    Public Property RelatingProfileProperties As IfcProfileProperties
      Get
        ' TryCast yields Nothing when the referenced row's wrapper is not an IfcProfileProperties,
        ' instead of throwing.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelAssociatesProfileProperties_RelatingProfileProperties)), IfcProfileProperties)
      End Get
      Set(ByVal value As IfcProfileProperties)
        ' The property is typed as IfcProfileProperties, so only such wrappers can be assigned.
        ' Their Row becomes the stored reference.
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelAssociatesProfileProperties_RelatingProfileProperties, value.Row)
      End Set
    End Property

    Public Property ProfileSectionLocation As IfcShapeAspect
      Get
        ' The getter narrows the wrapper the same way: a wrapper of any other type reads back as
        ' Nothing.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelAssociatesProfileProperties_ProfileSectionLocation)), IfcShapeAspect)
      End Get
      Set(ByVal value As IfcShapeAspect)
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelAssociatesProfileProperties_ProfileSectionLocation, value.Row)
      End Set
    End Property

  End Class
End Namespace
