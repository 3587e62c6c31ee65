' Wraps one row of the IfcSurfaceStyleWithTextures table and exposes its texture references as a
' typed list, turning stored rows into wrapper objects and back.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Collection of textures for rendering a style on a surface</summary>
''' <remarks>Inverse attributes are:
''' NONE</remarks>
Public Class IfcSurfaceStyleWithTextures
  Inherits Ifc2x3Base
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  Public Sub New(model As Model)
    MyBase.New()
    SetTable(model.Tables("IfcSurfaceStyleWithTextures"), False)
  End Sub
  Public Property Textures As List(Of IfcSurfaceTexture)
    Get
      ' A new list is built on each read and is never Nothing, so adding to it leaves the model
      ' unchanged until it is assigned back.
      Dim result As New List(Of IfcSurfaceTexture)
      Dim rows = GetReferencedRowList(992224)
      If (rows IsNot Nothing AndAlso rows.Count > 0) Then
        For Each row As Row In rows
          Dim wrapper = Factory.GetWrapper(row)
          ' Rows whose wrapper is not an IfcSurfaceTexture are skipped, so the result can be
          ' shorter than the stored reference list.
          If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcSurfaceTexture Then
            result.Add(DirectCast(wrapper, IfcSurfaceTexture))
          End If
        Next
      End If
      Return result
    End Get
    Set
      Dim rows As New List(Of Row)
      For Each item As IfcSurfaceTexture In Value
        rows.Add(item.Row)
      Next
      ' Replaces the whole reference list, keeping the order of the given items.
      SetReferencedRowList(992224, rows)
    End Set
  End Property

End Class
End Namespace
