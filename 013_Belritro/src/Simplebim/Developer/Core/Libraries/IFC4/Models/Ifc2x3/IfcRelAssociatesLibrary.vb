' Exposes the library reference of an association row as a property on top of what
' IfcRelAssociates provides. An instance either wraps an existing row or is bound to this type's
' table in a model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
  Public Class IfcRelAssociatesLibrary
    Inherits IfcRelAssociates

    Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Goes through the base's Boolean constructor instead of a row. It then takes the table stored
    ''' under this type's table name from the model and binds to it with SetTable.
    ''' </summary>
    Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(Ifc2x3TableNames.IfcRelAssociatesLibrary)
      SetTable(table, False)
    End Sub

    Public Property RelatingLibrary As Ifc2x3Base
      Get
        ' The factory wrapper is returned as Ifc2x3Base with no cast, so any wrapper type the
        ' referenced row maps to comes through unchanged.
        Return Factory.GetWrapper(GetReferencedRow(Ifc2x3ColumnNames.IfcRelAssociatesLibrary_RelatingLibrary))
      End Get
      Set(ByVal value As Ifc2x3Base)
        ' value must not be Nothing, because its Row is read to store the reference.
        SetReferencedRow(Ifc2x3ColumnNames.IfcRelAssociatesLibrary_RelatingLibrary, value.Row)
      End Set
    End Property

  End Class
End Namespace
