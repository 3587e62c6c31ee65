' Wraps an open-profile row whose shape is one referenced bounded curve. The row constructor wraps
' existing data, and the model constructor binds a new wrapper to the open-profile table. Curve
' reads and writes that single reference.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcArbitraryOpenProfileDef
  Inherits IfcProfileDef

  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  Protected Sub New(dummy As Boolean)
    MyBase.New(dummy)
  End Sub

  Public Sub New(model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables("ifcarbitraryopenprofiledef")
    SetTable(table, False)
  End Sub

  Public Property Curve() As IfcBoundedCurve
    Get
      Dim objectValue As Ifc4Base
      objectValue = Ifc4Base.Factory.GetWrapper(GetReferencedRow("curve"))
      ' Only bounded-curve wrappers come back. Any other referenced type, or no reference at all,
      ' gives Nothing.
      If objectValue IsNot Nothing AndAlso TypeOf objectValue Is IfcBoundedCurve Then
        Return DirectCast(objectValue, IfcBoundedCurve)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As IfcBoundedCurve)
      SetReferencedRow("curve", value.Row)
    End Set
  End Property

End Class

End Namespace
