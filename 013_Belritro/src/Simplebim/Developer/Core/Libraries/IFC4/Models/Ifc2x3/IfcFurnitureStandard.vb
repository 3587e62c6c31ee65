' Wraps a data-cube row as a furniture standard, either around an existing row or by building
' without a row and binding to a model table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcFurnitureStandard
    Inherits IfcControl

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
