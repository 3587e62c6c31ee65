Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    ''' <summary>
    ''' Adds no attributes; inherits PredefinedType and Thickness from IfcStructuralSurfaceMember.
    ''' </summary>
    Public Class IfcStructuralSurfaceMemberVarying
        Inherits IfcStructuralSurfaceMember

        ''' <summary>
        ''' IfcStructuralSurfaceMemberVarying
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcstructuralsurfacemembervarying.htm
        ''' Ontology:
        '''      constraint(ifc:IfcProduct, ifc:isSubTypeOf, ifc:IfcObject, owl:Class)
        '''           constraint(ifc:IfcStructuralItem, ifc:isSubTypeOf, ifc:IfcProduct, owl:Class)
        '''                constraint(ifc:IfcStructuralMember, ifc:isSubTypeOf, ifc:IfcStructuralItem, owl:Class)
        '''                     constraint(ifc:IfcStructuralSurfaceMember, ifc:isSubTypeOf, ifc:IfcStructuralMember, owl:Class)
        '''                          constraint(ifc:IfcStructuralSurfaceMemberVarying, ifc:isSubTypeOf, ifc:IfcStructuralSurfaceMember, owl:Class)
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' Resolves to the protected Boolean constructor of IfcStructuralSurfaceMember. This
            ' class's own table is then bound, not the parent's.
            MyBase.New(True)
            Dim t As Table = model.Tables.Item(500788)
            SetTable(t, False)
        End Sub

    End Class

End Namespace
