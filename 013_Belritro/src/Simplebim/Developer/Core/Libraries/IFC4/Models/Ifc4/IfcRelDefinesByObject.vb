' Exposes a data-cube row as a relationship that links one relating object to a list of related
' objects, both typed as IfcObject. Each getter wraps the referenced rows with Factory.GetWrapper
' and discards anything that is not an IfcObject. Each setter collects the wrappers' Row values
' and stores them under the matching column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Public Class IfcRelDefinesByObject
  Inherits IfcRelDefines

#Region "Constructors"
  Public Sub New(ByVal row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(ByVal model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables(KEYS.TABLE_NAMES.IFC_REL_DEFINES_BY_OBJECT)
    SetTable(table, False)
  End Sub
#End Region

#Region "Attributes"
  Public Property RelatedObjects() As List(Of IfcObject)
    Get
      Dim result As List(Of IfcObject) = New List(Of IfcObject)()
      ' The list may come back as Nothing or empty. In either case the getter returns an empty
      ' list, never Nothing.
      Dim list As List(Of Row) = GetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_OBJECTS)

      If list IsNot Nothing AndAlso list.Count > 0 Then

        For Each currRow In list
          Dim wrapper As Ifc4Base = Factory.GetWrapper(currRow)

          If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcObject Then
            result.Add(wrapper)
          End If
        Next
      End If

      Return result
    End Get

    Set(ByVal value As List(Of IfcObject))
      Dim list As List(Of Row) = New List(Of Row)()

      For Each wrapper As IfcObject In value
        list.Add(wrapper.Row)
      Next

      SetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_OBJECTS, list)
    End Set
  End Property

  Public Property RelatingObject() As IfcObject
    Get
      Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(KEYS.COLUMN_NAMES.RELATING_OBJECT))

      If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcObject Then
        Return wrapper
      End If

      Return Nothing
    End Get

    Set(ByVal value As IfcObject)
      ' Storing value.Row requires a non-Nothing value.
      SetReferencedRow(KEYS.COLUMN_NAMES.RELATING_OBJECT, value.Row)
    End Set
  End Property
#End Region

End Class
End Namespace
