' Extends the closed profile with a list of inner curves stored as row references. InnerCurves
' converts between those rows and curve wrappers in both directions. The model constructor chains
' through the base's protected Boolean constructor and then binds to the voids table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcArbitraryProfileDefWithVoids
  Inherits IfcArbitraryClosedProfileDef

  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables("ifcarbitraryprofiledefwithvoids")
    SetTable(table, False)
  End Sub

  Public Property InnerCurves() As List(Of IfcCurve)
    Get
      ' A fresh list is built on each read, so editing it changes nothing in the model. Assign the
      ' whole list back through the setter.
      Dim list As New List(Of IfcCurve)
      Dim rowList As List(Of Row) = GetReferencedRowList("innercurves")
      If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
        For Each row As Row In rowList
          Dim entity As Ifc4Base = Ifc4Base.Factory.GetWrapper(row)
          ' Rows that do not wrap as curves are dropped, so the result can be shorter than the
          ' stored list.
          If entity IsNot Nothing AndAlso TypeOf entity Is IfcCurve Then
            list.Add(DirectCast(entity, IfcCurve))
          End If
        Next
      End If
      Return list
    End Get
    Set(value As List(Of IfcCurve))
      Dim rowList As New List(Of Row)
      ' value and each of its entries must not be Nothing, since every entry's Row is read.
      For Each entity As IfcCurve In value
        rowList.Add(entity.Row)
      Next
      SetReferencedRowList("innercurves", rowList)
    End Set
  End Property

End Class

End Namespace
