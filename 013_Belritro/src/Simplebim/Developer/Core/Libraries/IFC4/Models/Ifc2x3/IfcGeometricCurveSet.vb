' Wraps a data-cube row as a geometric curve set. The Elements list and its reading rules are
' inherited from IfcGeometricSet.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


Public Class IfcGeometricCurveSet
    Inherits IfcGeometricSet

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
