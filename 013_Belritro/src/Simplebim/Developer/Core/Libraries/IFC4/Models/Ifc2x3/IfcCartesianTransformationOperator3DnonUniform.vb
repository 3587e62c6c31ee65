' 3D operator wrapper with separate scale factors for the second and third axes, Scale2 and
' Scale3, next to the inherited Scale.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCartesianTransformationOperator3DnonUniform
    Inherits IfcCartesianTransformationOperator3D


    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As DataCube.DataModel.Model)
        ' Goes through the 3D class's protected Boolean constructor, then binds to this class's
        ' own table rather than the parent's.
        MyBase.New(True)
        Dim tbl = model.Tables("IfcCartesianTransformationOperator3DnonUniform")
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

    Public Property Scale3() As Double?
        Get
            Return Me.GetDoubleValue("Scale3")
        End Get
        Set(ByVal Value As Double?)
            Me.SetDoubleValueIfChanged("Scale3", Value)
        End Set
    End Property

End Class
End Namespace
