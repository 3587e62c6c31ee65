' Wrapper for centre-line profiles that only adds constructors over the open-profile base.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCenterLineProfileDef
    Inherits IfcArbitraryOpenProfileDef


    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tbl = model.Tables("IfcCenterLineProfileDef")
        Me.SetTable(tbl, False)
    End Sub


End Class
End Namespace
