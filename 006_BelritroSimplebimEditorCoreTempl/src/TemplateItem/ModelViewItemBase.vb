' Abstract base for view template items, constructible only through derived classes.
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection

Namespace TemplateItem

    Public MustInherit Class ModelViewItemBase

        Inherits TemplateItemBase

        Protected Sub New()

        End Sub
    End Class


End Namespace
