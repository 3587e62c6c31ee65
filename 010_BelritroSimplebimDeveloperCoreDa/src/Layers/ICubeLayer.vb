' A layer that works on a whole cube through one Process call.
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands

Namespace Layers
Public Interface ICubeLayer
    Sub Process(ByVal cube As Cube)
End Interface
End Namespace
