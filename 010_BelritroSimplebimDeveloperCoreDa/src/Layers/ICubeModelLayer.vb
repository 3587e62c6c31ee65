' A layer that works on one model through one Process call.
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands

Namespace Layers
Public Interface ICubeModelLayer
    Sub Process(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
End Interface
End Namespace
