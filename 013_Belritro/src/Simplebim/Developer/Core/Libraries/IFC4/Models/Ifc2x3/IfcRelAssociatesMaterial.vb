' Gives typed access to the material reference of a material-association row. The row-based
' constructor wraps existing data, and the model-based one binds a new instance to this type's
' table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelAssociatesMaterial
    Inherits IfcRelAssociates

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The model must expose a table under this type's table name, since the lookup result is
    ''' passed straight to SetTable.
    ''' </summary>
    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelAssociatesMaterial)
      SetTable(table, False)
    End Sub

    Public Property RelatingMaterial As Ifc2x3Base
      Get
        ' There is no TryCast here: callers get the plain Ifc2x3Base wrapper and must check its
        ' concrete type themselves.
        Return Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelAssociatesMaterial_RelatingMaterial))
      End Get
      Set(ByVal value As Ifc2x3Base)
        ' Only the wrapped Row is stored, so passing Nothing fails when value.Row is read.
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelAssociatesMaterial_RelatingMaterial, value.Row)
      End Set
    End Property

  End Class
End Namespace
