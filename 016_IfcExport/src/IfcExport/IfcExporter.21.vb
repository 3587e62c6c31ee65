Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Units
Imports StringLookup

Namespace IfcExport

    Partial Friend NotInheritable Class IfcExporter






    End Class

End Namespace
