' 2D operator wrapper that adds a second scale factor, Scale2, next to the inherited Scale.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCartesianTransformationOperator2DnonUniform
    Inherits IfcCartesianTransformationOperator2D


    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        ' The table is looked up by this literal name, so the string must match the model's table
        ' exactly.
        Dim tbl = model.Tables("IfcCartesianTransformationOperator2DnonUniform")
        Me.SetTable(tbl, False)
    End Sub

    Public Property Scale2() As Double?
        Get
            Return Me.GetDoubleValue("Scale2")
        End Get
        Set(ByVal Value As Double?)
            Me.SetDoubleValueIfChanged("Scale2", Value)
        End Set
    End Property

End Class
End Namespace
