' Exposes a data-cube row as a relationship that declares a list of definitions within one
' context. RelatingContext is returned only when the wrapped row is an IfcContext.
' RelatedDefinitions is read from its column and wrapped row by row. The setters write the
' wrappers' rows back.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Public Class IfcRelDeclares
  Inherits IfcRelationship

#Region "Constructors"
  Public Sub New(ByVal row As Row)
    MyBase.New(row)
  End Sub

  Public Sub New(ByVal model As Model)
    MyBase.New(True)
    Dim table As Table = model.Tables(KEYS.TABLE_NAMES.IFC_REL_DECLARES)
    SetTable(table, False)
  End Sub
#End Region

#Region "Attributes"
  Public Property RelatingContext() As IfcContext
    Get
      Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(KEYS.COLUMN_NAMES.RELATING_CONTEXT))

      If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcContext Then
        Return wrapper
      End If

      Return Nothing
    End Get

    Set(ByVal value As IfcContext)
      ' The value must not be Nothing, because its Row is read before the reference is stored.
      SetReferencedRow(KEYS.COLUMN_NAMES.RELATING_CONTEXT, value.Row)
    End Set
  End Property

  Public Property RelatedDefinitions() As List(Of Ifc4Base)
    Get
      Dim result As List(Of Ifc4Base) = New List(Of Ifc4Base)()
      Dim list As List(Of Row) = GetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_DEFINITIONS)

      If list IsNot Nothing AndAlso list.Count > 0 Then

        For Each currRow In list
          Dim wrapper As Ifc4Base = Factory.GetWrapper(currRow)

          ' Because wrapper is already declared As Ifc4Base, this TypeOf test passes for every
          ' non-Nothing wrapper. Only rows that the factory returns as Nothing are left out.
          If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is Ifc4Base Then
            result.Add(wrapper)
          End If
        Next
      End If

      Return result
    End Get

    Set(ByVal value As List(Of Ifc4Base))
      Dim list As List(Of Row) = New List(Of Row)()

      For Each wrapper As Ifc4Base In value
        list.Add(wrapper.Row)
      Next

      SetReferencedRowList(KEYS.COLUMN_NAMES.RELATED_DEFINITIONS, list)
    End Set
  End Property
#End Region

End Class
End Namespace
