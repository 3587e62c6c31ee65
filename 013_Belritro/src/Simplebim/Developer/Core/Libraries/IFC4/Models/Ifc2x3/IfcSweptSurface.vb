Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Surface defined by a profile along a curve</summary>
''' <remarks>The definition of the profile are made relative to the axis points of the profile as defined in the IfcProfileDef
''' schema, which is itself defined. The as usual, any 2D representation of the profile can be used as well as any 3D
''' (planar curve) representation.
''' Rules:
''' The IfcAxis2Placement3D.P[3] (Z-axis) of the Position placement should be parallel to the RefDirection direction.
''' The Profile geometry must be a planar curve (laying in the XY plane of the Position placement) - the Profile geometry is not
''' repositioned to be within that plane by this surface definition.
''' The resulting surface is swept along the RefDirection starting at the SweptCurve.
''' Note: If the profile is arbitrary (open or closed), a area bound is created to close the surface.
''' Inverse attributes are:
''' NONE</remarks>
Public MustInherit Class IfcSweptSurface
  Inherits IfcSurface
  Protected Sub New(row As Row)
    MyBase.New(row)
  End Sub
  ''' <summary>
  ''' The flag is passed on to IfcSurface, and the concrete subclass binds its own table afterwards.
  ''' </summary>
  Protected Sub New(dummy As Boolean)
    MyBase.New(dummy)
  End Sub
  ''' <summary>The 2D geometric curve that defines the profile</summary>
  Public Property SweptCurve As IfcProfileDef
    Get
      ' Returns Nothing when the reference is missing or is not an IfcProfileDef, so callers must
      ' check before use.
      Dim row = GetReferencedRow(989716)
      Dim wrapper = Factory.GetWrapper(row)
      If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcProfileDef Then
        Return DirectCast(wrapper, IfcProfileDef)
      End If
      Return Nothing
    End Get
    Set
      ' Value must not be Nothing, because Value.Row is read directly. The same holds for
      ' Position.
      SetReferencedRow(989716, Value.Row)
    End Set
  End Property

  ''' <summary>The position and orientation for which the curve is defined, the XY plane containing the curve defines the plane in
  ''' which the profile lies. It also includes the effect of the profile's mirror placement.</summary>
  Public Property Position As IfcAxis2Placement3D
    Get
      ' Returns Nothing when the reference is missing or is not an IfcAxis2Placement3D. Position
      ' is read separately from SweptCurve; neither is required by the other here.
      Dim row = GetReferencedRow(989786)
      Dim wrapper = Factory.GetWrapper(row)
      If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcAxis2Placement3D Then
        Return DirectCast(wrapper, IfcAxis2Placement3D)
      End If
      Return Nothing
    End Get
    Set
      SetReferencedRow(989786, Value.Row)
    End Set
  End Property

End Class
End Namespace
