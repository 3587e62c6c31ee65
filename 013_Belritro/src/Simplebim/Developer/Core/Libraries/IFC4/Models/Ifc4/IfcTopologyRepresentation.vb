' Wraps a row of the "TPLGRPRSN" table and adds nothing to IfcShapeModel. One constructor adopts
' an existing row; the other binds a new instance to that table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTopologyRepresentation
    Inherits IfcShapeModel
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(true)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TPLGRPRSN")
        Me.SetTable(table, false)
    End Sub
End Class
End Namespace
