' Wraps a data-cube row as a furnishing element type. Besides wrapping an existing row or binding
' to a model table, it offers a rowless constructor for subclasses.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcFurnishingElementType
    Inherits IfcElementType

    Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' IfcFurnitureType's model constructor calls MyBase.New(True), which resolves here, so
    ''' subclasses can start without a row and then bind a table themselves.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Sub New(model as Model)
        MyBase.New(True)
        Dim o As Table = model.Tables("")
        SetTable(o, False)
    End Sub


End Class

End Namespace
