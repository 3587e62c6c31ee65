' Makes a model view of a type for a model; instanceGuid is ByRef, so the loader may change it.
Namespace DataModelView
Public Interface IModelViewLoader
    Function GetModelViewInstance(ByVal typeGuid As Guid, ByRef instanceGuid As Guid, ByVal model As DataModel.Model) As ModelView
End Interface
End Namespace
