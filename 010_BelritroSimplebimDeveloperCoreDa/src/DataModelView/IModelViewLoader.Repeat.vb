' Contract for getting a ModelView for a model by type Guid. Because instanceGuid is ByRef, an
' implementation may write a value back to the caller.
Namespace DataModelView
Public Interface IModelViewLoader


  Function GetModelViewInstance(ByVal typeGuid As System.Guid, ByRef instanceGuid As System.Guid, ByVal model As DataModel.Model) As ModelView


End Interface
End Namespace
