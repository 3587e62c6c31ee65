' Wraps a row of the Ifc4IndexedPolyCurve table. The point list is exposed as a referenced row and
' the self-intersection flag as a nullable column value. One constructor adopts an existing row,
' and the other binds a new wrapper to the model's table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcIndexedPolyCurve
    Inherits IfcBoundedCurve

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Me.SetTable(model.Tables("Ifc4IndexedPolyCurve"), False)
    End Sub

    Public Property Points() As IfcCartesianPointList
        Get
            ' TryCast yields Nothing when the wrapper built for the referenced row is not an
            ' IfcCartesianPointList.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("Points_IndexedPolyCurve_Value")), IfcCartesianPointList)
        End Get
        Set(ByVal Value As IfcCartesianPointList)

            Me.SetReferencedRow("Points_IndexedPolyCurve_Value", Value.Row)
        End Set
    End Property

    Public Property SelfIntersect() As Boolean?
        Get
            Return Me.GetBooleanValue("SelfIntersect")
        End Get
        Set(ByVal Value As Boolean?)

            Me.SetBooleanValueIfChanged("SelfIntersect", Value)
        End Set
    End Property


End Class
End Namespace
