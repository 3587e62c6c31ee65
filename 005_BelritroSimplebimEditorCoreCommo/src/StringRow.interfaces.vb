Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView


Partial Public Class StringRow
    Inherits Row
    Implements ILanguageContainer

End Class
