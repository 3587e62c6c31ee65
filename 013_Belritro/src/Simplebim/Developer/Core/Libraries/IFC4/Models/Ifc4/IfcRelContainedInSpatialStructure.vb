' Exposes a data-cube row as a relationship that places a list of products in one spatial element.
' The getters read referenced rows from a named column, wrap each one through Factory.GetWrapper,
' and keep only wrappers of the expected type. The setters write the wrappers' rows back to the
' same column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Public Class IfcRelContainedInSpatialStructure
  Inherits IfcRelConnects

#Region "Constructors"
  Public Sub New(ByVal row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(ByVal model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables(KEYS.TABLE_NAMES.IFC_REL_CONTAINED_IN_SPATIAL_STRUCTURE)
    SetTable(table, False)
  End Sub
#End Region

#Region "Attributes"
  Public Property RelatedElements() As List(Of IfcProduct)
    Get
      Dim result As List(Of IfcProduct) = New List(Of IfcProduct)()
      Dim list As List(Of Row) = GetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_ELEMENTS)

      If list IsNot Nothing AndAlso list.Count > 0 Then

        For Each currRow In list
          Dim wrapper As Ifc4Base = Factory.GetWrapper(currRow)

          ' Rows that wrap to Nothing or to another type are dropped. For example, three
          ' referenced rows, where one wraps to Nothing and one to a non-product, give a one-item
          ' list.
          If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcProduct Then
            result.Add(wrapper)
          End If
        Next
      End If

      Return result
    End Get

    Set(ByVal value As List(Of IfcProduct))
      Dim list As List(Of Row) = New List(Of Row)()

      ' The getter returns a fresh list, so edits to it reach the row only when the list is
      ' assigned back through this setter. The value and each of its items must be non-Nothing,
      ' because each item's Row is read.
      For Each wrapper As IfcProduct In value
        list.Add(wrapper.Row)
      Next

      SetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_ELEMENTS, list)
    End Set
  End Property

  Public Property RelatingStructure() As IfcSpatialElement
    Get
      Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(KEYS.COLUMN_NAMES.RELATING_STRUCTURE))

      If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcSpatialElement Then
        Return wrapper
      End If

      Return Nothing
    End Get

    Set(ByVal value As IfcSpatialElement)
      SetReferencedRow(KEYS.COLUMN_NAMES.RELATING_STRUCTURE, value.Row)
    End Set
  End Property
#End Region

End Class
End Namespace
