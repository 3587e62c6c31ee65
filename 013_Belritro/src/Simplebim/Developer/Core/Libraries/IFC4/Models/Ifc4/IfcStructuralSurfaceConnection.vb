Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Adds no attributes of its own; everything comes from IfcStructuralConnection.
    ''' </summary>
    Public Class IfcStructuralSurfaceConnection
        Inherits IfcStructuralConnection

        ''' <summary>
        ''' IfcStructuralSurfaceConnection
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcstructuralsurfaceconnection.htm
        ''' Ontology:
        '''      constraint(ifc:IfcProduct, ifc:isSubTypeOf, ifc:IfcObject, owl:Class)
        '''           constraint(ifc:IfcStructuralItem, ifc:isSubTypeOf, ifc:IfcProduct, owl:Class)
        '''                constraint(ifc:IfcStructuralConnection, ifc:isSubTypeOf, ifc:IfcStructuralItem, owl:Class)
        '''                     constraint(ifc:IfcStructuralSurfaceConnection, ifc:isSubTypeOf, ifc:IfcStructuralConnection, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' For a new entity. The Boolean base constructor runs before the table with this class's
        ''' fixed id is bound.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(500648)
            SetTable(t, False)
        End Sub

    End Class

End Namespace
