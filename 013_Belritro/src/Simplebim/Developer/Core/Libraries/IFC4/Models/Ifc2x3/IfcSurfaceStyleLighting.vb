' Wraps a surface lighting style row that holds four colour references, each read and written the
' same way through a named referenced row. It derives from Ifc2x3Base directly, so its model
' constructor calls the parameterless base constructor, while the other wrappers here that take a
' model pass True to the dummy constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcSurfaceStyleLighting
    Inherits Ifc2x3Base

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(model As Model)
        MyBase.New()
        Dim table As Table = model.Tables(Ifc2x3Tables.SurfaceStyleLighting)
        Me.SetTable(table, False)
    End Sub

    Public Property DiffuseTransmissionColour() As IfcColourRgb
        Get
            ' A referenced row that does not wrap as IfcColourRgb reads as Nothing.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("DiffuseTransmissionColour")), IfcColourRgb)
        End Get
        Set(ByVal value As IfcColourRgb)
            ' Each colour setter reads value.Row directly, so none of them accepts Nothing to
            ' clear a colour.
            Me.SetReferencedRow("DiffuseTransmissionColour", value.Row)
        End Set
    End Property
    Public Property DiffuseReflectionColour() As IfcColourRgb
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("DiffuseReflectionColour")), IfcColourRgb)
        End Get
        Set(ByVal value As IfcColourRgb)
            Me.SetReferencedRow("DiffuseReflectionColour", value.Row)
        End Set
    End Property
    Public Property TransmissionColour() As IfcColourRgb
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("TransmissionColour")), IfcColourRgb)
        End Get
        Set(ByVal value As IfcColourRgb)
            Me.SetReferencedRow("TransmissionColour", value.Row)
        End Set
    End Property
    Public Property ReflectanceColour() As IfcColourRgb
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("ReflectanceColour")), IfcColourRgb)
        End Get
        Set(ByVal value As IfcColourRgb)
            Me.SetReferencedRow("ReflectanceColour", value.Row)
        End Set
    End Property
End Class
End Namespace
