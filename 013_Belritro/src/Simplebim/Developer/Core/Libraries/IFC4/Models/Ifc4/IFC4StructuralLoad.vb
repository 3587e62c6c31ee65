Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

End Namespace
