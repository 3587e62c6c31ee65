' Declares an abstract row-view query item that only subclasses can construct, and a sealed
' subclass that exposes a read-only collection of row classifications.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Query
Public NotInheritable Class RowViewClassificationQueryItem
    Inherits RowViewQueryItem

    Public ReadOnly Property RowClassifications As ClassificationCollection

End Class
Public MustInherit Class RowViewQueryItem

    Protected Sub New()

        MyBase.New

    End Sub

End Class
End Namespace
