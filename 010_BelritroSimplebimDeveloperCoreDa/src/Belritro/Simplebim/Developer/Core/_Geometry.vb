Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.Belritro.simplebim.Developer.Core
Namespace DataCube
Namespace Geometry

End Namespace
End Namespace
End Namespace
