' Exposes a data-cube row as a relationship that ties a list of property set definitions to one
' property set template. RelatedPropertySets and RelatingTemplate both resolve referenced rows
' through Factory.GetWrapper and drop anything of the wrong type. Their setters write the wrapper
' rows back to the RELATED_PROPERTY_SETS and RELATING_TEMPLATE columns.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Public Class IfcRelDefinesByTemplate
  Inherits IfcRelDefines

#Region "Constructors"
  Public Sub New(ByVal row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(ByVal model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables(KEYS.TABLE_NAMES.IFC_REL_DEFINES_BY_TEMPLATE)
    SetTable(table, False)
  End Sub
#End Region

#Region "Attributes"
  Public Property RelatedPropertySets() As List(Of IfcPropertySetDefinition)
    Get
      Dim result As List(Of IfcPropertySetDefinition) = New List(Of IfcPropertySetDefinition)()
      Dim list As List(Of Row) = GetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_PROPERTY_SETS)

      If list IsNot Nothing AndAlso list.Count > 0 Then

        For Each currRow In list
          Dim wrapper As Ifc4Base = Factory.GetWrapper(currRow)

          ' For example, if the column references two rows and only the first wraps to an
          ' IfcPropertySetDefinition, the second is skipped. The result then holds one item, kept
          ' in the order returned by GetReferencedRowList.
          If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcPropertySetDefinition Then
            result.Add(wrapper)
          End If
        Next
      End If

      Return result
    End Get

    Set(ByVal value As List(Of IfcPropertySetDefinition))
      Dim list As List(Of Row) = New List(Of Row)()

      For Each wrapper As IfcPropertySetDefinition In value
        list.Add(wrapper.Row)
      Next

      SetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_PROPERTY_SETS, list)
    End Set
  End Property

  Public Property RelatingTemplate() As IfcPropertySetTemplate
    Get
      Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(KEYS.COLUMN_NAMES.RELATING_TEMPLATE))

      ' A wrapper of any other type gives Nothing, so callers cannot tell a mismatched reference
      ' apart from a row that could not be wrapped.
      If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcPropertySetTemplate Then
        Return wrapper
      End If

      Return Nothing
    End Get

    Set(ByVal value As IfcPropertySetTemplate)
      SetReferencedRow(KEYS.COLUMN_NAMES.RELATING_TEMPLATE, value.Row)
    End Set
  End Property
#End Region

End Class
End Namespace
