' Declares a module contract that exposes a ModelView through a read-only property.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Public Interface IModelViewModule
    Inherits IModule
    ReadOnly Property ModelView As ModelView
End Interface
