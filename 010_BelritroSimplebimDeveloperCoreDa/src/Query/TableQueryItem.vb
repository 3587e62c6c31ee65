' Base for query items that resolve to tables, each subclass computing its tables from a given
' model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Query

  Public MustInherit Class TableQueryItem
    Inherits QueryItemBase


    Protected Sub New()
      MyBase.New()

    End Sub

    Public MustOverride Function Tables(model As Model) As TableReadOnlyCollection
  End Class

End Namespace
