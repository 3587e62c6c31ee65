Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
''' <summary>Defines an area swept in space</summary>
''' <remarks>This abstract entity defines the fundamental characteristics of a solid determined by sweeping a cross sectional profile
''' through space. The IfcSweptAreaSolid is the parent entity of types of solid that are created by a specific 'path'
''' to sweep an area (cross section).
''' A cross sectional profile is swept along a path (space curve) and an optional directrix to generate the solid. The cross section
''' is positioned normal to the path (and the directrix).
''' Inverse attributes are:
''' NONE</remarks>
Public MustInherit Class IfcSweptAreaSolid
  Inherits IfcSolidModel
  Protected Sub New(row As Row)
    MyBase.New(row)
  End Sub
  ''' <summary>
  ''' Unlike IfcSurfaceTexture, this passes the flag on to IfcSolidModel, so the base chain decides
  ''' how the table is set up.
  ''' </summary>
  Protected Sub New(dummy As Boolean)
    MyBase.New(dummy)
  End Sub
  Public Property SweptArea As IfcProfileDef
    Get
      ' Returns Nothing if the referenced row wraps something other than an IfcProfileDef, for
      ' example a row of an unexpected type.
      Dim row = GetReferencedRow(932668)
      Dim wrapper = Factory.GetWrapper(row)
      If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcProfileDef Then
        Return DirectCast(wrapper, IfcProfileDef)
      End If
      Return Nothing
    End Get
    Set
      ' Value must not be Nothing, since Value.Row is read without a check.
      SetReferencedRow(932668, Value.Row)
    End Set
  End Property

  ''' <summary>Local position of the cross section.</summary>
  Public Property Position As IfcAxis2Placement3D
    Get
      ' Returns Nothing for a missing reference or for one that is not an IfcAxis2Placement3D.
      Dim row = GetReferencedRow(932740)
      Dim wrapper = Factory.GetWrapper(row)
      If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcAxis2Placement3D Then
        Return DirectCast(wrapper, IfcAxis2Placement3D)
      End If
      Return Nothing
    End Get
    Set
      SetReferencedRow(932740, Value.Row)
    End Set
  End Property

End Class
End Namespace
