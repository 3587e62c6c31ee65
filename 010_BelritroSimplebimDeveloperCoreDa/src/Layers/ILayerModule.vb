' A module, as IModule defines, that also processes one model through Process.
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Layers
Public Interface ILayerModule
    Inherits IModule

    Sub Process(ByVal model As Model)
End Interface
End Namespace
