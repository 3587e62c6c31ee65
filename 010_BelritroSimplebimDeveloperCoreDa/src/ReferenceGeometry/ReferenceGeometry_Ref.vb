Imports Belritro.simplebim.Developer.Core.DataCube.Geometry
Namespace ReferenceGeometry

End Namespace
