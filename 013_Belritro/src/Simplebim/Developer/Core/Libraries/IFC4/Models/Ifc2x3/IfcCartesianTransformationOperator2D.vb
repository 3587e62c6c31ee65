' Concrete 2D operator wrapper with no attributes of its own; it either wraps an existing row or
' binds to the model's table of the same name.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCartesianTransformationOperator2D
    Inherits IfcCartesianTransformationOperator


    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The nonUniform subclass chains its model constructor through this.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tbl = model.Tables("IfcCartesianTransformationOperator2D")
        Me.SetTable(tbl, False)
    End Sub

End Class
End Namespace
