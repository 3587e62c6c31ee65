Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace ReferenceGeometry

End Namespace
