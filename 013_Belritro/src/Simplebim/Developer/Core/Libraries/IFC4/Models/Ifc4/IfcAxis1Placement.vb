' Wraps a one-axis placement row, adding a referenced direction to the placement base. Axis
' resolves the reference through the shared wrapper factory and returns Nothing unless the row
' wraps as a direction.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcAxis1Placement
  Inherits IfcPlacement

  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables("ifcaxis1placement")
    SetTable(table, False)
  End Sub

  Public Property Axis() As IfcDirection
    Get
      Dim objectValue As Ifc4Base
      objectValue = Ifc4Base.Factory.GetWrapper(GetReferencedRow("axis"))
      If objectValue IsNot Nothing AndAlso TypeOf objectValue Is IfcDirection Then
        Return DirectCast(objectValue, IfcDirection)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As IfcDirection)
      ' value must not be Nothing, because its Row is read before the reference is stored.
      SetReferencedRow("axis", value.Row)
    End Set
  End Property

End Class

End Namespace
