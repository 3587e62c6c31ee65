' Layer contract with one Process method taking a DataModel.Model; unlike ILayerModule, it does
' not inherit IModule.
Namespace Layers
Public Interface IModelLayer

  Sub Process(ByVal model As DataModel.Model)

End Interface
End Namespace
