' 3D operator wrapper that adds a third axis reference. It either wraps an existing row or binds a
' new wrapper to the model's IfcCartesianTransformationOperator3D table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCartesianTransformationOperator3D
    Inherits IfcCartesianTransformationOperator


    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The 3D nonUniform subclass needs this to chain its model constructor.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tbl = model.Tables("IfcCartesianTransformationOperator3D")
        Me.SetTable(tbl, False)
    End Sub

    ''' <summary>
    ''' Only the 3D operator has this third axis. Setting Nothing clears it.
    ''' </summary>
    Public Property Axis3() As IfcDirection
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("Axis3")), IfcDirection)
        End Get
        Set(ByVal Value As IfcDirection)
            ' The If test avoids reading Row from Nothing, which the inherited Axis1 and Axis2
            ' setters do not do.
            Me.SetReferencedRow("Axis3", If(Value Is Nothing, Nothing, Value.Row))
        End Set
    End Property

End Class
End Namespace
