' Wraps an IfcMirroredProfileDef row, either an existing Row or a new instance on the model's
' table 479078. It declares no attributes of its own, so every property comes from
' IfcDerivedProfileDef.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Public Class IfcMirroredProfileDef : Inherits IfcDerivedProfileDef

    Public Sub New(row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
      MyBase.New(True)
      Dim table = model.Tables.Item(479078)
      Me.SetTable(table, False)
    End Sub

  End Class

End Namespace
