' Interfaces for items with a 3D appearance. Such an item can link to a parent of the same
' interface, take or drop an override by String key, and report color and transparency through Try
' methods. The on/off variant adds a settable enabled flag.
Imports System.Drawing

Namespace ReferenceGeometry

Public Interface IWithAppearance3D
  ReadOnly Property HasAppearance3DParent() As Boolean
  ReadOnly Property Appearance3DParent() As IWithAppearance3D
  Sub SetAppearance3DOverride(ByVal key As String)
  Sub RemoveAppearance3DOverride()

  Function TryGetAppearance3DColor(ByRef color As Color) As Boolean
  Function TryGetAppearance3DTransparency(ByRef transparency As ReferenceGeometry.Transparency) As Boolean

End Interface

Public Interface IWithOnOffAppearance3D
  Inherits IWithAppearance3D
  Property Appearance3DEnabled() As Boolean
End Interface
End Namespace
