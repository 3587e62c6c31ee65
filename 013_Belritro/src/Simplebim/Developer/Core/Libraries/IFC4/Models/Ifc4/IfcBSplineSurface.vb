' Abstract wrapper for B-spline surface data kept in a model row: separate degrees for the U and V
' directions, a surface form string and an ordered list of point references. Properties go
' straight to the row through inherited accessors keyed by ATTRIBUTES constants, so the wrapper
' holds no copy. Subclasses supply the backing row through the two protected constructors.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcBSplineSurface
    Inherits IfcBoundedSurface

#Region " Constructors "
    Protected Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
#End Region

#Region " Attributes "
    Public Property UDegree As Integer?
        Get
            Return Me.GetIntegerValue(ATTRIBUTES.UDEGREE)
        End Get
        Set(value As Integer?)
            Me.SetIntegerValueIfChanged(ATTRIBUTES.UDEGREE, value)
        End Set
    End Property

    Public Property VDegree As Integer?
        Get
            Return Me.GetIntegerValue(ATTRIBUTES.VDEGREE)
        End Get
        Set(value As Integer?)
            Me.SetIntegerValueIfChanged(ATTRIBUTES.VDEGREE, value)
        End Set
    End Property

    Public Property ControlPointsList As List(Of IfcCartesianPoint)
        Get
            Dim result As New List(Of IfcCartesianPoint)
            ' The references come back as one flat list of rows; a Nothing or empty list gives an
            ' empty result, never Nothing.
            Dim refrows = Me.GetReferencedRowList(ATTRIBUTES.CONTROLPOINTSLIST)
            If refrows IsNot Nothing AndAlso refrows.Count > 0 Then
                For Each r In refrows
                    ' Any row whose wrapper is not an IfcCartesianPoint is left out, so the result
                    ' can be shorter than the stored list.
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
            ' value must not be Nothing and must hold no Nothing items, because each point's Row
            ' is read; rows are stored in the order of the list.
            For Each r In value
                refrows.Add(r.Row)
            Next
            Me.SetReferencedRowList(ATTRIBUTES.CONTROLPOINTSLIST, refrows)
        End Set
    End Property

    Public Property SurfaceForm As String
        Get
            Return Me.GetStringValue(ATTRIBUTES.SURFACEFORM)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(ATTRIBUTES.SURFACEFORM, value)
        End Set
    End Property
#End Region

End Class
End Namespace
