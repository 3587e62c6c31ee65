' Exposes a data-cube row as a relationship between one building element and the coverings
' attached to it. The single reference is read by wrapping the row held in
' RELATING_BUILDING_ELEMENT, and it is returned only if it is an IfcElement. The covering list is
' built item by item from RELATED_COVERINGS in the same way. The setters store the Row objects of
' the given wrappers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Public Class IfcRelCoversBldgElements
  Inherits IfcRelConnects

#Region "Constructors"
  Public Sub New(ByVal row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(ByVal model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables(KEYS.TABLE_NAMES.IFC_REL_COVERS_BLDG_ELEMENTS)
    SetTable(table, False)
  End Sub
#End Region

#Region "Attributes"
  Public Property RelatingBuildingElement() As IfcElement
    Get
      Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(KEYS.COLUMN_NAMES.RELATING_BUILDING_ELEMENT))

      If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcElement Then
        ' The TypeOf test above ensures that the implicit conversion from Ifc4Base to IfcElement
        ' succeeds. Any other wrapper type yields Nothing instead of an error.
        Return wrapper
      End If

      Return Nothing
    End Get

    Set(ByVal value As IfcElement)
      SetReferencedRow(KEYS.COLUMN_NAMES.RELATING_BUILDING_ELEMENT, value.Row)
    End Set
  End Property

  Public Property RelatedCoverings() As List(Of IfcCovering)
    Get
      Dim result As List(Of IfcCovering) = New List(Of IfcCovering)()
      Dim list As List(Of Row) = GetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_COVERINGS)

      If list IsNot Nothing AndAlso list.Count > 0 Then

        For Each currRow In list
          Dim wrapper As Ifc4Base = Factory.GetWrapper(currRow)

          If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcCovering Then
            result.Add(wrapper)
          End If
        Next
      End If

      Return result
    End Get

    Set(ByVal value As List(Of IfcCovering))
      Dim list As List(Of Row) = New List(Of Row)()

      For Each wrapper As IfcCovering In value
        list.Add(wrapper.Row)
      Next

      SetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_COVERINGS, list)
    End Set
  End Property
#End Region

End Class
End Namespace
