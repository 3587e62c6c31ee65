' Wraps a data-cube row as a furnishing element, either around a row that already exists or, given
' a model, by building the base without a row and then binding it to one of the model's tables.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcFurnishingElement
    Inherits IfcElement

    Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Sub New(model as Model)
        MyBase.New(True)
        Dim o As Table = model.Tables("")
        SetTable(o, False)
    End Sub
End Class

End Namespace
