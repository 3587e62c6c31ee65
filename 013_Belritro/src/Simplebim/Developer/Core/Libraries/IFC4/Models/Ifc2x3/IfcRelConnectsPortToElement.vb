' Wraps a row linking a port to an element through two typed references. Reads narrow the factory
' wrapper with TryCast, and writes store the Row of the given wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelConnectsPortToElement
    Inherits IfcRelConnects

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The model form builds through IfcRelConnects' Boolean constructor, then binds to the
    ''' port-to-element table found by name in the model.
    ''' </summary>
    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelConnectsPortToElement)
      SetTable(table, False)
    End Sub

    Public Property RelatingPort As IfcPort
      Get
        ' If the referenced row's wrapper is not an IfcPort, the getter returns Nothing rather
        ' than raising an error.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPortToElement_RelatingPort)), IfcPort)
      End Get
      Set(ByVal value As IfcPort)
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPortToElement_RelatingPort, value.Row)
      End Set
    End Property

    Public Property RelatedElement As IfcElement
      Get
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPortToElement_RelatedElement)), IfcElement)
      End Get
      Set(ByVal value As IfcElement)
        ' The element is stored by its Row alone. A Nothing argument fails on value.Row, so the
        ' reference cannot be cleared through this setter.
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPortToElement_RelatedElement, value.Row)
      End Set
    End Property

  End Class
End Namespace
