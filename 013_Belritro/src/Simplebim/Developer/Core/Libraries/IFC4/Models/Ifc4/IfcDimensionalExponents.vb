Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' IfcDimensionalExponents defines a set of integer exponents for the base quantities. It is used in the Derived 
    '''Unit definition, and in the general case in place of the IfcDerivedUnitElement.
    '''heading: IfcDimensionalExponents
    '''definition: A set of integer powers of base units. This are usually used to construct the measures table of a derived unit.
    ''' 
    ''' <h1>Formal Propositions:</h1>
    ''' <table><tr><th>Name</th><th>Description</th></tr>
    ''' <tr><td>CorrectDimensions</td><td></td></tr>
    ''' </table>
    ''' </summary>
    Public Class IfcDimensionalExponents
        Inherits Ifc4Base
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            ' This class inherits Ifc4Base directly, so the parameterless base constructor is used
            ' before SetTable.
            MyBase.New()

            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDimensionalExponents)
            MyBase.SetTable(t, False)
        End Sub

        '''<summary>
        ''' INTEGER: Exponent for this dimension, storing the correct power of this base unit.
        '''</summary>
        Public Property LengthExponent As Integer?
            Get
                ' The seven exponents together give a unit's dimension, in the order length, mass,
                ' time, current, temperature, substance and luminous intensity. For example, m/s
                ' is 1, 0, -1, 0, 0, 0, 0, and N = kg·m/s² is 1, 1, -2, 0, 0, 0, 0.
                Return MyBase.GetIntegerValue(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_LengthExponent)
            End Get
            Set(value As Integer?)
                ' Each exponent is written on its own. Nothing here keeps the seven consistent
                ' with each other or with a unit.
                MyBase.SetIntegerValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_LengthExponent, value)

            End Set
        End Property


        '''<summary>
        ''' INTEGER: Exponent for this dimension, storing the correct power of this base unit.
        '''</summary>
        Public Property MassExponent As Integer?
            Get
                ' For example, density kg/m³ gives 1 here and -3 for length.
                Return MyBase.GetIntegerValue(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_MassExponent)
            End Get
            Set(value As Integer?)
                MyBase.SetIntegerValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_MassExponent, value)

            End Set
        End Property


        '''<summary>
        ''' INTEGER: Exponent for this dimension, storing the correct power of this base unit.
        '''</summary>
        Public Property TimeExponent As Integer?
            Get
                ' For example, frequency (1/s) gives -1 here and 0 for all others.
                Return MyBase.GetIntegerValue(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_TimeExponent)
            End Get
            Set(value As Integer?)
                MyBase.SetIntegerValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_TimeExponent, value)

            End Set
        End Property


        '''<summary>
        ''' INTEGER: Exponent for this dimension, storing the correct power of this base unit.
        '''</summary>
        Public Property ElectricCurrentExponent As Integer?
            Get
                ' Ampere gives 1 here. Volt, which is kg·m²·s⁻³·A⁻¹, gives -1.
                Return MyBase.GetIntegerValue(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_ElectricCurrentExponent)
            End Get
            Set(value As Integer?)
                MyBase.SetIntegerValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_ElectricCurrentExponent, value)

            End Set
        End Property


        '''<summary>
        ''' INTEGER: Exponent for this dimension, storing the correct power of this base unit.
        '''</summary>
        Public Property ThermodynamicTemperatureExponent As Integer?
            Get
                ' W/(m2*K) reduces to kg·s⁻³·K⁻¹, so it gives -1 here, 1 for mass, -3 for time and
                ' 0 for length.
                Return MyBase.GetIntegerValue(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_ThermodynamicTemperatureExponent)
            End Get
            Set(value As Integer?)
                MyBase.SetIntegerValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_ThermodynamicTemperatureExponent, value)

            End Set
        End Property


        '''<summary>
        ''' INTEGER: Exponent for this dimension, storing the correct power of this base unit.
        '''</summary>
        Public Property AmountOfSubstanceExponent As Integer?
            Get
                ' Molar mass kg/mol gives -1 here and 1 for mass.
                Return MyBase.GetIntegerValue(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_AmountOfSubstanceExponent)
            End Get
            Set(value As Integer?)
                MyBase.SetIntegerValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_AmountOfSubstanceExponent, value)

            End Set
        End Property


        '''<summary>
        ''' INTEGER: Exponent for this dimension, storing the correct power of this base unit.
        '''</summary>
        Public Property LuminousIntensityExponent As Integer?
            Get
                ' A dimensionless ratio has 0 here and in all six other exponents.
                Return MyBase.GetIntegerValue(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_LuminousIntensityExponent)
            End Get
            Set(value As Integer?)
                MyBase.SetIntegerValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDimensionalExponents_LuminousIntensityExponent, value)

            End Set
        End Property

    End Class
End Namespace
