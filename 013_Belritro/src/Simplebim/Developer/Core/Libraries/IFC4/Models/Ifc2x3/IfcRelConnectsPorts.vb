' Wraps a port-to-port connection row with three references: the two ports and an element. Each
' reference is read through Factory.GetWrapper plus TryCast, and each is written as the Row of a
' typed wrapper. The row and model constructors behave as in the other relationship wrappers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelConnectsPorts
    Inherits IfcRelConnects

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The table is looked up under this type's own table name before SetTable binds it. The
    ''' Boolean passed to the base carries no table.
    ''' </summary>
    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelConnectsPorts)
      SetTable(table, False)
    End Sub

    Public Property RelatingPort As IfcPort
      Get
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPorts_RelatingPort)), IfcPort)
      End Get
      Set(ByVal value As IfcPort)
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPorts_RelatingPort, value.Row)
      End Set
    End Property

    Public Property RelatedPort As IfcPort
      Get
        ' The getter reads a different column from RelatingPort. Both narrow to IfcPort, so a
        ' wrapper of another type gives Nothing.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPorts_RelatedPort)), IfcPort)
      End Get
      Set(ByVal value As IfcPort)
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPorts_RelatedPort, value.Row)
      End Set
    End Property

    Public Property RealizingElement As IfcElement
      Get
        ' The element is narrowed to IfcElement. Any other wrapper type reads back as Nothing.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPorts_RealizingElement)), IfcElement)
      End Get
      Set(ByVal value As IfcElement)
        ' The setter is typed IfcElement and stores value.Row, so value must not be Nothing.
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelConnectsPorts_RealizingElement, value.Row)
      End Set
    End Property

  End Class
End Namespace
