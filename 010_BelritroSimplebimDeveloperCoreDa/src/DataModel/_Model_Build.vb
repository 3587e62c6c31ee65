Imports Belritro.simplebim.Developer.Core.DataCube.Geometry

Namespace DataModel

End Namespace
