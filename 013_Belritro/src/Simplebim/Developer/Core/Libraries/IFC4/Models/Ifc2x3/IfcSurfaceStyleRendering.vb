' Wraps one row of the IfcSurfaceStyleRendering table, exposing its transparency and reflectance
' method as typed properties over numbered attribute slots, while the surface colour comes from
' the shading base class.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Object as shader attributes</summary>
''' <remarks>Conceptual entity representing attributes that describe possible shader objects.
''' Inverse attributes are:
''' NONE</remarks>
Public Class IfcSurfaceStyleRendering
  Inherits IfcSurfaceStyleShading
  Public Sub New(row As Row)
    MyBase.New(row)
  End Sub
  Public Sub New(model As Model)
    ' Passing True goes through the base's protected constructor, which binds no table, so
    ' SetTable can bind the rendering table rather than the shading one.
    MyBase.New(True)
    SetTable(model.Tables("IfcSurfaceStyleRendering"), False)
  End Sub
  Public Property Transparency As Double?
    Get
      Return GetDoubleValue(991282)
    End Get
    Set
      SetDoubleValueIfChanged(991282, Value)
    End Set
  End Property

  Public Property ReflectanceMethod As String
    Get
      Return GetStringValue(991988)
    End Get
    Set
      SetStringValueIfChanged(991988, Value)
    End Set
  End Property

End Class
End Namespace
