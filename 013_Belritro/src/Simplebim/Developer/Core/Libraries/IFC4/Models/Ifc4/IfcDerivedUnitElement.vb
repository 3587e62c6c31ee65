Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' IfcDerivedUnitElement is used in the IfcDerivedUnit, to bind the global standard units (SI or Imperial units) to 
    '''an exponent used for the derived unit.
    '''heading: IfcDerivedUnitElement
    '''definition: A unit with exponent, and combined to define a derived unit.
    ''' </summary>
    Public Class IfcDerivedUnitElement
        Inherits Ifc4Base
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            ' Wraps a row that already exists. One element pairs a single named unit with its
            ' exponent inside an IfcDerivedUnit.
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            MyBase.New()

            ' Binds this object to the IfcDerivedUnitElement table. The base is the parameterless
            ' Ifc4Base constructor.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDerivedUnitElement)
            MyBase.SetTable(t, False)
        End Sub

        '''<summary>
        ''' IfcNamedUnit: Reference to the base unit for using the exponent.
        '''</summary>
        Public Property Unit As IfcNamedUnit
            Get
                ' Returns Nothing when no unit row is referenced, or when its wrapper is not an
                ' IfcNamedUnit.
                Return TryCast(Factory.GetWrapper(MyBase.GetReferencedRow(IFC4.Ifc4PropertiesEnum.IfcDerivedUnitElement_Unit)), IfcNamedUnit)
            End Get
            Set(value As IfcNamedUnit)
                ' value must not be Nothing. value.Row is read directly, so Nothing throws a
                ' NullReferenceException.
                MyBase.SetReferencedRow(IFC4.Ifc4PropertiesEnum.IfcDerivedUnitElement_Unit, value.Row)

            End Set
        End Property

        '''<summary>
        ''' INTEGER: Exponent for base units.
        '''</summary>
        Public Property Exponent As Integer?
            Get
                ' Nothing means no exponent is stored. For example, square metre is one element
                ' with a metre unit and Exponent 2, and per metre uses -1.
                Return MyBase.GetIntegerValue(IFC4.Ifc4PropertiesEnum.IfcDerivedUnitElement_Exponent)
            End Get
            Set(value As Integer?)
                ' Negative values, zero and Nothing are all passed on as given.
                MyBase.SetIntegerValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcDerivedUnitElement_Exponent, value)

            End Set
        End Property

    End Class
End Namespace
