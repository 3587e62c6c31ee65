' Declares a module contract whose Decubify takes a ModelView and reports its outcome as a
' Boolean.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application


Namespace Exchange
Public Interface IDecubifierModule
    Inherits IModule

    Function Decubify(ByVal modelView As ModelView) As Boolean

End Interface

End Namespace
