' Concrete B-spline curve wrapper that adds a list of knot values and a knot specification string
' to the inherited curve attributes, both read from and written to the backing row.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcBSplineCurveWithKnots
    Inherits IfcBSplineCurve

#Region " Constructors "
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    Public Sub New(ByVal model As DataCube.DataModel.Model)
        ' Uses the Boolean base constructor instead of a row, then attaches the wrapper to the
        ' model's IFCBSPLINECURVEWITHKNOTS table, passing False as the second SetTable argument.
        MyBase.New(True)
        Dim table = model.Tables(ENTITIES.IFCBSPLINECURVEWITHKNOTS)
        Me.SetTable(table, False)
    End Sub
#End Region

#Region " Attributes "
    Public Property Knots As List(Of Double)
        Get
            Return Me.GetDoubleValueList(ATTRIBUTES.KNOTS)
        End Get
        Set(value As List(Of Double))
            Me.SetDoubleValueList(ATTRIBUTES.KNOTS, value)
        End Set
    End Property

    Public Property KnotSpec As String
        Get
            Return Me.GetStringValue(ATTRIBUTES.KNOTSPEC)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(ATTRIBUTES.KNOTSPEC, value)
        End Set
    End Property
#End Region

End Class
End Namespace
