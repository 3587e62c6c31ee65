' Typed wrapper over a model row for construction resource types, exposing BaseCosts and
' BaseQuantity as wrapper objects. Getters resolve the referenced rows through Factory.GetWrapper
' and keep only wrappers of the expected type. Setters store the Row behind each given wrapper, so
' value.Row on a Nothing value throws.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public MustInherit Class IfcConstructionResourceType
  Inherits IfcTypeResource

#Region "Constructors"
  Protected Sub New(row As Row)
    MyBase.New(row)
  End Sub

  Protected Sub New(dummy As Boolean)
    MyBase.New(dummy)
  End Sub
#End Region


#Region "Properties"
  ''' <summary>
  ''' Each read builds a fresh list, so adding to it changes nothing until the list is assigned
  ''' back. Rows whose wrapper is not an IfcAppliedValue are skipped: three stored rows, one of
  ''' another type, yield two items.
  ''' </summary>
  Public Property BaseCosts As List(Of IfcAppliedValue)
    Get
      Dim returnItems As New List(Of IfcAppliedValue)
      Dim rows = GetReferencedRowList("BaseCosts")
      If (Not rows Is Nothing AndAlso rows.Count > 0) Then
        For Each referencedRow As Row In rows
          Dim wrapper = Factory.GetWrapper(referencedRow)
          If (Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcAppliedValue) Then

            returnItems.Add(DirectCast(wrapper, IfcAppliedValue))
          End If
        Next
      End If
      Return returnItems
    End Get
    Set(value As List(Of IfcAppliedValue))
      Dim valueRows = New List(Of Row)
      For Each item In value
        valueRows.Add(item.Row)
      Next
      SetReferencedRowList("BaseCosts", valueRows)
    End Set
  End Property

  Public Property BaseQuantity As IfcPhysicalQuantity
    Get
      Dim wrapper = Factory.GetWrapper(GetReferencedRow("BaseQuantity"))
      If (Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcPhysicalQuantity) Then
        Return DirectCast(wrapper, IfcPhysicalQuantity)
      Else
        Return Nothing
      End If
    End Get
    Set(value As IfcPhysicalQuantity)
      SetReferencedRow("BaseQuantity", value.Row)
    End Set
  End Property

#End Region
End Class

End Namespace
