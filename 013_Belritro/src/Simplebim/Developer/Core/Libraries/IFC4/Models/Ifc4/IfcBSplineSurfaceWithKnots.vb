' Concrete B-spline surface wrapper that adds knot lists for the U and V directions and a knot
' specification string, each stored on the backing row.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcBSplineSurfaceWithKnots
    Inherits IfcBSplineSurface

#Region " Constructors "
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        ' Built through the Boolean base constructor rather than from a row, then bound to the
        ' model's IFCBSPLINESURFACEWITHKNOTS table.
        Dim table = model.Tables(ENTITIES.IFCBSPLINESURFACEWITHKNOTS)
        Me.SetTable(table, False)
    End Sub
#End Region

#Region " Attributes "
    Public Property UKnots As List(Of Double)
        Get
            Return Me.GetDoubleValueList(ATTRIBUTES.UKNOTS)
        End Get
        Set(value As List(Of Double))
            ' Each knot list is handed to SetDoubleValueList whole, and the U and V lists are
            ' written independently of each other.
            Me.SetDoubleValueList(ATTRIBUTES.UKNOTS, value)
        End Set
    End Property

    Public Property VKnots As List(Of Double)
        Get
            Return Me.GetDoubleValueList(ATTRIBUTES.VKNOTS)
        End Get
        Set(value As List(Of Double))
            Me.SetDoubleValueList(ATTRIBUTES.VKNOTS, value)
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
