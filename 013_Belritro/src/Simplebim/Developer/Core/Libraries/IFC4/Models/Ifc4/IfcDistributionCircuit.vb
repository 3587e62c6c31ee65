Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    '''<summary>
    ''' Instances of the class IfcDistributionCircuit are formal collections of electrical components and wiring, the 
    '''association among which is defined by port connections and other relationships.
    '''heading: IfcDistributionCircuit
    '''definition: Electrical connections for distribution can handle three objects: power factor, power and tariff (rate). The distribution circuit is used to connect up electrical devices. The components in an electrical circuit are often standard products that can be ordered from the same manufacturing or constructor organization. IfcDistributionCircuit is intended to specify the electric flows and their cause and effects relationships to IfcDistributionPort and is also used to group such connections.
    ''' </summary>
    Public Class IfcDistributionCircuit
        Inherits IfcDistributionSystem
        '''<summary>
        ''' Normal constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(row As Row)
            ' This class adds no properties of its own. Every value is read and written through
            ' the inherited IfcDistributionSystem members.
            MyBase.New(row)
        End Sub

        '''<summary>
        ''' Model constructor
        '''</summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")>
        Public Sub New(model As Model)
            MyBase.New(True)

            ' Binds this object to the IfcDistributionCircuit table rather than to the
            ' IfcDistributionSystem table. The inherited properties then act on this table's row.
            Dim t As Table = model.Tables(IFC4.Ifc4EntitiesEnum.IfcDistributionCircuit)
            MyBase.SetTable(t, False)
        End Sub

    End Class
End Namespace
