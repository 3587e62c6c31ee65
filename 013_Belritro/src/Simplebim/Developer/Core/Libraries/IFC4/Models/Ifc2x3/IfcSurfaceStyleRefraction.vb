' Wraps a surface refraction row holding two nullable doubles, each stored in a column named after
' its property. Like the lighting style, it derives from Ifc2x3Base directly and uses the
' parameterless base constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcSurfaceStyleRefraction
    Inherits Ifc2x3Base

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        MyBase.New()
        Dim table As Table = model.Tables(Ifc2x3Tables.SurfaceStyleRefraction)
        Me.SetTable(table, False)
    End Sub

    ''' <summary>
    ''' The two properties are independent, and neither checks the range of its value here.
    ''' </summary>
    Public Property RefractionIndex() As Double?
        Get
            Return Me.GetDoubleValue("RefractionIndex")
        End Get
        Set(ByVal value As Double?)
            Me.SetDoubleValueIfChanged("RefractionIndex", value)
        End Set
    End Property
    Public Property DispersionFactor() As Double?
        Get
            Return Me.GetDoubleValue("DispersionFactor")
        End Get
        Set(ByVal value As Double?)
            Me.SetDoubleValueIfChanged("DispersionFactor", value)
        End Set
    End Property
End Class
End Namespace
