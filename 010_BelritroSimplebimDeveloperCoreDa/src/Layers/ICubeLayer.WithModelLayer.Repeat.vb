' Two single-method layer contracts: one processes a whole Cube and the other a single
' DataModel.Model.
Namespace Layers
Public Interface ICubeLayer

  Sub Process(ByVal cube As Cube)

End Interface

Public Interface ICubeModelLayer
  Sub Process(ByVal model As DataModel.Model)
End Interface
End Namespace
