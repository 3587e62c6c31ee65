' Wrapper for hollow circle profiles that adds only constructors over the circle profile.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCircleHollowProfileDef
    Inherits IfcCircleProfileDef

    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tbl = model.Tables("IfcCircleHollowProfileDef")
        Me.SetTable(tbl, False)
    End Sub


End Class
End Namespace
