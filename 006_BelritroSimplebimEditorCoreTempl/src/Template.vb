' Pairs a model view with a list of template items, both exposed read-only.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Public Class LoadedTemplate
    Public ReadOnly Property ModelView As ModelView
    Public ReadOnly Property Items As List(Of TemplateItem.TemplateItemBase)
End Class
