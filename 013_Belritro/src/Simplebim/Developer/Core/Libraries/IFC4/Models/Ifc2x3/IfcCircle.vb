' Wrapper for circles that adds only constructors over the conic base.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCircle
    Inherits IfcConic

    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tbl = model.Tables("IfcCircle")
        Me.SetTable(tbl, False)
    End Sub


End Class
End Namespace
