' Wraps a row of the IfcCraneRailAShapeProfileDef table, adopting an existing Row or binding to
' that table looked up by name in the Model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCraneRailAShapeProfileDef
    Inherits IfcParameterizedProfileDef

    Public Sub New(ByVal row As Row)
        MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(dummy:=True)

        Dim table As Table = model.Tables("IfcCraneRailAShapeProfileDef")
        SetTable(table, False)
    End Sub

End Class
End Namespace
