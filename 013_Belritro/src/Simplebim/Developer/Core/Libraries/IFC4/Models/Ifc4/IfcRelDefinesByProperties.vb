' Exposes a data-cube row as a defines relationship whose related side is a list of object
' definitions. RelatedObjects reads rows from the RELATED_OBJECTS column, wraps each one through
' Factory.GetWrapper, and keeps only IfcObjectDefinition instances. Assigning a list stores each
' wrapper's Row back in that column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Public Class IfcRelDefinesByProperties
  Inherits IfcRelDefines

#Region "Constructors"
  Public Sub New(ByVal row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(ByVal model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables(KEYS.TABLE_NAMES.IFC_REL_DEFINES_BY_PROPERTIES)
    SetTable(table, False)
  End Sub
#End Region

#Region "Attributes"
  Public Property RelatedObjects() As List(Of IfcObjectDefinition)
    Get
      Dim result As List(Of IfcObjectDefinition) = New List(Of IfcObjectDefinition)()
      Dim list As List(Of Row) = GetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_OBJECTS)

      If list IsNot Nothing AndAlso list.Count > 0 Then

        For Each currRow In list
          Dim wrapper As Ifc4Base = Factory.GetWrapper(currRow)

          If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcObjectDefinition Then
            result.Add(wrapper)
          End If
        Next
      End If

      Return result
    End Get

    Set(ByVal value As List(Of IfcObjectDefinition))
      Dim list As List(Of Row) = New List(Of Row)()

      ' The value and every item in it must be non-Nothing, because each item's Row is read before
      ' the column is written.
      For Each wrapper As IfcObjectDefinition In value
        list.Add(wrapper.Row)
      Next

      SetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_OBJECTS, list)
    End Set
  End Property
#End Region

End Class
End Namespace
