' Wraps a goniometric light source row. It exposes two typed references, a colour temperature, a
' luminous flux, a text source and an untyped distribution-data reference. Reference properties
' store the target wrapper's Row and rebuild a wrapper from the stored row through
' Factory.GetWrapper on every get. Scalar properties read and write columns of the same row
' through the base accessors.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.FactoryIfc4
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcLightSourceGoniometric
        Inherits IfcLightSource

        Public Sub New(ByVal row As Row)

            MyBase.New(row)

        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New(True)
            Dim table As Table = model.Tables(IfcLightSourceGoniometricTable)
            SetTable(table, False)

        End Sub

        Public Property Position() As IfcAxis2Placement3D

            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcLightSourceGoniometricPositionName))
                ' The TypeOf test turns a wrapper of another class into Nothing, so callers must
                ' allow for Nothing from this getter.
                If (value IsNot Nothing) AndAlso TypeOf value Is IfcAxis2Placement3D Then Return DirectCast(value, IfcAxis2Placement3D) Else Return Nothing
            End Get
            Set(ByVal value As IfcAxis2Placement3D)

                ' The setter reads value.Row directly, so value must not be Nothing here.
                SetReferencedRow(IfcLightSourceGoniometricPositionName, value.Row)
            End Set
        End Property

        Public Property ColourAppearance() As IfcColourRgb

            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcLightSourceGoniometricColourAppearanceName))
                If (value IsNot Nothing) AndAlso TypeOf value Is IfcColourRgb Then Return DirectCast(value, IfcColourRgb) Else Return Nothing
            End Get
            Set(ByVal value As IfcColourRgb)

                SetReferencedRow(IfcLightSourceGoniometricColourAppearanceName, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' ColourTemperature goes through the measure accessors, while LuminousFlux below uses the
        ''' plain double accessors. Keep each property on its own pair when changing it.
        ''' </summary>
        Public Property ColourTemperature() As Double?

            Get
                Return GetMeasureValue(IfcLightSourceGoniometricColourTemperatureName)
            End Get
            Set(ByVal value As Double?)

                SetMeasureValueIfChanged(IfcLightSourceGoniometricColourTemperatureName, value)
            End Set
        End Property

        Public Property LuminousFlux() As Double?

            Get
                Return GetDoubleValue(IfcLightSourceGoniometricLuminousFluxName)
            End Get
            Set(ByVal value As Double?)

                SetDoubleValueIfChanged(IfcLightSourceGoniometricLuminousFluxName, value)
            End Set
        End Property

        ''' <summary>
        ''' Text is read and written through the string accessors under its own column constant.
        ''' </summary>
        Public Property LightEmissionSource() As String

            Get
                Return GetStringValue(IfcLightSourceGoniometricLightEmissionSourceName)
            End Get
            Set(ByVal value As String)

                SetStringValueIfChanged(IfcLightSourceGoniometricLightEmissionSourceName, value)
            End Set
        End Property

        Public Property LightDistributionDataSource() As Ifc4Base

            Get
                ' The result is returned as the base Ifc4Base with no type check, so the caller
                ' decides which wrapper class it holds.
                Return Factory.GetWrapper(GetReferencedRow(IfcLightSourceGoniometricLightDistributionDataSourceName))
            End Get
            Set(ByVal value As Ifc4Base)

                ' Any Ifc4Base wrapper is accepted, but value must not be Nothing because its Row
                ' is read.
                SetReferencedRow(IfcLightSourceGoniometricLightDistributionDataSourceName, value.Row)
            End Set
        End Property

    End Class

End Namespace
