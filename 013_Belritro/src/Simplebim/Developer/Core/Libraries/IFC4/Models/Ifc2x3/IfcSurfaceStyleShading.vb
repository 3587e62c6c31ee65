Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Color as positional shader attributes</summary>
''' <remarks>This defines the surface color of a surface style based on a shader. The color may not matter for rendering if it is
''' overridden by the diffuse color in the shader; however it shall be set for other applications that use color only.
''' Inverse attributes are:
''' NONE</remarks>
Public Class IfcSurfaceStyleShading
  Inherits Ifc2x3Base
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  ''' <summary>
  ''' The parameter is ignored. This overload binds no table, so a subclass must call SetTable
  ''' itself after it.
  ''' </summary>
  Protected Sub New(dummy As Boolean)
    MyBase.New()
  End Sub
  Public Sub New(model As Model)
    MyBase.New()
    SetTable(model.Tables("IfcSurfaceStyleShading"), False)
  End Sub
  Public Property SurfaceColour As IfcColourRgb
    Get
      ' Returns Nothing when no wrapper comes back or when the referenced row wraps a type other
      ' than IfcColourRgb.
      Dim row = GetReferencedRow(991192)
      Dim wrapper = Factory.GetWrapper(row)
      If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcColourRgb Then
        Return DirectCast(wrapper, IfcColourRgb)
      End If
      Return Nothing
    End Get
    Set
      ' Value must not be Nothing, because its Row is read directly.
      SetReferencedRow(991192, Value.Row)
    End Set
  End Property

End Class
End Namespace
