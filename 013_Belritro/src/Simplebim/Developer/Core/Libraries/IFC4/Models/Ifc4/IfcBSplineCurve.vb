' Abstract wrapper that exposes B-spline curve data kept in a model row: a degree, a curve form
' string and an ordered list of point references. Each property reads or writes the wrapped row
' through inherited accessors keyed by ATTRIBUTES constants, so the class keeps no state of its
' own. Concrete subclasses decide which row or table backs it.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcBSplineCurve
    Inherits IfcBoundedCurve

#Region " Constructors "
    Protected Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
#End Region

#Region " Attributes "
    Public Property Degree As Integer?
        Get
            Return Me.GetIntegerValue(ATTRIBUTES.DEGREE)
        End Get
        Set(value As Integer?)
            Me.SetIntegerValueIfChanged(ATTRIBUTES.DEGREE, value)
        End Set
    End Property

    Public Property ControlPointsList As List(Of IfcCartesianPoint)
        Get
            ' A new list is built on each call, so changes to the returned list are not stored
            ' until a list is assigned back.
            Dim result As New List(Of IfcCartesianPoint)
            Dim refrows = Me.GetReferencedRowList(ATTRIBUTES.CONTROLPOINTSLIST)
            If refrows IsNot Nothing AndAlso refrows.Count > 0 Then
                For Each r In refrows
                    ' Rows that do not wrap to an IfcCartesianPoint are skipped, so three
                    ' references where one wraps to another type yield two points.
                    Dim w = TryCast(Factory.GetWrapper(r), IfcCartesianPoint)
                    If w IsNot Nothing Then
                        result.Add(w)
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcCartesianPoint))
            Dim refrows As New List(Of DataCube.DataModel.Row)
            For Each r In value
                refrows.Add(r.Row)
            Next
            Me.SetReferencedRowList(ATTRIBUTES.CONTROLPOINTSLIST, refrows)
        End Set
    End Property

    Public Property CurveForm As String
        Get
            Return Me.GetStringValue(ATTRIBUTES.CURVEFORM)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(ATTRIBUTES.CURVEFORM, value)
        End Set
    End Property
#End Region

End Class
End Namespace
