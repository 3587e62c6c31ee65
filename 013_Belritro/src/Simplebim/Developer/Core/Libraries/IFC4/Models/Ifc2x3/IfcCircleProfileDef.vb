' Wrapper for circle profiles that the hollow circle profile derives from.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCircleProfileDef
    Inherits IfcParameterizedProfileDef

    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The hollow subclass's model constructor chains through this Boolean constructor.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tbl = model.Tables("IfcCircleProfileDef")
        Me.SetTable(tbl, False)
    End Sub
End Class
End Namespace
