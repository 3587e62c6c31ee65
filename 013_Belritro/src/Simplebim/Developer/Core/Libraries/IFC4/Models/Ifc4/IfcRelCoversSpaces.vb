' Exposes a data-cube row as a relationship between one space and its coverings. Referenced rows
' come from named columns, Factory.GetWrapper turns them into typed objects, and results that are
' Nothing or of the wrong type are skipped.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Public Class IfcRelCoversSpaces
  Inherits IfcRelConnects

#Region "Constructors"
  Public Sub New(ByVal row As Row)
    MyBase.New(row)
  End Sub

  ''' <summary>
  ''' Creates a new wrapper instead of wrapping an existing row. The base is first built through its
  ''' Boolean overload. Then the model's covers-spaces table is looked up by key and passed to
  ''' SetTable.
  ''' </summary>
  Public Sub New(ByVal model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables(KEYS.TABLE_NAMES.IFC_REL_COVERS_SPACES)
    SetTable(table, False)
  End Sub
#End Region

#Region "Attributes"
  Public Property RelatingSpace() As IfcSpace
    Get
      Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(KEYS.COLUMN_NAMES.RELATING_SPACE))

      If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcSpace Then
        Return wrapper
      End If

      Return Nothing
    End Get

    Set(ByVal value As IfcSpace)
      SetReferencedRow(KEYS.COLUMN_NAMES.RELATING_SPACE, value.Row)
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
