Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.Belritro.simplebim.Developer.Core

Namespace DataCube
Namespace Geometry


''' <summary>
''' GeometryType is a one to one related definition according to the corresponding IFC EXPRESS schema.
''' </summary>
''' <remarks></remarks>
Public Enum GeometryType As Byte
  ''' <summary>
  ''' The values are implicit from 0 in declaration order, so Point3D is 1 and CartesianPointList is
  ''' 17. Inserting a member renumbers every member after it.
  ''' </summary>
  Unknown

  Point3D

  Direction3D

  Polyline3D

  Face3D
  Feature3D

  FacetedBrep
  FacetedBrepWithVoids
  FaceBasedSurfaceModel
  ShellBasedSurfaceModel

  ConnectedFaceSet

  ClosedShell
  OpenShell
  FaceBound
  FaceOuterBound

  Polyline
  Polyloop
  ''' <summary>
  ''' A separate DataCube.GeometryType uses different numbers, so qualify the name when both
  ''' namespaces are imported.
  ''' </summary>
  CartesianPointList

End Enum
End Namespace
End Namespace
End Namespace
