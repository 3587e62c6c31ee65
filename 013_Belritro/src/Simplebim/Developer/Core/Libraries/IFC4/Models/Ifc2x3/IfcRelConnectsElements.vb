' Wraps an element-connection row with three references: the geometry and the two connected
' elements. It is not sealed. The protected Boolean constructor lets IfcRelConnectsPathElements
' build through it while binding to its own table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelConnectsElements
    Inherits IfcRelConnects

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' A subclass calling MyBase.New(True) lands here, so it skips this class's own table binding
    ''' and can pick its own table.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
      MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' The public model constructor binds to this class's table. Subclasses must not use it if they
    ''' want their own table.
    ''' </summary>
    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelConnectsElements)
      SetTable(table, False)
    End Sub

    Public Property ConnectionGeometry As IfcConnectionGeometry
      Get
        ' The stored reference is narrowed to IfcConnectionGeometry. A row whose wrapper is of
        ' another type reads back as Nothing.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsElements_ConnectionGeometry)), IfcConnectionGeometry)
      End Get
      Set(ByVal value As IfcConnectionGeometry)
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsElements_ConnectionGeometry, value.Row)
      End Set
    End Property

    Public Property RelatingElement As IfcElement
      Get
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsElements_RelatingElement)), IfcElement)
      End Get
      Set(ByVal value As IfcElement)
        ' RelatingElement and RelatedElement are separate columns, so swapping the arguments swaps
        ' the roles of the two elements.
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsElements_RelatingElement, value.Row)
      End Set
    End Property

    Public Property RelatedElement As IfcElement
      Get
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsElements_RelatedElement)), IfcElement)
      End Get
      Set(ByVal value As IfcElement)
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsElements_RelatedElement, value.Row)
      End Set
    End Property

  End Class
End Namespace
