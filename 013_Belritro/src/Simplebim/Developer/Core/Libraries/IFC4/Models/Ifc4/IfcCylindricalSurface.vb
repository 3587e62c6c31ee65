Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' An IfcCylindricalSurface is a well-defined surface in 3D space.
    '''heading: IfcCylindricalSurface
    '''definition: It is a surface of revolution of a curve (generally a line or a circle) about a fixed axis.
    ''' In the case where the curve is a line, the surface is a cylinder. 
    '''
    ''' <h1>Formal Propositions:</h1>
    ''' <table><tr><th>Name</th><th>Description</th></tr>
    ''' <tr><td>WR21</td><td></td></tr>
    ''' </table>
    ''' </summary>
    Public Class IfcCylindricalSurface
        Inherits IfcElementarySurface
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            ' Wraps a row that already exists. The row's table is not checked here, so the caller
            ' must pass a row of the IfcCylindricalSurface table.
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' The table is looked up by entity enum, so this object is bound to the
            ' IfcCylindricalSurface table. VB requires MyBase.New(True) to run before this lookup.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcCylindricalSurface)
            MyBase.SetTable(t, False)
        End Sub

        '''<summary>
        '''IfcPositiveLengthMeasure: Positive numerical value for the (constant) radius
        '''</summary>
        Public Property Radius As Double?
            Get
                ' Nothing means no radius is stored. IFC types this as a positive length, but the
                ' getter returns whatever the row holds.
                Return MyBase.GetMeasureValue(IFC4.Ifc4PropertiesEnum.IfcCylindricalSurface_Radius)
            End Get
            Set(value As Double?)
                ' No sign check is made here. Zero, negative values and Nothing are all passed on
                ' as given.
                MyBase.SetMeasureValueIfChanged(IFC4.Ifc4PropertiesEnum.IfcCylindricalSurface_Radius, value)

            End Set
        End Property

    End Class
End Namespace
