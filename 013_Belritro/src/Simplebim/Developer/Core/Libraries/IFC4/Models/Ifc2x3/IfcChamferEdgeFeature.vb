' Wrapper for chamfer edge features that adds only the two constructors.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcChamferEdgeFeature
    Inherits IfcEdgeFeature


    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tbl = model.Tables("IfcChamferEdgeFeature")
        Me.SetTable(tbl, False)
    End Sub

End Class
End Namespace
