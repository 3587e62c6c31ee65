Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView

End Namespace
