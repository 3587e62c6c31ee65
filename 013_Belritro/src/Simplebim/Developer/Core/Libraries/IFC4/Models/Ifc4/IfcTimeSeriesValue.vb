' Wraps a row of the "TMSRSVL" table and adds no properties. The model constructor uses Ifc4Base's
' parameterless constructor and then binds the new instance to that table via SetTable.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTimeSeriesValue
    Inherits Ifc4Base
    
    Public Sub New(ByVal row As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        Dim table As Global.Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables.Item("TMSRSVL")
        Me.SetTable(table, false)
    End Sub
End Class
End Namespace
