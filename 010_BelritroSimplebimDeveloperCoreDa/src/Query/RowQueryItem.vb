' Declares an abstract query item, derived from QueryItemBase, that only subclasses can construct.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace Query
Public MustInherit Class RowQueryItem
    Inherits QueryItemBase

    Protected Sub New()

        MyBase.New

    End Sub

End Class
End Namespace
