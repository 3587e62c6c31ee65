' Wraps an IfcIShapeProfileDef row. It adds no properties of its own, only constructors that
' either wrap an existing Row or bind a new instance to the model's "IfcIShapeProfileDef" table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcIShapeProfileDef
    Inherits IfcParameterizedProfileDef
    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables("IfcIShapeProfileDef")
        Me.SetTable(table, False)
    End Sub
End Class
End Namespace
