' A layer with the same Process signature as ICubeModelLayer, over one model.
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands

Namespace Layers
Public Interface IModelLayer
    Sub Process(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
End Interface
End Namespace
