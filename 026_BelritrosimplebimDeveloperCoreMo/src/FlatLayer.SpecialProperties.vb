Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities

Partial Public NotInheritable Class FlatLayer
    Implements DataCube.Layers.ILayerModule
    Implements Progress.IWithProgressReporting

    Implements IWithModuleConfiguration

#Region "Special Properties"





#End Region



End Class
