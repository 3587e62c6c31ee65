Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Progress

Partial Public NotInheritable Class FlatLayer
    Implements ILayerModule, IWithProgressReporting, IWithModuleConfiguration
#Region " layer module internal functions"

    ''' <summary>
    ''' A dictionary of unit definition by unit type
    ''' </summary>
    Private _unitsByType As Dictionary(Of UnitType, UnitDefinitionBase)





#End Region


End Class
