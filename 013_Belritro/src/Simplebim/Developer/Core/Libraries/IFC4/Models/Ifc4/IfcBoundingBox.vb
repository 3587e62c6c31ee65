' Wraps a model row as a box given by one corner point reference and three extents along X, Y and
' Z. The corner is resolved to a wrapper through Factory on every read, while the extents are read
' and written as nullable measure values on the same row.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcBoundingBox
    Inherits IfcGeometricRepresentationItem


#Region " Constructors "
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(ENTITIES.IFCBOUNDINGBOX)
        Me.SetTable(table, False)
    End Sub
#End Region

#Region " Attributes "
    Public Property Corner As IfcCartesianPoint
        Get
            ' TryCast yields Nothing when the referenced row's wrapper is not an
            ' IfcCartesianPoint.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow(ATTRIBUTES.CORNER)), IfcCartesianPoint)
        End Get
        Set(value As IfcCartesianPoint)
            ' Only the point's Row is stored, and it is read first, so a Nothing value cannot be
            ' assigned.
            Me.SetReferencedRow(ATTRIBUTES.CORNER, value.Row)
        End Set
    End Property

    Public Property XDim As Double?
        Get
            Return Me.GetMeasureValue(ATTRIBUTES.XDIM)
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged(ATTRIBUTES.XDIM, value)
        End Set
    End Property

    Public Property YDim As Double?
        Get
            Return Me.GetMeasureValue(ATTRIBUTES.YDIM)
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged(ATTRIBUTES.YDIM, value)
        End Set
    End Property

    Public Property ZDim As Double?
        Get
            Return Me.GetMeasureValue(ATTRIBUTES.ZDIM)
        End Get
        Set(value As Double?)
            Me.SetMeasureValueIfChanged(ATTRIBUTES.ZDIM, value)
        End Set
    End Property
#End Region

End Class
End Namespace
