' Layer contract that is also an IModule and processes one DataModel.Model.
Namespace Layers
Public Interface ILayerModule
  Inherits IModule

  Sub Process(ByVal model As DataModel.Model)

End Interface
End Namespace
