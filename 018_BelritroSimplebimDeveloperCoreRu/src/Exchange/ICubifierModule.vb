' Declares a module contract that returns a PrepareResult from Prepare and fills a given Model
' through Cubify.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Application


Namespace Exchange
Public Interface ICubifierModule
    Inherits IModule

    Function Prepare() As PrepareResult
    Sub Cubify(model As Model)

End Interface

End Namespace
