' Extends the FlatLayer class, which implements the DataCube ILayerModule interface, with one
' private identity field and a compose region that holds no code.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports DCLibraries = Belritro.simplebim.Developer.Core.Libraries.DC
Imports DCQuery = Belritro.simplebim.Developer.Core.DataCube.Query
Imports IFCClassifications = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications
Imports IFCIdentities = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities
Imports Modules = Belritro.simplebim.Developer.Core.Modules.IFC2x3Layers

''' <summary>
''' IFC Model As FlatModel Conversion Module
''' </summary>
''' <remarks></remarks>
Partial Public NotInheritable Class FlatLayer
    Implements DataCube.Layers.ILayerModule

    ''' <summary>
    ''' Only FlatLayer's own members can read or replace this identity, and it is Nothing until one
    ''' of them assigns it.
    ''' </summary>
    Private ColumnGUID As Identification.IdentityBase

#Region "COMPOSE Implementation"
#End Region

End Class
