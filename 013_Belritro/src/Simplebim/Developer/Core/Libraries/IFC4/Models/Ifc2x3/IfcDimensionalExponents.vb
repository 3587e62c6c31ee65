Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Types

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Powers of the seven SI base quantities that make up a unit's dimension. Force is length 1,
    ''' mass 1, time -2, and the other four 0. A dimensionless ratio has all seven set to 0.
    ''' </summary>
    Public Class IfcDimensionalExponents
        Inherits Ifc2x3Base
#Region "Constructors"

        ''' <summary>
        ''' Wraps an existing exponents row by passing it directly to Ifc2x3Base.
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' No base constructor is named here, so Visual Basic first runs Ifc2x3Base's parameterless
        ''' constructor, unlike the other model constructors in this document, which pass True.
        ''' </summary>
        Public Sub New(model As Model)

            Dim NewTable As Table = model.Tables("IfcDimensionalExponents")
            ' Attaches the new object to the IfcDimensionalExponents table, and the properties
            ' below read and write its columns by name.
            Me.SetTable(NewTable, False)
        End Sub
#End Region

#Region "Properties"

#Region "LengthExponent"

        ''' <summary>
        ''' Every exponent here is Integer?, so an unset value reads as Nothing, which is distinct
        ''' from an explicit 0. Each property reads and writes only its own column.
        ''' </summary>
        Public Property LengthExponent As Integer?
            Get
                ' Returns the stored exponent unchanged, so an area reads 2 and a volume reads 3.
                Return MyBase.GetIntegerValue("LengthExponent")
            End Get
            Set(value As Integer?)
                ' Each exponent is set on its own, so a whole dimension takes one assignment per
                ' component, for example velocity is LengthExponent 1 with TimeExponent -1.
                Me.SetIntegerValueIfChanged("LengthExponent", value)
            End Set
        End Property
#End Region

#Region "MassExponent"

        Public Property MassExponent As Integer?
            Get
                ' Density pairs MassExponent 1 with LengthExponent -3.
                Return MyBase.GetIntegerValue("MassExponent")
            End Get
            Set(value As Integer?)
                Me.SetIntegerValueIfChanged("MassExponent", value)
            End Set
        End Property
#End Region

#Region "TimeExponent"

        Public Property TimeExponent As Integer?
            Get
                ' Acceleration is TimeExponent -2 with LengthExponent 1, while frequency is
                ' TimeExponent -1 on its own.
                Return MyBase.GetIntegerValue("TimeExponent")
            End Get
            Set(value As Integer?)
                Me.SetIntegerValueIfChanged("TimeExponent", value)
            End Set
        End Property
#End Region

#Region "ElectricCurrentExponent"

        Public Property ElectricCurrentExponent As Integer?
            Get
                ' Voltage in SI base units has ElectricCurrentExponent -1 together with mass 1,
                ' length 2 and time -3.
                Return MyBase.GetIntegerValue("ElectricCurrentExponent")
            End Get
            Set(value As Integer?)
                Me.SetIntegerValueIfChanged("ElectricCurrentExponent", value)
            End Set
        End Property
#End Region

#Region "ThermodynamicTemperatureExponent"

        Public Property ThermodynamicTemperatureExponent As Integer?
            Get
                ' Thermal conductivity, in watts per metre kelvin, has
                ' ThermodynamicTemperatureExponent -1 along with mass 1, length 1 and time -3.
                Return MyBase.GetIntegerValue("ThermodynamicTemperatureExponent")
            End Get
            Set(value As Integer?)
                Me.SetIntegerValueIfChanged("ThermodynamicTemperatureExponent", value)
            End Set
        End Property
#End Region

#Region "AmountOfSubstanceExponent"

        Public Property AmountOfSubstanceExponent As Integer?
            Get
                ' Molar mass, in kilograms per mole, is AmountOfSubstanceExponent -1 with
                ' MassExponent 1.
                Return MyBase.GetIntegerValue("AmountOfSubstanceExponent")
            End Get
            Set(value As Integer?)
                Me.SetIntegerValueIfChanged("AmountOfSubstanceExponent", value)
            End Set
        End Property
#End Region

#Region "LuminousIntensityExponent"

        Public Property LuminousIntensityExponent As Integer?
            Get
                ' Luminance, in candela per square metre, is LuminousIntensityExponent 1 with
                ' LengthExponent -2.
                Return MyBase.GetIntegerValue("LuminousIntensityExponent")
            End Get
            Set(value As Integer?)
                Me.SetIntegerValueIfChanged("LuminousIntensityExponent", value)
            End Set
        End Property
#End Region

#End Region

    End Class
End Namespace
