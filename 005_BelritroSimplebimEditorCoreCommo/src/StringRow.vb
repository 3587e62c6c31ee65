Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.StringTable

Partial Public Class StringRow
    Inherits Row
    Implements ILanguageContainer

End Class
