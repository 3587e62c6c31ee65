Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' IfcDerivedUnit defines a unit that is derived and that was not defined explicitly as a named unit (IfcNamedUnit). 
    '''One of the most widely used derived units is m2 (square meter) for areas. Using this new entity, a complex 
    '''derived unit (such as the one for thermal transmittance of W/(m2*K)) can now be defined by referencing other 
    '''named or derived units and defining their relationship mathematically using the corresponding dimensional 
    '''exponents.
    '''heading: IfcDerivedUnit
    '''definition: The derived unit is defined by combining other units into a product of named units with individual exponents. The derived unit shall not be used to scale other units.
    ''' </summary>
    Public Class IfcDerivedUnit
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
            ' here. The element classes instead pass True to their base.
            MyBase.New()

            ' Binds this object to the IfcDerivedUnit table.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDerivedUnit)
            MyBase.SetTable(t, False)
        End Sub

        '''<summary>
        ''' IfcDerivedUnitElement: Units used for definition of the derived unit.
        '''</summary>
        Public Property Elements As List(Of IfcDerivedUnitElement)
            Get
                ' A fresh list is built on every read. Adding to or removing from the returned
                ' list changes nothing in the model, so assign a list back through the setter to
                ' store a change.
                Dim result As New List(Of IfcDerivedUnitElement)()
                Dim list As List(Of Row) = MyBase.GetReferencedRowList(IFC4.Ifc4PropertiesEnum.IfcDerivedUnit_Elements)
                ' A stored list that is missing or empty gives an empty result, never Nothing.
                If list IsNot Nothing AndAlso list.Count > 0 Then
                    For Each row As Row In list
                        Dim w As IFC4.Ifc4Base = Factory.GetWrapper(row)
                        ' Rows whose wrapper is not an IfcDerivedUnitElement are skipped without
                        ' error, so the result can be shorter than the stored list. For example,
                        ' three stored rows with one of another entity type give two elements.
                        If w IsNot Nothing AndAlso TypeOf w Is IfcDerivedUnitElement Then
                            result.Add(DirectCast(w, IfcDerivedUnitElement))
                        End If
                    Next row
                End If
                Return result
            End Get
            Set(value As List(Of IfcDerivedUnitElement))
                ' Replaces the whole stored list with the rows of value, keeping their order.
                ' Duplicates are kept as given.
                Dim list As New List(Of Row)()
                ' value must not be Nothing, and neither may any item in it. For Each over
                ' Nothing, or item.Row on a Nothing item, throws a NullReferenceException. An
                ' empty list is passed on as an empty row list.
                For Each item As IfcDerivedUnitElement In value
                    list.Add(item.Row)
                Next item
                MyBase.SetReferencedRowList(IFC4.Ifc4PropertiesEnum.IfcDerivedUnit_Elements, list)
            End Set
        End Property

        '''<summary>
        ''' IfcDerivedUnitEnum:
        ''' IfcDerivedUnitEnum = (
        ''' ANGULARVELOCITYUNIT	-	unit for angular velocity
        ''' , AREADENSITYUNIT	-	unit for area density
        ''' , COMPOUNDPLANEANGLEUNIT	-	unit, used to define compound angles (optionally degrees, minutes and seconds, in that order, the lower orders being zero in any except the last)
        ''' , DYNAMICVISCOSITYUNIT	-	unit for dynamic viscosity
        ''' , HEATFLUXDENSITYUNIT	-	unit for heat flux density
        ''' , INTEGERCOUNTRATEUNIT	-	unit for integer count per rate (that is, frequency)
        ''' , ISOTHERMALMOISTURECAPACITYUNIT	-	unit for isothermal moisture capacity
        ''' , KINEMATICVISCOSITYUNIT	-	unit for kinematic viscosity
        ''' , LINEARFORCEUNIT	-	unit for linear force
        ''' , LINEARMOMENTUNIT	-	unit for linear moment
        ''' , LINEARSTIFFNESSUNIT	-	unit for linear stiffness
        ''' , LINEARVELOCITYUNIT	-	unit for linear velocity
        ''' , MASSDENSITYUNIT	-	unit for mass density
        ''' , MASSFLOWRATEUNIT	-	unit for mass flow rate
        ''' , MOISTUREDIFFUSIVITYUNIT	-	unit for moisture diffusivity
        ''' , MOLECULARWEIGHTUNIT	-	unit for molecular weight or molecular mass
        ''' , SPECIFICHEATCAPACITYUNIT	-	unit for specific heat capacity
        ''' , THERMALADMITTANCEUNIT	-	unit for thermal admittance
        ''' , THERMALCONDUCTANCEUNIT	-	unit for thermal conductance
        ''' , THERMALRESISTANCEUNIT	-	unit for thermal resistance
        ''' , THERMALTRANSMITTANCEUNIT	-	unit for thermal transmittance
        ''' , VAPORPERMEABILITYUNIT	-	unit for vapor permeability
        ''' , VOLUMETRICFLOWRATEUNIT	-	unit for volumetric flow rate
        ''' , ROTATIONALFREQUENCYUNIT	-	unit for rotational frequency
        ''' , TORQUEUNIT	-	unit for torque
        ''' , MOMENTOFINERTIAUNIT	-	unit for moment of inertia
        ''' , LINEARMOMENTOFINERTIAUNIT	-	unit for linear moment of inertia
        ''' , PLANARFORCEUNIT	-	unit for planar force
        ''' , MODULUSOFELASTICITYUNIT	-	unit for modulus of elasticity
        ''' , SHEARMODULUSUNIT	-	unit for shear modulus
        ''' , LINEARSTIFFNESSMEASURE	-	unit for linear stiffness
        ''' , ROTATIONALSTIFFNESSMEASURE	-	unit for rotational stiffness
        ''' , MODULUSOFSUBGRADEREACTIONUNIT	-	unit for modulus of subgrade reaction
        ''' , ACCELERATIONUNIT	-	unit for linear acceleration
        ''' , CURVATUREUNIT	-	unit for curvature
        ''' , HEATINGVALUEUNIT	-	unit for heating value
        ''' , IONCONCENTRATIONUNIT	-	unit for ion concentration
        ''' , LUMINOUSINTENSITYDISTRIBUTIONUNIT	-	unit for luminous intensity distribution
        ''' , MASSPERLENGTHUNIT	-	unit for mass per length
        ''' , MODULUSOFLINEARSUBGRADEREACTIONUNIT	-	unit for linear modulus of subgrade reaction
        ''' , MODULUSOFROTATIONALSUBGRADEREACTIONUNIT	-	unit for rotational modulus of subgrade reaction
        ''' , ILLUMINANCEUNIT	-	unit for illuminance
        ''' , ILLUMINANCEMEASURE	-	unit for illuminance (use ILLUMINANCEMEASURE for IfcPropertySetTemplate PropertyEnumeratedValue Value)
        ''' , PHUNIT	-	unit for PH value
        ''' , ROTATIONALMASSUNIT	-	unit for rotational mass
        ''' , SECTIONAREAINTEGRALUNIT	-	unit for the section area integral
        ''' , SECTIONMODULUSUNIT	-	unit for section modulus
        ''' , SOUNDPOWERLEVELUNIT	-	unit for sound power level
        ''' , SOUNDPOWERUNIT	-	unit for sound power
        ''' , SOUNDPRESSURELEVELUNIT	-	unit for sound pressure level
        ''' , SOUNDPRESSUREUNIT	-	unit for sound pressure
        ''' , TEMPERATUREGRADIENTUNIT	-	unit for temperature gradient
        ''' , TEMPERATURERATEOFCHANGEUNIT	-	unit for rate of change of temperature
        ''' , THERMALEXPANSIONCOEFFICIENTUNIT	-	unit for thermal expansion coefficient
        ''' , WARPINGCONSTANTUNIT	-	unit for warping constant
        ''' , WARPINGMOMENTUNIT	-	unit for warping moment
        ''' , USERDEFINED	-	Any unit that is not part of this list, and for which measures are represented using real values.
        ''' , NOTDEFINED	-	Definition has not been specified.
        ''' </summary>
        Public Property UnitType As String
            Get
                ' The unit type is a plain string holding one of the names above. For example,
                ' "THERMALTRANSMITTANCEUNIT" describes W/(m2*K), whose Elements would be watt with
                ' exponent 1, metre with exponent -2 and kelvin with exponent -1.
                Return MyBase.GetStringValue(IFC4.Ifc4PropertiesEnum.IfcDerivedUnit_UnitType)
            End Get
            Set(value As String)
                MyBase.SetStringValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDerivedUnit_UnitType, value)

            End Set
        End Property

        '''<summary>
        ''' IfcLabel: When UserDefinedType is assigned, this string labels then the derived unit.
        '''</summary>
        Public Property UserDefinedType As String
            Get
                Return MyBase.GetStringValue(IFC4.Ifc4PropertiesEnum.IfcDerivedUnit_UserDefinedType)
            End Get
            Set(value As String)
                ' In IFC this label is used when UnitType is "USERDEFINED". The setter does not
                ' check UnitType.
                MyBase.SetStringValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDerivedUnit_UserDefinedType, value)

            End Set
        End Property

    End Class
End Namespace
