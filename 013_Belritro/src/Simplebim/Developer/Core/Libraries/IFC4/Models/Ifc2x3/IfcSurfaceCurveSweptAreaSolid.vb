' Wraps a swept solid row whose directrix curve and reference surface are referenced rows and
' whose start and end parameters are nullable doubles. Referenced wrappers are narrowed with
' TryCast, so a row of another type reads as Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcSurfaceCurveSweptAreaSolid
    Inherits IfcSweptAreaSolid

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(Ifc2x3Tables.SurfaceCurveSweptAreaSolid)
        Me.SetTable(table, False)
    End Sub

    Public Property Directrix() As IfcCurve
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("Directrix")), IfcCurve)
        End Get
        Set(ByVal value As IfcCurve)
            ' Setting Directrix or ReferenceSurface needs a value that is not Nothing, because its
            ' Row is read directly.
            Me.SetReferencedRow("Directrix", value.Row)
        End Set
    End Property
    ''' <summary>
    ''' StartParam and EndParam are read and written independently, and nothing here checks their
    ''' order.
    ''' </summary>
    Public Property StartParam() As Double?
        Get
            Return Me.GetDoubleValue("StartParam")
        End Get
        Set(ByVal value As Double?)
            Me.SetDoubleValueIfChanged("StartParam", value)
        End Set
    End Property
    Public Property EndParam() As Double?
        Get
            Return Me.GetDoubleValue("EndParam")
        End Get
        Set(ByVal value As Double?)
            Me.SetDoubleValueIfChanged("EndParam", value)
        End Set
    End Property
    Public Property ReferenceSurface() As IfcSurface
        Get
            ' Yields Nothing unless the row wraps as an IfcSurface or one of its subtypes.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("ReferenceSurface")), IfcSurface)
        End Get
        Set(ByVal value As IfcSurface)
            Me.SetReferencedRow("ReferenceSurface", value.Row)
        End Set
    End Property
End Class
End Namespace
