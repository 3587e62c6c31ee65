' Wraps a closed-profile row whose outline is one referenced curve. It can wrap an existing row,
' or be built from a model, which binds the new wrapper to the closed-profile table. OuterCurve
' resolves the reference through the shared wrapper factory.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcArbitraryClosedProfileDef
  Inherits IfcProfileDef

  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  ''' <summary>
  ''' Chained by subclasses, which then call SetTable with their own table, as
  ''' IfcArbitraryProfileDefWithVoids does.
  ''' </summary>
  Protected Sub New(dummy As Boolean)
    MyBase.New(dummy)
  End Sub

  Public Sub New(model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables("ifcarbitraryclosedprofiledef")
    SetTable(table, False)
  End Sub

  Public Property OuterCurve() As IfcCurve
    Get
      Dim objectValue As Ifc4Base
      objectValue = Ifc4Base.Factory.GetWrapper(GetReferencedRow("outercurve"))
      If objectValue IsNot Nothing AndAlso TypeOf objectValue Is IfcCurve Then
        Return DirectCast(objectValue, IfcCurve)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal value As IfcCurve)
      ' value must not be Nothing, since its Row is read before the reference is stored.
      SetReferencedRow("outercurve", value.Row)
    End Set
  End Property

End Class

End Namespace
