' Declares an abstract geometric base class with no attributes of its own. Subclasses reach
' IfcGeometricRepresentationItem through its two protected constructors, one wrapping an existing
' Row and one taking a Boolean flag.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public MustInherit Class IfcSurface
        Inherits IfcGeometricRepresentationItem

        ''' <summary>
        ''' IfcSurface
        ''' IFC4 Documentation:
        ''' http://www.buildingsmart-tech.org/ifc/IFC4/final/html/link/ifcsurface.htm
        ''' Ontology:
        ''' constraint(ifc:IfcGeometricRepresentationItem, ifc:isSubTypeOf, ifc:IfcRepresentationItem, owl:Class)
        '''      constraint(ifc:IfcSurface, ifc:isSubTypeOf, ifc:IfcGeometricRepresentationItem, owl:Class)
        ''' </summary>
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' No row is taken here, and the flag passes straight to the base class.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class

End Namespace
